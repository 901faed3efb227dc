' Models a wireless sensor module whose child input resources come from a device profile, looked
' up by the numeric ModuleType. Changing ModuleType or RepeatTime runs RefreshConfiguration. That
' method reconciles the owned BacnetWirelessInputResource children with the profile: matching
' inputs are reconfigured, missing ones are created and owned, and leftovers are deleted. Children
' are matched by CustomInputName, and their default object names follow "<Description> <index+1>
' <input name>"; CopyTo and OnIndexChanged rewrite those names but leave user-chosen names alone.
' After deserialization the same profile comparison only logs discrepancies, and a device write
' sends every input slot as one block to the "WirelessSensor" memory map entry.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Common
Imports Braretix.Gpl.Info.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Objects
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Values
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Runtime

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Represents a wireless sensor module.
    ''' </summary>
    <Serializable()>
    <Description("Wireless Sensor")>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic Or ResourceMode.AlwaysActive)>
    <FixedResourceQuantity(Integer.MaxValue)>
    Public Class BacnetWirelessModuleResource
        Inherits BacnetResource

#Region "Properties"

        ''' <summary>
        ''' Gets the ModuleId.
        ''' </summary>
        Public ReadOnly Property ModuleId As StringProperty
            Get
                ' Each accessor looks up its property by the same NameOf key used in
                ' InitializeProperties, so renaming a property means keeping both places in step.
                Return CType(Properties("ModuleId"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets the ModuleType.
        ''' </summary>
        Public ReadOnly Property ModuleType As ScalarProperty
            Get
                Return CType(Properties("ModuleType"), ScalarProperty)
            End Get
        End Property


        ''' <summary>
        ''' Gets the RepeatTime.
        ''' </summary>
        Public ReadOnly Property RepeatTime As ScalarProperty
            Get
                Return CType(Properties("RepeatTime"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets the MaxReceiveTime.
        ''' </summary>
        Public ReadOnly Property MaxReceiveTime As ScalarWithUnitsProperty
            Get
                Return CType(Properties("MaxReceiveTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets the IsNewWirelessModule.
        ''' </summary>
        Public ReadOnly Property IsNewWirelessModule As BooleanProperty
            Get
                Return CType(Properties("IsNewWirelessModule"), BooleanProperty)
            End Get
        End Property

#End Region

#Region "Initialization"

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Initializes an instance from a serialization stream.
        ''' </summary> 
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Only ModuleType and RepeatTime reshape the set of child inputs. The refresh is skipped
        ''' while no ResourceManager is attached, because one is needed to create and relate
        ''' children, and the base handler runs afterwards in every case.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If (e.Property Is ModuleType OrElse e.Property Is RepeatTime) Then
                If Me.ResourceManager IsNot Nothing Then
                    RefreshConfiguration()
                End If
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Reconciles child inputs with the profile. Example: a repeated profile input "Temp" with
        ''' RepeatTime 3 yields "Temp 1", "Temp 2" and "Temp 3"; lowering RepeatTime to 2 reuses the
        ''' first two and deletes "Temp 3".
        ''' </summary>
        Private Sub RefreshConfiguration()
            If Me.ResourceManager Is Nothing Then
                Return
            End If

            ' ModuleType is stored as a 32-bit real, so CInt rounds it to the nearest integer
            ' (halves to even) before the profile lookup. An unknown type leaves the children
            ' untouched.
            Dim moduleInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(ModuleType.Value))
            If moduleInfo Is Nothing Then
                Return
            End If

            ' Module-level properties are configured first, and this also clears
            ' IsNewWirelessModule, so only the first configuration after creation is treated as
            ' new.
            ConfigureProperties(moduleInfo)

            'Get all wireless input child resources
            Dim wirelessInputs = New Braretix.Shared.Collections.PowerList(Of BacnetWirelessInputResource)()
            ' Working list of the current children. Each child matched below is removed from it,
            ' so whatever remains afterwards has no counterpart in the profile.
            For Each relation In GetRelationsAsSource(GetType(BacnetWirelessInputResource))
                wirelessInputs.Add(CType(relation.ToResource, BacnetWirelessInputResource))
            Next

            Dim deviceInputInfos As List(Of EnOceanDeviceInputInfo) = moduleInfo.DeviceInputs

            For Each info As EnOceanDeviceInputInfo In deviceInputInfos
                ' If repeatTime exists then it acts as a multiplecates for repeted inputs
                Dim intputCpunt As Integer = 1 'default oneinstance of the input 
                ' Only inputs flagged as repeated are multiplied. A RepeatTime of 1 or less still
                ' gives one instance, and non-repeated inputs always get exactly one.
                If (info.IsRepeated AndAlso RepeatTime.Value > 1) Then
                    intputCpunt = CInt(RepeatTime.Value)
                End If

                'create the input instance
                For i As Integer = 1 To intputCpunt
                    ' Repeated inputs get a 1-based suffix even when only one instance is
                    ' produced, e.g. "Temp 1", while non-repeated inputs keep the bare profile
                    ' name.
                    Dim inputName As String = CStr(IIf(info.IsRepeated, $"{info.Name} {i}", info.Name))

                    ' CustomInputName is the key that links a child to its profile input between
                    ' refreshes.
                    Dim existingInput = wirelessInputs.Find("CustomInputName.Value=""" & inputName & """")
                    If existingInput IsNot Nothing Then
                        'Update properties
                        existingInput.ConfigureProperties(moduleInfo.EquipmentProfileValue, info)
                        ' Removing the matched child keeps it out of the deletion loop at the end.
                        wirelessInputs.Remove(existingInput)
                    Else
                        'create new input child resource
                        Dim newInput = CType(Me.ResourceManager.CreateNextResource(GetType(BacnetWirelessInputResource), Nothing), BacnetWirelessInputResource)
                        ' A new child gets the next free index from the resource manager and is
                        ' configured from the same profile entry an existing match would use.
                        newInput.ConfigureProperties(moduleInfo.EquipmentProfileValue, info)
                        ' The default name uses this module's index, so it shows which module owns
                        ' the input.
                        newInput.Name = GetDefaultInputResourceName(inputName, Me.Index)
                        ' Set so that later refreshes, port format changes and the deserialization
                        ' check can find this child by its input name.
                        newInput.CustomInputName.Value = inputName

                        ' Both option sets carry the owning module's index in bit field 3.
                        newInput.Options.Bits(3).Value = Me.Index
                        newInput.EEP2X_Options.Bits(3).Value = Me.Index

                        newInput.Save()
                        ' The ownership relation is what GetRelationsAsSource follows, so without
                        ' it the next refresh would not see this child and would create another.
                        Me.ResourceManager.AddRelation(Me, newInput, ResourceRelationshipType.SingleOwnership)
                    End If
                Next
            Next

            'Delete all leftovers
            For Each Definput In wirelessInputs
                ' Anything still listed was not produced by the current profile and RepeatTime, so
                ' it is deleted.
                Definput.Delete()
            Next
        End Sub

        ''' <summary>
        ''' Notifies the name change to the children inputs 
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' Each child gets a notification carrying the module's current name as both old and
            ' new value, so children can refresh anything derived from the module name.
            If e.PropertyName = NameOf(ConfigurableResource.Name) Then
                For Each relation In GetRelationsAsSource(GetType(BacnetWirelessInputResource))
                    relation.ToResource.NotifyPropertyChanged(New PropertyChangedEventArgs(Me, NameOf(ConfigurableResource.Name), Me.Name, Me.Name))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Initializes the instance properties to their default values.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' The accessors above resolve these entries by key, so they must be registered before
            ' the defaults below are assigned.
            MyBase.Properties.Add(New StringProperty(Me, NameOf(ModuleId)))
            MyBase.Properties.Add(New ScalarProperty(Me, NameOf(ModuleType), ScalarPropertyType.Real32Bits))
            MyBase.Properties.Add(New ScalarProperty(Me, NameOf(RepeatTime), ScalarPropertyType.SignedInteger32Bits))
            MyBase.Properties.Add(New ScalarWithUnitsProperty(Me, NameOf(MaxReceiveTime), ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.seconds)))
            MyBase.Properties.Add(New BooleanProperty(Me, NameOf(IsNewWirelessModule)))

            ' The default is eight hex zeros, which passes ValidateModuleId.
            Me.ModuleId.Value = "00000000"

            ' A value of 1 means one instance of each repeated input.
            RepeatTime.Value = 1.0
            'when the ModuleType property is changed, the related UI 
            'must be updated to allow for configuring other resources.
            ModuleType.ResourceDrivenUserTrigger = True

            'When the RepeatTime property is changed , we must update inputs names and list
            RepeatTime.ResourceDrivenUserTrigger = True

            ' MaxReceiveTime is kept out of the binary configuration stream.
            MaxReceiveTime.IncludeInBinaryStream = False

            ' Seeded from IsNew and excluded from both the binary stream and serialization, so its
            ' value is not persisted. It only steers the first ConfigureProperties call, which
            ' resets it to False.
            IsNewWirelessModule.Value = IsNew
            IsNewWirelessModule.IncludeInBinaryStream = False
            IsNewWirelessModule.CanBeSerialized = False

            Save()
        End Sub


#End Region

#Region "Configuration copy"

        ''' <summary>
        ''' Determines whether the current resource can be copied to a same type resource.
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <returns></returns>
        Public Overrides Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
            ' Base eligibility checks run first. IsConfigurationSupported returns True for every
            ' resource, so the result equals the base result.
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            End If

            Return IsConfigurationSupported(resource)
        End Function

        ''' <summary>
        ''' Copies the relevant properties to the specified resource of the same type.
        ''' </summary>
        ''' <param name="resource"></param>
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            ' After the base copy, children of the target whose object names still follow the
            ' default pattern are renumbered to the target's index. Example: copying to a module
            ' at index 4 turns "Wireless Sensor 1 Temp" into "Wireless Sensor 5 Temp", while
            ' "Boiler temp" is kept.
            MyBase.CopyTo(resource)

            ' The Description attribute on this class supplies the "Wireless Sensor" prefix used
            ' in default names.
            Dim attribute = CType(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)

            ' The target is cast to this type, so CopyTo must be given another wireless module
            ' resource; CType throws InvalidCastException otherwise.
            For Each relation In CType(resource, BacnetWirelessModuleResource).GetRelationsAsSource(GetType(BacnetWirelessInputResource))
                Dim input = CType(relation.ToResource, BacnetWirelessInputResource)
                ' Matches "<Description> <digits> <CustomInputName>" exactly. Both fixed parts are
                ' regex-escaped so characters in input names are taken literally, and the digits
                ' accept any index.
                Dim pattern = $"^{Regex.Escape(attribute.Description)} {"\d+"} {Regex.Escape(input.CustomInputName.Value)}$"
                ' The match ignores case, so a default name that differs only in letter case is
                ' still renumbered.
                If Regex.IsMatch(input.ObjectName.Value, pattern, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
                    input.ObjectName.Value = $"{attribute.Description} {resource.Index + 1} {input.CustomInputName.Value}"
                    input.ObjectName.Save()
                End If
            Next
        End Sub

#End Region

#Region "Configuration validation"

        ''' <summary>
        ''' Checks that the all properties in this resource are valid to be sent to the platform configuration.
        ''' </summary>
        ''' <param name="platform"></param>
        ''' <remarks>
        ''' Throws an ArgumentException or an ArgumentOutOfRangeException if resource is not valid.
        ''' </remarks>
        Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)
            MyBase.ValidateConfiguration(platform)
        End Sub

        Private Function IsConfigurationSupported(ByVal resource As ConfigurableResource) As Boolean
            Return True
        End Function

#End Region

#Region "Configuration writing"

        ''' <summary>
        ''' Sends the configuration to the specified device (object).
        ''' </summary>
        ''' <param name="platform"></param>
        ''' <remarks>
        ''' Throws an ArgumentException if resource is not valid or ApplicationException on device
        ''' communication or configuration error.
        ''' </remarks>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
            ' Validation runs before the online check, so an invalid configuration throws even for
            ' an offline device. An offline device is then skipped with no write and no
            ' object-list refresh.
            ValidateConfiguration(platform)
            If Not platform.DeviceIsOnline Then
                Return
            End If

            'Always configure all instances 
            Dim defaultInstance As New BacnetWirelessInputResource(-1)
            ' A placeholder input at index -1 supplies the data for slots that have no configured
            ' input, so every slot contributes bytes.
            defaultInstance.SetResourceManager(Me.ResourceManager, False)

            Dim bytes As New List(Of Byte)
            ' One record is built per possible input slot, from 0 to the platform maximum minus 1,
            ' and concatenated in index order. The device therefore receives the full table, not
            ' just the configured inputs.
            For i As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetWirelessInputResource)) - 1
                Dim instance = CType(Me.ResourceManager.GetResourceInfo(GetType(BacnetWirelessInputResource), i, True), BacnetWirelessInputResource)
                If instance Is Nothing Then
                    instance = defaultInstance
                End If

                ' Each input's configuration data must implement IBinaryResourceConfigurationData,
                ' otherwise the cast throws.
                bytes.AddRange((CType(instance.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData))
            Next

            'Write block to the device memory map.
            Dim bacnetPlatform = CType(platform, BacnetPlatform)
            ' The memory map entry named "WirelessSensor" in the device template gives the target
            ' file id and byte offset.
            Dim entry As MemoryMapEntry = CType(bacnetPlatform.DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("WirelessSensor")
            Dim fileToWrite = CType(platform.Device, INetworkObject).GetService(Of Braretix.Network.Data.Bacnet.Services.IBacnetService)().GetObject(Of DeviceFile)(entry.FileId)
            Dim offset = entry.FileOffset
            ' If the device exposes no file object for that id, nothing is written.
            If fileToWrite IsNot Nothing Then
                ' The whole concatenated block is written in one call, starting at the entry's
                ' offset.
                bacnetPlatform.ConfigurationWriter.WriteFile(fileToWrite, offset, True, bytes.ToArray())
            End If

            OnSuccessfulConfigurationWrite(platform)
        End Sub

        ''' <summary>
        ''' Validates the specified wireless sensor module id.
        ''' </summary>
        ''' <param name="moduleId"></param>
        ''' <exception cref="ArgumentException"></exception>
        Public Sub ValidateModuleId(ByVal moduleId As String)
            ' Parsing as a 32-bit unsigned value in base 16 means "0000001A" passes, while "G1" or
            ' a value above FFFFFFFF fails.
            If Not IsValidHexValue(moduleId) Then
                Throw New ArgumentException("The ModuleID must be a hexadecimal number.")
            End If
        End Sub

        Private Function IsValidHexValue(ByVal moduleId As String) As Boolean
            Try
                ' Any parsing exception, including format and overflow errors, becomes False
                ' instead of propagating.
                Convert.ToUInt32(moduleId, 16)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Resets the ObjectPropertyListCriteria property of all BACnet objects
        ''' referencing this resource on the parent device, in order to refresh the device BACnet 
        ''' object list corresponding to this resource.
        ''' </summary>
        ''' <param name="platform"></param>
        Protected Overrides Sub OnSuccessfulConfigurationWrite(ByVal platform As Platform)
            ' Replaces the base behaviour with a refresh of the device object list.
            RefreshDeviceObjectListUponConfigurationWrite(platform)
        End Sub


#End Region


#Region "Serialization"

        ''' <summary>
        ''' Consistency check after loading. It compares the saved child inputs with the profile for
        ''' the stored ModuleType and RepeatTime, reconfigures matches and logs differences, but
        ''' never creates or deletes children.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            Try
                Dim moduleInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(ModuleType.Value))
                ' An early return still passes through the Finally block, so the base completion
                ' handler always runs.
                If moduleInfo Is Nothing OrElse Me.ResourceManager Is Nothing Then
                    Return
                End If

                'find all the child inpouts
                Dim preConfigureInputs As New Dictionary(Of String, BacnetWirelessInputResource)

                Dim deviceInputInfos As List(Of EnOceanDeviceInputInfo) = moduleInfo.DeviceInputs

                Dim missingInputs As String = String.Empty
                Dim duplicatedInputs As String = String.Empty
                Dim extraInputs As String = String.Empty

                'identify all inputs
                For Each relation In GetRelationsAsSource(GetType(BacnetWirelessInputResource))
                    Dim inputRsc = CType(relation.ToResource, BacnetWirelessInputResource)
                    ' Keys are lowercased, so names that differ only in case count as duplicates,
                    ' and the later child overwrites the earlier one in the dictionary.
                    If preConfigureInputs.ContainsKey(inputRsc.CustomInputName.Value.ToLower) Then
                        'this should never happen , each input resource should have a unique name
                        duplicatedInputs = $"{duplicatedInputs}{If(String.IsNullOrEmpty(duplicatedInputs), "", ", ")}{inputRsc.CustomInputName.Value}"
                    End If

                    'updatint with the last one
                    preConfigureInputs(inputRsc.CustomInputName.Value.ToLower) = inputRsc
                Next

                'identify all missing and duplicated inputs
                Dim dupplicatedKeys As New List(Of String)
                For Each deviceInput In deviceInputInfos
                    Dim instanceCount As Integer = 1
                    If (deviceInput.IsRepeated AndAlso RepeatTime.Value > 1) Then
                        instanceCount = CInt(RepeatTime.Value)
                    End If

                    For i As Integer = 1 To instanceCount
                        ' The expected key is built like RefreshConfiguration's names, but
                        ' lowercased: RepeatTime 2 with a repeated "Temp" gives "temp 1" and "temp
                        ' 2".
                        Dim key As String = $"{deviceInput.Name.ToLower}{If(deviceInput.IsRepeated, $" {i}", "")}"
                        ' A key with no child is reported by its profile name without the instance
                        ' suffix, so two missing "Temp" instances show as "Temp, Temp".
                        If preConfigureInputs.ContainsKey(key) Then 'existing
                            preConfigureInputs(key).ConfigureProperties(moduleInfo.EquipmentProfileValue, deviceInput)
                            ' This list holds the keys that matched a profile input, each added
                            ' once.
                            If Not dupplicatedKeys.Contains(key) Then
                                dupplicatedKeys.Add(key)
                            End If
                        Else
                            'not found => missing input
                            missingInputs = $"{missingInputs}{If(String.IsNullOrEmpty(missingInputs), String.Empty, ", ")}{deviceInput.Name}"
                        End If
                    Next
                Next

                'identify extra inputs
                For Each key In dupplicatedKeys
                    ' Removing the matched keys leaves only children with no profile counterpart,
                    ' which are reported as no-definition inputs.
                    preConfigureInputs.Remove(key)
                Next
                If preConfigureInputs.Count > 0 Then
                    For Each inputResource In preConfigureInputs.Values
                        extraInputs = $"{extraInputs}{If(String.IsNullOrEmpty(extraInputs), String.Empty, ",")}{inputResource.CustomInputName.Value}"
                    Next

                End If
                ' Message parts are joined with "; " in a fixed order: duplicates, then missing,
                ' then no-definition inputs. Example: "duplicate input(s): Temp 1; missing
                ' input(s): Temp".
                Dim errorMsg As String = String.Empty
                If Not String.IsNullOrEmpty(duplicatedInputs) Then
                    'duplicated input detected
                    errorMsg = $"duplicate input(s): {duplicatedInputs}"
                End If

                If Not String.IsNullOrEmpty(missingInputs) Then
                    'missing input detected
                    errorMsg = $"{errorMsg}{If(String.IsNullOrEmpty(errorMsg), "", "; ")}missing input(s): {missingInputs}"
                End If

                If Not String.IsNullOrEmpty(extraInputs) Then
                    'extra input detected
                    errorMsg = $"{errorMsg}{If(String.IsNullOrEmpty(errorMsg), "", "; ")}no-definition input(s): {extraInputs}"
                End If

                ' Problems are logged rather than thrown, so loading continues.
                If Not String.IsNullOrEmpty(errorMsg) Then
                    'log the error
                    ErrorManager.LogError(New Exception($"Error(s) found for wireless resource {Name} (module type {moduleInfo.EquipmentProfile}): {errorMsg}."))
                End If

            Finally
                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

#End Region

#Region "Configure From Definition Info"

        ''' <summary>
        ''' Configures the wireless module properties.
        ''' </summary>
        Public Sub ConfigureProperties(ByVal wirelessSensorInfo As EnOceanDeviceInfo)
            ' The helper gets the flag to tell a first-time setup from reconfiguration. A
            ' ResourceManager must be attached, because its Project supplies the measurement
            ' system.
            BacnetWirelessModuleProfileHelper.ConfigureResourceProperties(Me, wirelessSensorInfo.DeviceInputProperties, IsNewWirelessModule.Value)
            ChangeMeasurementSystem(ResourceManager.Project.MeasurementSystem)
            ' Cleared so that later refreshes are not treated as a new module.
            IsNewWirelessModule.Value = False
        End Sub

#End Region

#Region "Event Handlers"
        ''' <summary>
        ''' A format change goes to the child whose CustomInputName equals the port name exactly,
        ''' and the base handler is not called.
        ''' </summary>
        Protected Overrides Sub OnResourceUserPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
            For Each relation In GetRelationsAsSource(GetType(BacnetWirelessInputResource))
                If CType(relation.ToResource, BacnetWirelessInputResource).CustomInputName.Value = e.Port.Name Then
                    relation.ToResource.ResourceFormat = e.NewFormat
                End If
            Next
        End Sub
#End Region

#Region "Other resources"

        ''' <summary>
        ''' Gets the display name of this wireless module type.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetModuleDisplayName() As String
            ' Any lookup failure, including an unknown ModuleType that yields Nothing, gives an
            ' empty string.
            Try
                Return EnOceanDeviceProfileManager.GetDeviceInfo(CInt(ModuleType.Value)).Name
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Private Function GetDefaultInputResourceName(ByVal inputInfoName As String, ByVal index As Integer) As String
            Dim attribute = CType(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)
            ' Default names are 1-based: index 0 with input "Temp" gives "Wireless Sensor 1 Temp".
            Return $"{attribute.Description} {index + 1} {inputInfoName}"
        End Function

        ''' <summary>
        ''' Updates the objectname of all the indexed resources.
        ''' </summary>
        ''' <param name="oldIndex"></param>
        ''' <param name="newIndex"></param>
        Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            ' Base index handling runs first, then children that still have default object names
            ' are renumbered.
            MyBase.OnIndexChanged(oldIndex, newIndex)
            UpdateResourceNames(oldIndex, newIndex)
        End Sub

        Private Sub UpdateResourceNames(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            For Each relation In GetRelationsAsSource(GetType(BacnetWirelessInputResource))
                UpdateResourceName(CType(relation.ToResource, BacnetWirelessInputResource), oldIndex, newIndex)
            Next
        End Sub

        Private Sub UpdateResourceName(ByVal resource As BacnetWirelessInputResource, ByVal oldindex As Integer, ByVal newIndex As Integer)
            ' Exact, case-sensitive comparison with the old default name, so user-renamed objects
            ' stay as they are. Example: moving from index 2 to 5 turns "Wireless Sensor 3 Temp"
            ' into "Wireless Sensor 6 Temp".
            If resource.ObjectName.Value.Equals(GetDefaultInputResourceName(resource.CustomInputName.Value, oldindex)) Then
                ' Update only the resources with the default name since they are not renamed by the user
                resource.ObjectName.Value = GetDefaultInputResourceName(resource.CustomInputName.Value, newIndex)
                ' The renamed property is saved on its own so the new name persists.
                resource.ObjectName.Save()
            End If
        End Sub

#End Region

    End Class

End Namespace
