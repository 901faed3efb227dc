' Models two ShortStack device resources, a damper actuator and a differential pressure sensor,
' each mapped onto one LonMark object and its network variables. Both follow the same setup path.
' InitializeProperties registers named properties, the getters fetch them back by key, and
' InternalSetupResource binds each one to a configuration property through a query path built from
' the object and variable names. That method then assigns formats and, for a new resource, seeds
' defaults and saves. The actuator reads and writes its control variable through the device's
' ILonService to move between manual and automatic operation. The pressure resource lets its
' variable type and format change at run time, pushing each format change to the variable, to the
' displayed resource format and to CovIncrement.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization.SerializationTools

Namespace Configuration.ShortStack

	''' <summary>
	''' Actuator resource on the DamperActuator object, with three network variables: position,
	''' command and control. Its present value and its modifiable value both come from the control
	''' variable, and writing that variable is how manual and automatic mode are chosen.
	''' </summary>
	<Serializable()> _
	<ComponentModel.Description("Internal Actuator")> _
	<DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
	<ResourceConfigurationInfo("VavActuator")>
	<PointTypeId(13)>
	Public Class ShortStackVavActuatorResource
		Inherits ShortStackResource
		Implements INetworkVariableModifiableValue
		Implements IPresentValueHolder

#Region "Members"
	
#Region "Resources"

		<NonSerialized()> _
		Private m_ActuatorPosition As ShortStackVavActuatorPositionResource
		''' <summary>
		''' Created on first read with index 0 and this resource as argument, then reused. Although
		''' the field is NonSerialized, GetObjectData writes it once it exists.
		''' </summary>
		Public ReadOnly Property ActuatorPosition As ShortStackVavActuatorPositionResource
			Get
				If m_ActuatorPosition Is Nothing Then
					m_ActuatorPosition = New ShortStackVavActuatorPositionResource(0, Me)
				End If
				Return m_ActuatorPosition
			End Get
		End Property
	
		<NonSerialized()> _
		Private m_ActuatorCommand As ShortStackVavActuatorCommandResource
		''' <summary>
		''' Same lazy pattern as ActuatorPosition: built on first read and persisted by
		''' GetObjectData only after that.
		''' </summary>
		Public ReadOnly Property ActuatorCommand As ShortStackVavActuatorCommandResource
			Get
				If m_ActuatorCommand Is Nothing Then
					m_ActuatorCommand = New ShortStackVavActuatorCommandResource(0, Me)
				End If
				Return m_ActuatorCommand
			End Get
		End Property

#End Region

#End Region

#Region "Properties"

		''' <summary>
		''' These names are the only inputs to the binding paths in InternalSetupResource and to the
		''' variable lookups in the advanced-mode functions, so changing one retargets both.
		''' </summary>
		Public ReadOnly Property LmoName As String
			Get
				Return "DamperActuator"
			End Get
		End Property

		Public ReadOnly Property PositionNetworkVariableName As String
			Get
				Return "nvoDamperPos"
			End Get
		End Property

		Public ReadOnly Property CommandNetworkVariableName As String
			Get
				Return "nvoDamperCmd"
			End Get
		End Property

		Public ReadOnly Property ControlNetworkVariableName As String
			Get
				Return "nviDamperCmd"
			End Get
		End Property

		''' <summary>
		''' Each getter looks up its property by the exact key that InitializeProperties registered.
		''' A misspelt key here or there breaks the pairing.
		''' </summary>
		Public ReadOnly Property DefaultValue As ScalarProperty
			Get
				Return Properties("DefaultValue")
			End Get
		End Property

		Public ReadOnly Property CovPeriodPosition As DrfConfigurationProperty
			Get
				Return Properties("CovPeriodPosition")
			End Get
		End Property

		Public ReadOnly Property CovMinSendTimePosition As DrfConfigurationProperty
			Get
				Return Properties("CovMinSendTimePosition")
			End Get
		End Property

		Public ReadOnly Property CovIncrementPosition As DrfConfigurationProperty
			Get
				Return Properties("CovIncrementPosition")
			End Get
		End Property

		Public ReadOnly Property CovPeriodCommand As DrfConfigurationProperty
			Get
				Return Properties("CovPeriodCommand")
			End Get
		End Property

		Public ReadOnly Property CovMinSendTimeCommand As DrfConfigurationProperty
			Get
				Return Properties("CovMinSendTimeCommand")
			End Get
		End Property

		Public ReadOnly Property CovIncrementCommand As DrfConfigurationProperty
			Get
				Return Properties("CovIncrementCommand")
			End Get
		End Property

		''' <summary>
		''' Unlike the six send-side properties, this one is bound to the control variable's
		''' SCPTmaxRcvTime. It is given no default when the resource is new.
		''' </summary>
		Public ReadOnly Property CovPeriodNetworkControl As DrfConfigurationProperty
			Get
				Return Properties("CovPeriodNetworkControl")
			End Get
		End Property

		''' <summary>
		''' Tells callers of the modifiable-value interface that Write takes a number.
		''' </summary>
		Public ReadOnly Property ValueType As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
			Get
				Return ModifiableValueType.Numeric
			End Get
		End Property

