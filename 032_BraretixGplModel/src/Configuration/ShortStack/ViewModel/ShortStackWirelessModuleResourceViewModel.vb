' View model that presents a wireless module resource in a property grid. It wraps the model's
' sensor ID, sensor type, repeat time and max receive time properties, and adds a computed type
' label for reports. Whenever the model's sensor type changes, the EnOcean profile for that type
' decides which LonWorks properties are editable and which choices the repeat time offers. The
' change handler is attached during initialization and detached on reinitialization and disposal.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.ShortStack.ViewModel

	<ResourceBlockInfo(GetType(ShortStackWirelessModule))>
	Public Class ShortStackWirelessModuleResourceViewModel
		Inherits ShortStackResourceViewModel

		#Region "Attributes"
		
        ''' <summary>
        ''' Labels keyed by value for the repeat time choices. They are captured from the profile
        ''' input bound to RepeatTime and stay Nothing until such a profile is found.
        ''' </summary>
        Private m_EnumerationValues As Dictionary(Of Double, String)
		''' <summary>
		''' Cache that maps an equipment profile value to "profile: name". It is built once, on the
		''' first request for the reportable type.
		''' </summary>
		Private m_Modules As Dictionary(Of Integer, String)
		
		#End Region
		
		#Region "Properties"

        <Category("Sensor Information")>
		<DisplayName("Sensor ID")>
        <MaxLength(8)>
        Public ReadOnly Property ModuleId As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("ModuleId"), GenericProperty(Of String))
            End Get
        End Property
		
        <Category("Sensor Information")>
        <DisplayName("Sensor type")>
        Public ReadOnly Property ModuleType As PropertyWithUnits(Of Integer)
            Get
                Return CType(Me.Properties("ModuleType"), PropertyWithUnits(Of Integer))
            End Get
        End Property
        
        <Category("LonWorks properties")>
        <DisplayName("Number of buttons")>
        <CustomEnumProvider("OnQueryEnumMembers", False, True)>
        <Operational(False)>
        Public ReadOnly Property RepeatTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Me.Properties("RepeatTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property
		
		<Category("LonWorks properties")>
        <DisplayName("Max receive time")>
        <Operational(False)>
        <Range(0.0, 65535.0)>
        Public ReadOnly Property MaxReceiveTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Me.Properties("MaxReceiveTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property
		
		<Browsable(False)>
		<Reportable(True, 30, "Type")>
		Public ReadOnly Property ReportableType() As CustomGenericProperty(Of String)
			Get
				Return CType(Me.Properties("ReportableType"), CustomGenericProperty(Of String))
			End Get
		End Property
		
		#End Region
		
		#Region "Methods"
		
        Public Sub New(ByVal value As ShortStackWirelessModuleResource)
            MyBase.New(value)
        End Sub
		
		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()

			Dim resource As ShortStackWirelessModuleResource = CType(Me.ModelResource, ShortStackWirelessModuleResource)

            Me.AddViewModelPropertyWithReference(resource.ModuleId, New GenericProperty(Of String)(Me, "ModuleId"))
            Me.AddViewModelPropertyWithReference(resource.ModuleType, New PropertyWithUnits(Of Integer)(Me, "ModuleType"))
            Me.AddViewModelPropertyWithReference(resource.RepeatTime, New PropertyWithUnits(Of Integer)(Me, "RepeatTime"))
            Me.AddViewModelPropertyWithReference(resource.MaxReceiveTime, New PropertyWithUnits(Of Integer)(Me, "MaxReceiveTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))

            Me.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))
			' Keeps max receive time in seconds, the unit given when it was created.
			Me.MaxReceiveTime.FreezeUnits = True

            SetDisplayableProperties()
            AddLonWorksProperties()
            AddHandler resource.ModuleType.ValueChanged, AddressOf OnModuleTypeChanged
        End Sub
		
		Protected Overrides Sub OnReinitializeViewProperties()
			' Detaching here means the handler added in InitializeViewProperties is not left
			' attached twice if initialization runs again.
			RemoveHandler CType(ModelResource, ShortStackWirelessModuleResource).ModuleType.ValueChanged, AddressOf OnModuleTypeChanged
			MyBase.OnReinitializeViewProperties()
		End Sub
		
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' The Disposed guard keeps a repeated Dispose from touching the model resource again.
			If Not Me.Disposed Then
                RemoveHandler CType(ModelResource, ShortStackWirelessModuleResource).ModuleType.ValueChanged, AddressOf OnModuleTypeChanged
			End If
			MyBase.Dispose(disposing)
		End Sub
		
		Private Sub OnModuleTypeChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			SetDisplayableProperties()
		End Sub
		
		Private Sub SetDisplayableProperties()
            ' The sensor type value selects the profile. If no profile matches, the attributes and
            ' the captured enumeration values are left as they were.
            Dim equipmentProfile As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(CType(Me.ModelResource, ShortStackWirelessModuleResource).ModuleType.Value))
			If equipmentProfile IsNot Nothing Then
                ' Both properties are first made non-operational. Only those named by a profile
                ' input, compared ignoring case, are then switched back to operational.
                Me.MaxReceiveTime.AddAttribute(New OperationalAttribute(False))
                Me.RepeatTime.AddAttribute(New OperationalAttribute(False))
                For Each deviceInputProperty As EnOceanDeviceInputPropertyInfo In equipmentProfile.DeviceInputProperties
                    Select Case True
                        Case String.Equals(deviceInputProperty.BoundProperty, "MaxReceiveTime", StringComparison.InvariantCultureIgnoreCase)
                            Me.MaxReceiveTime.AddAttribute(New OperationalAttribute(True))
                        Case String.Equals(deviceInputProperty.BoundProperty, "RepeatTime", StringComparison.InvariantCultureIgnoreCase)
                            Me.m_EnumerationValues = deviceInputProperty.EnumerationValues
                            Me.RepeatTime.AddAttribute(New OperationalAttribute(True))
                    End Select
                Next
            End If
		End Sub
		
		Private Function OnQueryEnumMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
			Dim enumMembers As New List(Of PropertyEnumMember)

            If Me.m_EnumerationValues IsNot Nothing Then
                ' Each captured value becomes one enumeration member with its label. With nothing
                ' captured, an empty list is returned.
                For Each de As Double In Me.m_EnumerationValues.Keys
                    enumMembers.Add(New PropertyEnumMember(de, Me.m_EnumerationValues(de)))
                Next
            End If
			Return enumMembers
        End Function

		Private Sub AddSensorsToTree()
		End Sub
		
		Private Function GetFormattedObjectType() As String
			If Me.m_Modules Is Nothing Then
				' Walks every device group recursively once and keeps the result for later calls.
				Me.m_Modules = New Dictionary(Of Integer, string)()
				For Each childGroup As EnOceanDeviceGroupInfo In EnOceanDeviceProfileManager.DeviceInfo.Groups
					LoadSensors(childGroup, m_Modules)
				Next
			End If
			' A sensor type that no known device uses yields an empty string.
			If Me.m_Modules.ContainsKey(CType(Me.ModuleType, GenericProperty(Of Integer)).Value) Then
				Return Me.m_Modules(CType(Me.ModuleType, GenericProperty(Of Integer)).Value)
			End If

			Return ""
		End Function
		
		Private Sub LoadSensors(ByVal group As EnOceanDeviceGroupInfo, ByVal holder As Dictionary(Of Integer, String))
			For Each device As EnOceanDeviceInfo In group.Devices
				' Assigning through the indexer means a later device with the same profile value
				' replaces the earlier label instead of throwing.
				Me.m_Modules(device.EquipmentProfileValue) = device.EquipmentProfile & ": " & device.Name
			Next
			For Each childGroup As EnOceanDeviceGroupInfo In group.Groups
				LoadSensors(childGroup, holder)
			Next
		End Sub
		
		#End Region
		
	End Class
End Namespace
