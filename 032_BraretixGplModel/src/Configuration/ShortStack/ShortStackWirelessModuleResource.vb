' Models a wireless sensor module that owns a set of wireless input resources derived from the
' device profile selected by ModuleType. Changing ModuleType or RepeatTime runs
' RefreshConfiguration, which reconfigures matching owned inputs, creates missing ones and deletes
' the rest. After loading, the owned inputs are only checked against the profile and any
' mismatches are logged. Writing to an online device packs the binary configuration of every input
' slot into one file. Index changes rename inputs that still carry the default "<Description>
' <Index+1> <input name>" form.
Imports Braretix.Gpl.Info.GplInfo
Imports Braretix.Gpl.Model.Project
Imports Braretix.Gpl.Model.Utility
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Eventing
Imports Braretix.Shared.References
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools
Imports System.Reflection
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace Configuration.ShortStack

	''' <summary>
	''' Represents a wireless sensor module.
	''' Implements property changed notifications and property validation.
	''' </summary>
  <Serializable()> _
  <Description("Wireless Sensor")> _
   <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic Or ResourceMode.AlwaysActive)> _
   <FixedResourceQuantity(Integer.MaxValue)> _
   Public Class ShortStackWirelessModuleResource
    Inherits ShortStackResource

#Region "Non-serialized Properties"

#End Region

#Region " Public Properties "

    Public ReadOnly Property ModuleId() As StringProperty
      Get
        Return DirectCast(Properties("ModuleId"), StringProperty)
      End Get
    End Property

    Public ReadOnly Property ModuleType() As ScalarProperty
      Get
        Return DirectCast(Properties("ModuleType"), ScalarProperty)
      End Get
    End Property

    ''' <summary>
    ''' Number of copies created for each profile input marked as repeated; values of 1 or less
    ''' yield a single copy.
    ''' </summary>
    Public ReadOnly Property RepeatTime() As ScalarProperty
      Get
        Return DirectCast(Properties("RepeatTime"), ScalarProperty)
      End Get
    End Property

    Public ReadOnly Property MaxReceiveTime() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties("MaxReceiveTime"), ScalarWithUnitsProperty)
      End Get
    End Property

    ''' <summary>
    ''' Read by ConfigureProperties to decide whether visible properties get profile defaults, then
    ''' cleared there. As a result, only the first configuration of a new module fills visible
    ''' defaults.
    ''' </summary>
    Public ReadOnly Property IsNewWirelessModule() As BooleanProperty
      Get
        Return DirectCast(Properties("IsNewWirelessModule"), BooleanProperty)
      End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The flag must be read before it is cleared on the last line. ChangeMeasurementSystem runs
    ''' after defaults are applied, so the freshly set values are brought into the project's
    ''' measurement system.
    ''' </summary>
    Public Sub ConfigureProperties(ByVal wirelessSensorInfo As EnOceanDeviceInfo)
      ShortStackWirelessModuleProfileHelper.ConfigureResourceProperties(Me, wirelessSensorInfo.DeviceInputProperties, IsNewWirelessModule.Value)

      Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)

      IsNewWirelessModule.Value = False
    End Sub

    Public Overrides Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
      If Not MyBase.CanCopyTo(resource) Then
        Return False
      Else
        ' IsConfigurationSupported returns True for every resource, so the result equals the base
        ' class answer.
        Return Me.IsConfigurationSupported(resource)
      End If
    End Function

    Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
      MyBase.CopyTo(resource)

      ' The class Description ("Wireless Sensor") is the prefix of every default input name.
      Dim descriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), DescriptionAttribute)

      For Each relation In CType(resource, ShortStackWirelessModuleResource).GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
        Dim res As ShortStackWirelessInputResource = DirectCast(relation.ToResource, ShortStackWirelessInputResource)
        ' The pattern accepts any index number, e.g. "^Wireless Sensor \d+ Temperature$", matched
        ' case-insensitively. Inputs the user renamed keep their names; matching ones get the
        ' target's index, e.g. target index 2 gives "Wireless Sensor 3 Temperature".
        Dim defaultNamePattern As String = [String].Format("^{0} {1} {2}$", Regex.Escape(descriptionAttribute.Description), "\d+", Regex.Escape(res.CustomInputName.Value))

        If Regex.IsMatch(res.InputName.Value, defaultNamePattern, RegexOptions.CultureInvariant Or RegexOptions.IgnoreCase) Then
          res.InputName.Value = [String].Format("{0} {1} {2}", descriptionAttribute.Description, resource.Index + 1, res.CustomInputName.Value)
          res.InputName.Save()
        End If
      Next
    End Sub

    Public Overrides Sub ValidateConfiguration(ByVal platform As Braretix.Gpl.Model.Platforms.Platform)
      MyBase.ValidateConfiguration(platform)

    End Sub