#End Region

#Region "Constructor and serialization"

		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Deserialization constructor. The fields this class persists are restored in
		''' SetObjectData.
		''' </summary>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Resource functions"

		''' <summary>
		''' Registers one Real32 scalar and seven DRF configuration properties. The getters above
		''' depend on these keys existing.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			Properties.Add(New ScalarProperty(Me, "DefaultValue", ScalarPropertyType.Real32Bits))
			Properties.Add(New DrfConfigurationProperty(Me, "CovPeriodPosition"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTimePosition"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovIncrementPosition"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovPeriodCommand"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTimeCommand"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovIncrementCommand"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovPeriodNetworkControl"))
		End Sub


		''' <summary>
		''' Builds one query prefix per variable, for example
		''' LonMarkObjects:ProgrammaticName="DamperActuator"/NetworkVariables:ProgrammaticName=nvoDamperPos.
		''' Each binding then appends a configuration property name. Position and command each get
		''' max send time, min send time and send delta; control gets max receive time.
		''' </summary>
		Protected Overrides Sub InternalSetupResource()
			Dim positionPropertyBindingContext As String = String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}", LmoName, PositionNetworkVariableName)
			Dim commandPropertyBindingContext As String = String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}", LmoName, CommandNetworkVariableName)
			Dim controlPropertyBindingContext As String = String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}", LmoName, ControlNetworkVariableName)
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriodPosition, positionPropertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTimePosition, positionPropertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovIncrementPosition, positionPropertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTsndDelta"))
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriodCommand, commandPropertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTimeCommand, commandPropertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovIncrementCommand, commandPropertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTsndDelta"))
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriodNetworkControl, controlPropertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTmaxRcvTime"))

			' Timing properties take the format of the configuration property they are bound to.
			' The two increment properties are handled separately below.
			CovPeriodPosition.Format = New TypeFormatInfo("SCPTmaxSendTime")
			CovMinSendTimePosition.Format = New TypeFormatInfo("SCPTminSendTime")
			CovPeriodCommand.Format = New TypeFormatInfo("SCPTmaxSendTime")
			CovMinSendTimeCommand.Format = New TypeFormatInfo("SCPTminSendTime")
			CovPeriodNetworkControl.Format = New TypeFormatInfo("SCPTmaxRcvTime")

			' When the flag is false, both increments are first given the SCPTsndDelta format so
			' their stored values can be read as integers. They are then switched to
			' SNVT_lev_percent and rewritten through GetIncrementTwoBytesValue. When the flag is
			' true, only the percent format is set and the values are left alone.
			If Not m_CovIncrementFormatChanged Then
				CovIncrementPosition.Format = New TypeFormatInfo("SCPTsndDelta")
				CovIncrementCommand.Format = New TypeFormatInfo("SCPTsndDelta")

				' The values must be read before the format switch below, while they are still
				' interpreted as SCPTsndDelta.
				Dim commandItem As Integer = CType(CovIncrementCommand.Value, Integer)
				Dim positionItem As Integer = CType(CovIncrementPosition.Value, Integer)

				CovIncrementCommand.Format = New TypeFormatInfo("SNVT_lev_percent")
				CovIncrementPosition.Format = New TypeFormatInfo("SNVT_lev_percent")

				' The converted numbers are written only after the switch, so they are stored
				' under SNVT_lev_percent.
				CovIncrementCommand.FastSetValue(GetIncrementTwoBytesValue(commandItem))
				CovIncrementPosition.FastSetValue(GetIncrementTwoBytesValue(positionItem))
			Else
				CovIncrementPosition.Format = New TypeFormatInfo("SNVT_lev_percent")
				CovIncrementCommand.Format = New TypeFormatInfo("SNVT_lev_percent")
			End If

			' Runs after the format block, so the increment defaults of 1 are written in percent
			' format. The display format is percent, the default value is 50.0, and Save persists
			' the seeded values.
			If IsNew Then
				CovPeriodPosition.Value = 600
				CovMinSendTimePosition.Value = 10
				CovIncrementPosition.Value = 1
				CovPeriodCommand.Value = 600
				CovMinSendTimeCommand.Value = 10
				CovIncrementCommand.Value = 1
				DefaultValue.Value = 50.0
				Me.ResourceFormat = New EngineeringUnitsFormat(Units.EngineeringUnits.lev_percent)
				Save()
			End If

		End Sub

		''' <summary>
		''' pow is 65536 and pow / 400.0 is 163.84. Below 65536, a value under 163.84 is returned
		''' unchanged (100 gives 100), while a larger one is divided by 200 (1000 gives 5.0). From
		''' 65536 up, the value is first integer-divided by 65535 and then divided by 200 (131070
		''' gives 2, then 0.01).
		''' </summary>
		Private Function GetIncrementTwoBytesValue(ByVal value As Integer) As Single
			Dim pow As Integer = (2 ^ 16)

			If (value < pow) Then
				Return If(value < (pow / 400.0), value, value / 200.0)
			Else
				Return ((value \ (pow - 1)) / 200.0)
			End If
		End Function	

#Region "Advanced mode"

		''' <summary>
		''' Each call fetches ILonService from the device, finds the variable by programmatic name
		''' under LmoName, and reformats it to SNVT_lev_percent with the service's program id before
		''' returning it. DevicePlatform and its Device are dereferenced without a Nothing check, so
		''' both must be set.
		''' </summary>
		Public Function GetControlNetworkVariable() As INetworkVariable
			Dim lonService As ILonService = DevicePlatform.Device.GetService(Of ILonService)()

			Dim controlVariable As INetworkVariable = CType(lonService.LonMarkObjects(LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & ControlNetworkVariableName, False), INetworkVariable)
			CType(controlVariable, ILonDataObject).ChangeFormat(New TypeFormatInfo("SNVT_lev_percent", FileScope.First, lonService.ProgramId))
			Return controlVariable
		End Function

		''' <summary>
		''' Same lookup and percent reformatting as the control variable, applied to the command
		''' variable.
		''' </summary>
		Public Function GetCommandNetworkVariable() As INetworkVariable
			Dim lonService As ILonService = DevicePlatform.Device.GetService(Of ILonService)()

			Dim commandVariable As INetworkVariable = CType(lonService.LonMarkObjects(LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & CommandNetworkVariableName, False), INetworkVariable)
			CType(commandVariable, ILonDataObject).ChangeFormat(New TypeFormatInfo("SNVT_lev_percent", FileScope.First, lonService.ProgramId))
			Return commandVariable
		End Function

		''' <summary>
		''' Same lookup and percent reformatting, applied to the position variable.
		''' </summary>
		Public Function GetPositionNetworkVariable() As INetworkVariable
			Dim lonService As ILonService = DevicePlatform.Device.GetService(Of ILonService)()

			Dim positionVariable As INetworkVariable = CType(lonService.LonMarkObjects(LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & PositionNetworkVariableName, False), INetworkVariable)
			CType(positionVariable, ILonDataObject).ChangeFormat(New TypeFormatInfo("SNVT_lev_percent", FileScope.First, lonService.ProgramId))
			Return positionVariable
		End Function

		''' <summary>
		''' Manual means the control value lies in the range greater than 0 and at most 100. Zero,
		''' negative values and anything above 100 count as automatic; for example, the 163.835 that
		''' Write sends for automatic gives False. With forceRefresh set, the variable is refreshed
		''' before it is read.
		''' </summary>
		Public Function IsManual(ByVal forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual

			Dim isInManual As Boolean = False
			Dim controlVariable As INetworkVariable = GetControlNetworkVariable()

			If (forceRefresh) Then
				CType(controlVariable, ILonDataObject).Refresh()
			End If

			Dim pos As Double = CType(CType(controlVariable, ILonDataObject).Value, Double)
			If pos > 0 AndAlso pos <= 100 Then
				isInManual = True
			End If

			Return isInManual
		End Function

		''' <summary>
		''' forceRefresh is not consulted, so this returns whatever value the control variable
		''' object currently holds.
		''' </summary>
		Public Function Read(ByVal forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
			Return CType(GetControlNetworkVariable(), ILonDataObject).Value
		End Function

		''' <summary>
		''' In manual mode the given value goes straight to the control variable. It is expected to
		''' fall in the range 0 to 100, so that IsManual reports manual afterwards.
		''' </summary>
		Public Sub Write(ByVal value As Double, ByVal modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
			If modeIsManual Then
				CType(GetControlNetworkVariable(), ILonDataObject).Value = value
			Else
				' Setting the value to 163.835, would make the LCO to handover to Auto mode.
				CType(GetControlNetworkVariable(), ILonDataObject).Value = 163.835
			End If

		End Sub

		''' <summary>
		''' The present value is the control variable, not the position variable.
		''' </summary>
		Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
			Return Read(False)
		End Function

		''' <summary>
		''' The cast to Single needs the control value to be numeric. ResourceFormat, set to percent
		''' on a new resource, is used when present; otherwise the plain number is returned.
		''' </summary>
		Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
			Dim valueToFormat As Single = CType(IPresentValueHolder_GetValue(), Single)
			If ResourceFormat IsNot Nothing Then
				Return ResourceFormat.GetFormattedText(valueToFormat, Project)
			End If
			Return CStr(valueToFormat)
		End Function

		Private Function IPresentValueHolder_GetFormat() As PortFormat Implements IPresentValueHolder.GetFormat
			Return ResourceFormat
		End Function

#End Region

	
		''' <summary>
		''' The child resources are written only once their lazy getters have created them. The flag
		''' is always written.
		''' </summary>
		Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.GetObjectData(info, context)
			If m_ActuatorPosition IsNot Nothing Then info.AddValue("m_ActuatorPosition", m_ActuatorPosition)
			If m_ActuatorCommand IsNot Nothing Then info.AddValue("m_ActuatorCommand", m_ActuatorCommand)
			info.AddValue("m_CovIncrementFormatChanged", m_CovIncrementFormatChanged)
		End Sub

		''' <summary>
		''' A missing entry leaves its field Nothing, and the lazy getters then create a fresh
		''' child.
		''' </summary>
		Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
			MyBase.SetObjectData(info)
			TryGetElementInSerializationInfo(info, "m_ActuatorPosition", Me.m_ActuatorPosition)
			TryGetElementInSerializationInfo(info, "m_ActuatorCommand", Me.m_ActuatorCommand)
			m_CovIncrementFormatChanged = TryGetElementInSerializationInfo(info, "m_CovIncrementFormatChanged", Me.m_CovIncrementFormatChanged)
		End Sub

#End Region

		
		''' <summary>
		''' Selects the increment-conversion branch in InternalSetupResource. It is persisted by
		''' hand in GetObjectData despite the NonSerialized mark.
		''' </summary>
		<NonSerialized()>
		Private m_CovIncrementFormatChanged As Boolean

	End Class


  ''' <summary>
  ''' Differential pressure resource on the DiffPressure object's nvoDiffPressure variable. Its type
  ''' may be switched among the included types, SNVT_press_p and SNVT_press_f. Type and Format are
  ''' kept in sync with the device variable, the displayed resource format and CovIncrement.
  ''' </summary>
  <Serializable()> _
  <ComponentModel.Description("VAV Differential Pressure")> _
  <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
  <ResourceConfigurationInfo("VavDiffPressure")> _
  Public Class ShortStackVavDiffPressureResource
    Inherits ShortStackResource
    Implements INetworkVariableChangeableType
    Implements IPresentValueHolder
#Region "dynamic Type & Format"

    ''' <summary>
    ''' Persisted by name in GetObjectData and rebuilt from that name in SetObjectData.
    ''' </summary>
    <NonSerialized()>
    Private m_Type As TypeFormatInfo


    ''' <summary>
    ''' The stored object is value.Type, not the argument itself. Changes are detected by reference,
    ''' so an equal but distinct instance still raises PropertyChanged and marks the project
    ''' changed. Project must be set.
    ''' </summary>
    Public Overloads Property Type As TypeFormatInfo Implements INetworkVariableChangeableType.Type
      Get
        Return m_Type
      End Get
      Set(value As TypeFormatInfo)
        value = value.Type
        If m_Type IsNot value Then
          Dim pre As PropertyChangedEventArgs = New PropertyChangedEventArgs(Me, "Type", m_Type, value)
          m_Type = value
          OnPropertyChanged(pre)
          Me.Project.NotifyProjectChanged()
        End If

        ' When the current format belongs to another type instance (for example, after switching
        ' from SNVT_press_p to SNVT_press_f), a default US or SI format is derived from the new
        ' type. It is assigned through the Format setter, so all of that setter's propagation
        ' runs.
        If Format Is Nothing OrElse Not m_Type Is Format.Type Then
          Dim nFormat As TypeFormatInfo = m_Type.Clone()
          If Me.Project.MeasurementSystem = MeasurementSystem.US Then
            nFormat.ChangeToDefaultUS()
          Else
            nFormat.ChangeToDefaultSI()
          End If
          Me.Format = nFormat
        End If
      End Set
    End Property

    <NonSerialized>
    Private m_Format As TypeFormatInfo


    ''' <summary>
    ''' Compared with Object.Equals. A differing value must not be Nothing, because it is cloned.
    ''' The steps are: store a clone, push another clone to the device variable when a platform
    ''' exists, rebuild ResourceFormat, raise the change, update dependent users, then copy the
    ''' format to CovIncrement and save it.
    ''' </summary>
    Public Overloads Property Format As TypeFormatInfo Implements INetworkVariableChangeableType.Format
      Get
        Return m_Format
      End Get
      Set(value As TypeFormatInfo)
        If Not Object.Equals(value, m_Format) Then
          Dim pre As PropertyChangedEventArgs = New PropertyChangedEventArgs(Me, "Format", m_Format, value)
          m_Format = value.Clone()
          Dim nvs As INetworkVariable() = GetNetworkVariables()
          If nvs IsNot Nothing Then
            CType(nvs(0), ILonDataObject).ChangeFormat(m_Format.Clone(), True)
          End If
          AssignDrfResourceFormat()
          OnPropertyChanged(pre)
          UpdateResourceDrivenUsers()

          If m_Format IsNot Nothing Then
            Dim startingValue As Object = CovIncrement.Value
            AssignCovIncrementFormat()
            CovIncrement.Save()
          End If
        End If
      End Set
    End Property

#End Region

#Region "Properites"

    ''' <summary>
    ''' Used both for the binding path in InternalSetupResource and for the variable lookup in
    ''' GetNetworkVariables.
    ''' </summary>
    Public ReadOnly Property LmoName As String
      Get
        Return "DiffPressure"
      End Get
    End Property

    Public ReadOnly Property NetworkVariableName As String
      Get
        Return "nvoDiffPressure"
      End Get
    End Property

    Public ReadOnly Property CovPeriod As DrfConfigurationProperty
      Get
        Return Properties("CovPeriod")
      End Get
    End Property

    Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
      Get
        Return Properties("CovMinSendTime")
      End Get
    End Property


    ''' <summary>
    ''' After setup and after each Format or measurement-system change, its format is set to a copy
    ''' of Format.
    ''' </summary>
    Public ReadOnly Property CovIncrement As DrfConfigurationProperty
      Get
        Return Properties("CovIncrement")
      End Get
    End Property

#End Region

#Region "Constructor and serialization"

    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "Resource functions"

    ''' <summary>
    ''' ZeroCalibration is registered but has no getter here, so it is reached only by its key.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      Properties.Add(New ScalarProperty(Me, "ZeroCalibration", ScalarPropertyType.SignedInteger32Bits))
      Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovIncrement"))
    End Sub

    ''' <summary>
    ''' Type and Format are saved as full name strings, so both must be non-Nothing when the
    ''' resource is serialized.
    ''' </summary>
    Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
      MyBase.GetObjectData(info, context)
      info.AddValue("Type", m_Type.FullTypeName)
      info.AddValue("Format", m_Format.FullFormatName)
    End Sub

    ''' <summary>
    ''' Both fields are rebuilt only when a Type entry exists; GetString then requires a Format
    ''' entry too. Without a Type entry, both stay Nothing and InternalSetupResource installs the
    ''' defaults.
    ''' </summary>
    Protected Overrides Sub SetObjectData(info As SerializationInfo)
      MyBase.SetObjectData(info)
      Dim fullType As String = String.Empty

      If TryGetElementInSerializationInfo(info, "Type", fullType) Then
        m_Type = New TypeFormatInfo(fullType)
        m_Format = New TypeFormatInfo(info.GetString("Format"))
      End If
    End Sub

    ''' <summary>
    ''' Binds CovPeriod, CovMinSendTime and CovIncrement to the variable's SCPTmaxSendTime,
    ''' SCPTminSendTime and SCPTsndDelta.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      Dim propertyBindingContext As String = String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}", LmoName, NetworkVariableName)
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, propertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, propertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovIncrement, propertyBindingContext + "/ConfigurationProperties:ProgrammaticName=SCPTsndDelta"))
      CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime")
      CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime")
      CovIncrement.Format = New TypeFormatInfo("SCPTsndDelta")
      ' With no restored type, SNVT_press_p is used, with its #US or #SI format chosen by the
      ' project's measurement system. The fields are set directly, bypassing the setters, so no
      ' device push or change event happens here.
      If m_Type Is Nothing Then
        m_Type = New TypeFormatInfo("SNVT_press_p")
        If Project.MeasurementSystem = MeasurementSystem.US Then
          m_Format = New TypeFormatInfo("SNVT_press_p#US")
        Else
          m_Format = New TypeFormatInfo("SNVT_press_p#SI")
        End If
        AssignDrfResourceFormat()
      End If
      ' Replaces the SCPTsndDelta format set a few lines above with a copy of Format, whether the
      ' format was restored or defaulted.
      CovIncrement.Format = Format.Clone()
      UpdateResourceDrivenUsers()

      ' A new resource gets a period of 600 and a minimum send time of 10. The increment of 1 is
      ' entered under the SI pressure format, which is then switched to its US default if the
      ' project uses US units.
      If IsNew Then
        CovPeriod.Value = 600
        CovMinSendTime.Value = 10
        CovIncrement.Format = New TypeFormatInfo("SNVT_press_p#SI")
        CovIncrement.Value = 1

        If Me.ResourceManager.Project.MeasurementSystem = MeasurementSystem.US Then
          CovIncrement.Format.ChangeToDefaultUS()
        End If
        Save()
      End If
    End Sub

    ''' <summary>
    ''' Refreshes the device variable's type and, if it is not the same instance as Type, pushes the
    ''' resource's type before the base configuration runs. Indexing the result assumes a device
    ''' platform exists, since GetNetworkVariables returns Nothing without one.
    ''' </summary>
    Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
      Dim nv As INetworkVariable = GetNetworkVariables(0)
      nv.RefreshType()
      If Me.Type IsNot nv.Type Then
        SetType()
      End If
      MyBase.InternalConfigureDevice(platform)
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no device platform. Otherwise it looks up the single variable,
    ''' reformats it when its full format name differs from Format's, and wraps it in a one-element
    ''' array.
    ''' </summary>
    Public Function GetNetworkVariables() As INetworkVariable() Implements INetworkVariableChangeableType.GetNetworkVariables
      If DevicePlatform Is Nothing Then
        Return Nothing
      End If

      Dim nv As INetworkVariable = CType(DevicePlatform.Device.GetService(Of ILonService).LonMarkObjects(LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & NetworkVariableName, False), INetworkVariable)
      If Format IsNot Nothing AndAlso CType(nv, ILonDataObject).Format.FullFormatName <> Format.FullFormatName Then
        CType(nv, ILonDataObject).ChangeFormat(Format.Clone())
      End If
      Return New INetworkVariable() {nv}
    End Function

    ''' <summary>
    ''' Gives up silently when there is no platform or device, or when the service cannot change
    ''' types offline and the device is offline. A bound variable is left untouched.
    ''' </summary>
    Public Overridable Sub SetType() Implements INetworkVariableChangeableType.SetType
      If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then
        Return
      End If

      Dim nv As INetworkVariable = GetNetworkVariables(0)
      If Not DevicePlatform.Device.GetService(Of ILonService).IsFeatureSupported(ServerFeature.NetworkVariableChangeTypeOffline) AndAlso Not DevicePlatform.DeviceIsOnline Then
        Return 'Cannot set type is cannot be changed
      End If

      If Not nv.IsBound Then
        nv.ChangeType(Type.Clone(), False)
        CType(nv, ILonDataObject).ChangeFormat(Format.Clone(), True)
        WriteConfigurationProperties(DevicePlatform)

        'CreateInactiveResource(resource type, index). Then, use this NV definition resource to push configuration properties to the device.
        'This NV Definition resource hold all binding information.
        Dim nvDefinitionResource As ShortStackNvDefinitionResource = CType(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackNvDefinitionResource), 0), ShortStackNvDefinitionResource)
        ' The definition resource created above carries the binding information used to push the
        ' configuration properties.
        nvDefinitionResource.ConfigureDeviceAsync(DevicePlatform)
      End If
    End Sub

    ''' <summary>
    ''' Only variable types whose Name is SNVT_press_p or SNVT_press_f are offered.
    ''' </summary>
    Private Function GetIncludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetIncludedTypes
      Return New List(Of IObjectMemberEvaluator) From {
        New GenericObjectMemberEvaluator(Of String)("SNVT_press_p", "Name"),
        New GenericObjectMemberEvaluator(Of String)("SNVT_press_f", "Name")
      }
    End Function

    Private Function GetExcludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetExcludedTypes
      Return New List(Of IObjectMemberEvaluator) From {
        New StaticObjectMemberEvaluator(True)
      }
    End Function

    ''' <summary>
    ''' Keeps CovIncrement's format equal to Format. It does nothing while Format is Nothing.
    ''' </summary>
    Private Sub AssignCovIncrementFormat()
      If Format IsNot Nothing Then
        CovIncrement.Format = Format.Clone()
      End If
    End Sub

    ''' <summary>
    ''' The unit comes from the format's conversion info when that has a positive language index,
    ''' and from the type's root node otherwise. Nothing changes while the project is missing or is
    ''' changing device platform. A mapped unit gives an engineering-units format; an unmapped but
    ''' named unit gives a DrfFormat with auto-selection off; with neither, ResourceFormat keeps its
    ''' old value. Format must be set.
    ''' </summary>
    Private Sub AssignDrfResourceFormat()
      Dim conv As FormatConversionInfo = [Format].ConversionInfo
      Dim unitName As String
      Dim langUnitIndex As Integer
      Dim languageScope As FileScope
      If conv IsNot Nothing AndAlso conv.LanguageIndex > 0 Then
        unitName = conv.Units
        langUnitIndex = conv.LanguageIndex
        languageScope = conv.LanguageScope
      Else
        unitName = [Format].TypeRootNode.NodeInfo.Units
        langUnitIndex = [Format].TypeRootNode.NodeInfo.LangUnitIndex
        languageScope = CType([Format].TypeRootNode.NodeInfo.LangUnitScope, FileScope)
      End If

      Dim unit As Units.Unit = LonUnitMappingManager.GetUnit(langUnitIndex, languageScope, [Format].ProgramId)
      If Me.Project IsNot Nothing AndAlso Me.Project.ChangingDevicePlatform = False Then
        If unit IsNot Nothing Then
          Me.ResourceFormat = New EngineeringUnitsFormat(unit)
        ElseIf Not String.IsNullOrEmpty(unitName) Then
          'Avoid autoselection
          Me.ResourceFormat = New DrfFormat([Format].Clone())
          CType(Me.ResourceFormat, DrfFormat).AutoSelect = False
        End If
      End If
    End Sub

    ''' <summary>
    ''' Format is changed in place rather than through its setter, so only CovIncrement is
    ''' re-synchronised here.
    ''' </summary>
    Public Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
      MyBase.ChangeMeasurementSystem(newSystem)

      If newSystem = MeasurementSystem.US Then
        [Format].ChangeToDefaultUS()
      Else
        [Format].ChangeToDefaultSI()
      End If

      AssignCovIncrementFormat()
    End Sub

    ''' <summary>
    ''' Reads the first and only variable, so a device platform must exist.
    ''' </summary>
    Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
      Return CType(GetNetworkVariables(0), ILonDataObject).Value
    End Function

    ''' <summary>
    ''' Same formatting rule as the actuator: ResourceFormat when set, otherwise the plain Single.
    ''' </summary>
    Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
      Dim valueToFormat As Single = CType(IPresentValueHolder_GetValue(), Single)
      If ResourceFormat IsNot Nothing Then
        Return ResourceFormat.GetFormattedText(valueToFormat, Project)
      End If
      Return CStr(valueToFormat)
    End Function

    Private Function IPresentValueHolder_GetFormat() As PortFormat Implements IPresentValueHolder.GetFormat
      Return ResourceFormat
    End Function

#End Region

  End Class
End Namespace