#End Region

#Region " Non-Public Methods "

    Private Function IsConfigurationSupported(ByVal resource As ConfigurableResource) As Boolean
      Return True
    End Function

    ''' <summary>
    ''' Runs only while the device is online. Each slot from 0 to the platform maximum minus one
    ''' contributes a block, in slot order. Empty slots use a detached input built with index -1, so
    ''' every slot position is filled.
    ''' </summary>
    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Braretix.Gpl.Model.Platforms.Platform)
      Me.ValidateConfiguration(platform)
      If platform.DeviceIsOnline Then

        Dim defaultResource As New ShortStackWirelessInputResource(-1)
        defaultResource.SetResourceManager(Me.ResourceManager, False)
        Dim wirelessData As List(Of Byte) = New List(Of Byte)

        For i As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackWirelessInputResource)) - 1
          Dim inputResource = CType(Me.ResourceManager.GetResourceInfo(GetType(ShortStackWirelessInputResource), i, True), ShortStackWirelessInputResource)
          If inputResource Is Nothing Then
            inputResource = defaultResource
          End If
          wirelessData.AddRange(CType(inputResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
        Next
        ' The "WirelessSensor" memory map entry supplies the file id and offset for writing all
        ' slot data in a single call.
        Dim entry = CType(CType(platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("WirelessSensor")
        CType(platform.Device, INetworkObject).GetService(Of ILonService).WriteFtpFile(entry.FileId, entry.FileOffset, wirelessData.ToArray())

        ' Related resources are configured only after the file write, and success is reported
        ' last.
        ConfigureDeviceForRelations(Me.DevicePlatform)

        Me.OnSuccessfulConfigurationWrite(platform)
      End If
    End Sub

    ''' <summary>
    ''' Anything Convert.ToUInt32 accepts in base 16 passes, e.g. "00A1FF3C". Non-hex text, or a
    ''' value above 32 bits such as nine significant hex digits, fails.
    ''' </summary>
    Public Sub ValidateModuleId(ByVal moduleId As String)
      If Not IsValidHexValue(moduleId) Then
        Throw New ArgumentException("The ModuleID must be a hexadecimal number.")
      End If
    End Sub

    Private Function IsValidHexValue(ByVal moduleId As String) As Boolean
      Try
        Convert.ToUInt32(moduleId, 16)
        Return True

      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Logs inconsistencies between the owned inputs and the profile without creating or deleting
    ''' anything. The Finally block ensures the base handler runs even when Exit Try leaves early
    ''' because there is no profile or no resource manager.
    ''' </summary>
    Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
      Try
        Dim moduleInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(Me.ModuleType.Value))

        If moduleInfo Is Nothing OrElse Me.ResourceManager Is Nothing Then
          Exit Try
        End If

        Dim missingInputNames As String = [String].Empty
        Dim wirelessInputsMapping As New Dictionary(Of String, ShortStackWirelessInputResource)
        Dim inputInfos = moduleInfo.DeviceInputs

        Dim duplicateInputNames As String = [String].Empty
        Dim unknownInputNames As String = [String].Empty

        For Each relation In GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
          Dim wirelessInput As ShortStackWirelessInputResource = CType(relation.ToResource, ShortStackWirelessInputResource)

          ' Keys are lower-cased custom input names. A repeated key is reported as a duplicate,
          ' and the later input replaces the earlier one in the map, so only the last one is
          ' configured below.
          If wirelessInputsMapping.ContainsKey(wirelessInput.CustomInputName.Value.ToLower()) Then
            duplicateInputNames = String.Format("{0}{1}{2}", duplicateInputNames, If([String].IsNullOrEmpty(duplicateInputNames), "", ", "), wirelessInput.CustomInputName.Value)
          End If

          wirelessInputsMapping(wirelessInput.CustomInputName.Value.ToLower()) = wirelessInput
        Next

        Dim deletedInputs As New List(Of String)

        For Each inputInfo In inputInfos
          Dim numberOfIterations = 1
          ' A repeated input expands to RepeatTime names, e.g. "Temp" with RepeatTime 3 gives
          ' "temp 1", "temp 2" and "temp 3". A RepeatTime of 1 still gives "temp 1". Non-repeated
          ' inputs get no suffix.
          If inputInfo.IsRepeated AndAlso RepeatTime.Value > 1 Then
            numberOfIterations = CInt(RepeatTime.Value)
          End If

          For i As Integer = 1 To numberOfIterations
            Dim currentInputName = String.Format("{0}{1}", inputInfo.Name.ToLower(), If(inputInfo.IsRepeated, String.Format(" {0}", i), ""))

            If wirelessInputsMapping.ContainsKey(currentInputName) Then
              wirelessInputsMapping(currentInputName).ConfigureProperties(moduleInfo.EquipmentProfileValue, inputInfo)

              ' Matched names are removed only after both loops, leaving in the map just the owned
              ' inputs that have no profile definition.
              If Not deletedInputs.Contains(currentInputName) Then
                deletedInputs.Add(currentInputName)
              End If
            Else
              ' The unsuffixed profile name is recorded, so a repeated input missing several
              ' copies appears once per missing copy.
              missingInputNames = String.Format("{0}{1}{2}", missingInputNames, If([String].IsNullOrEmpty(missingInputNames), [String].Empty, ","), inputInfo.Name)
            End If
          Next
        Next

        For Each inputName In deletedInputs
          wirelessInputsMapping.Remove(inputName)
        Next

        If wirelessInputsMapping.Count > 0 Then 'inputs exist but have no definition
          For Each inputResource In wirelessInputsMapping.Values
            unknownInputNames = String.Format("{0}{1}{2}", unknownInputNames, If([String].IsNullOrEmpty(unknownInputNames), [String].Empty, ","), inputResource.CustomInputName.Value)
          Next
        End If

        ' Sections are joined with "; ", e.g. "duplicate input(s): A; missing input(s): B".
        Dim finalErrorString As String = [String].Empty

        If Not String.IsNullOrEmpty(duplicateInputNames) Then
          finalErrorString = String.Format("duplicate input(s): {0}", duplicateInputNames)
        End If

        If Not String.IsNullOrEmpty(missingInputNames) Then
          finalErrorString = String.Format("{0}{1}missing input(s): {2}", finalErrorString, If(String.IsNullOrEmpty(finalErrorString), "", "; "), missingInputNames)
        End If

        If Not String.IsNullOrEmpty(unknownInputNames) Then
          finalErrorString = String.Format("{0}{1}no-definition input(s): {2}", finalErrorString, If(String.IsNullOrEmpty(finalErrorString), "", "; "), unknownInputNames)
        End If

        If Not String.IsNullOrEmpty(finalErrorString) Then
          ErrorManager.LogError(New Exception(String.Format("Error(s) found for wireless resource {0} (module type {1}): {2}.", Name, moduleInfo.EquipmentProfile, finalErrorString)))
        End If
      Finally
        MyBase.OnDeserializationProcessCompleted(context)
      End Try
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
      MyBase.OnPropertyChanged(e)

      ' A rename of the module is re-raised on every owned input, with the new name as both old
      ' and new value.
      If e.PropertyName = "Name" Then ' Some properties changed

        For Each relation In GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
          ' Synchronization is required if the object has any port association.
          relation.ToResource.NotifyPropertyChanged(
                  New PropertyChangedEventArgs(Me, "Name", Me.Name, Me.Name)
              )
        Next
      End If
    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      ' ModuleType and RepeatTime are the two properties flagged ResourceDrivenUserTrigger in
      ' InitializeProperties. A module not yet attached to a resource manager is not refreshed.
      If (e.Property Is ModuleType OrElse e.Property Is RepeatTime) AndAlso (Me.ResourceManager IsNot Nothing) Then
        Me.RefreshConfiguration()
      End If

      MyBase.OnResourcePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Brings the owned inputs in line with the current profile and RepeatTime. Each expected name
    ''' is matched against CustomInputName exactly and case-sensitively, unlike the lower-cased
    ''' check after loading. Matched inputs are reconfigured and removed from the working list;
    ''' missing ones are created; whatever remains in the list is deleted.
    ''' </summary>
    Private Sub RefreshConfiguration()
      If Me.ResourceManager IsNot Nothing Then
        Dim moduleInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(Me.ModuleType.Value))

        If moduleInfo IsNot Nothing Then
          Me.ConfigureProperties(moduleInfo)
          Dim wirelessInputs As New PowerList(Of ShortStackWirelessInputResource)()

          For Each relation In Me.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
            wirelessInputs.Add(CType(relation.ToResource, ShortStackWirelessInputResource))
          Next

          Dim inputInfos = moduleInfo.DeviceInputs

          For Each inputInfo In inputInfos
            Dim numberOfInputs = 1
            If inputInfo.IsRepeated AndAlso Me.RepeatTime.Value > 1 Then
              numberOfInputs = CInt(Me.RepeatTime.Value)
            End If

            For i As Integer = 1 To numberOfInputs
              Dim currentInputName As String = If(inputInfo.IsRepeated, String.Format("{0} {1}", inputInfo.Name, i), inputInfo.Name)
              Dim ioResource As ShortStackWirelessInputResource = wirelessInputs.Find("CustomInputName.Value=""" & currentInputName & """")

              If ioResource IsNot Nothing Then
                ioResource.ConfigureProperties(moduleInfo.EquipmentProfileValue, inputInfo)
                wirelessInputs.Remove(ioResource)
              Else
                ' A new input gets the default name "<Description> <Index+1> <input name>" and
                ' stores the module index in bit 3 of both option sets. It is saved before it is
                ' tied to this module by single ownership.
                Dim newInputResource = CType(Me.ResourceManager.CreateNextResource(GetType(ShortStackWirelessInputResource), Nothing), ShortStackWirelessInputResource)
                newInputResource.ConfigureProperties(moduleInfo.EquipmentProfileValue, inputInfo)

                Dim descriptionAttribute As DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), DescriptionAttribute)
                newInputResource.Name = String.Format("{0} {1} {2}", descriptionAttribute.Description, Me.Index + 1, currentInputName)
                newInputResource.CustomInputName.Value = currentInputName
                newInputResource.Options.Bits(3).Value = Me.Index
                newInputResource.EEP2X_Options.Bits(3).Value = Me.Index
                newInputResource.Save()

                Me.ResourceManager.AddRelation(Me, newInputResource, ResourceRelationshipType.SingleOwnership)
              End If
            Next i
          Next

          ' The remaining inputs are absent from the profile or beyond the repeat count; e.g.
          ' lowering RepeatTime from 3 to 2 deletes "name 3".
          For Each resourceToDelete In wirelessInputs
            resourceToDelete.Delete()
          Next
        End If
      End If
    End Sub

    ''' <summary>
    ''' ModuleType is a 32-bit real but is read elsewhere through CInt as a profile key.
    ''' MaxReceiveTime and IsNewWirelessModule are left out of the binary stream, and
    ''' IsNewWirelessModule is also left out of serialization.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      Me.Properties.Add(New StringProperty(Me, "ModuleId"))
      Me.Properties.Add(New ScalarProperty(Me, "ModuleType", ScalarPropertyType.Real32Bits))
      Me.Properties.Add(New ScalarProperty(Me, "RepeatTime", ScalarPropertyType.SignedInteger32Bits))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "MaxReceiveTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
      Me.Properties.Add(New BooleanProperty(Me, "IsNewWirelessModule"))

      Me.ModuleId.Value = "00000000"
      Me.RepeatTime.Value = 1

      Me.ModuleType.ResourceDrivenUserTrigger = True
      Me.RepeatTime.ResourceDrivenUserTrigger = True

      Me.MaxReceiveTime.IncludeInBinaryStream = False
      Me.IsNewWirelessModule.Value = Me.IsNew
      Me.IsNewWirelessModule.IncludeInBinaryStream = False
      Me.IsNewWirelessModule.CanBeSerialized = False

      Me.Save()
    End Sub

    ''' <summary>
    ''' Uses the same format as inputs created in RefreshConfiguration, so it can detect names that
    ''' were never changed.
    ''' </summary>
    Private Function GetDefaultInputResourceName(ByVal inputInfoName As String, ByVal index As Integer) As String
      Dim descriptionAttribute As DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), DescriptionAttribute)

      Return [String].Format("{0} {1} {2}", descriptionAttribute.Description, index + 1, inputInfoName)
    End Function

#End Region

#Region " Resource Overrides "

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
      MyBase.OnIndexChanged(oldIndex, newIndex)

      UpdateResourceNames(oldIndex, newIndex)
    End Sub

    Private Sub UpdateResourceNames(ByVal oldIndex As Integer, ByVal newIndex As Integer)
      For Each relation In Me.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
        UpdateResourceName(DirectCast(relation.ToResource, ShortStackWirelessInputResource), oldIndex, newIndex)
      Next
    End Sub

    Private Sub UpdateResourceName(ByVal resource As ShortStackWirelessInputResource, ByVal oldindex As Integer, ByVal newIndex As Integer)
      ' For example, after moving from index 0 to 1, "Wireless Sensor 1 Temp" becomes "Wireless
      ' Sensor 2 Temp". Any other name is left alone.
      If resource.Name.Equals(Me.GetDefaultInputResourceName(resource.CustomInputName.Value, oldindex)) Then
        resource.Name = Me.GetDefaultInputResourceName(resource.CustomInputName.Value, newIndex)
        resource.Save()
      End If
    End Sub

    ''' <summary>
    ''' The new format is applied only to the owned input whose custom name equals the port name.
    ''' The base handler is not called.
    ''' </summary>
    Protected Overrides Sub OnResourceUserPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
      For Each relation In Me.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
        If DirectCast(relation.ToResource, ShortStackWirelessInputResource).CustomInputName.Value = e.Port.Name Then
          relation.ToResource.ResourceFormat = e.NewFormat
        End If
      Next
    End Sub

#End Region

    ''' <summary>
    ''' Any exception, such as the module type having no profile, yields an empty string.
    ''' </summary>
    Public Function GetModuleDisplayName() As String
      Try
        Return EnOceanDeviceProfileManager.GetDeviceInfo(CInt(Me.ModuleType.Value)).Name
      Catch ex As Exception
        Return [String].Empty
      End Try
    End Function

  End Class ' ShortStackWirelessModuleResource

End Namespace
