' Presents a wireless module resource to a property grid. View properties are bound to the model
' resource's properties. The module's EnOcean profile decides whether RepeatTime and
' MaxReceiveTime are operational and supplies RepeatTime's drop-down values. A change of module
' type re-runs that decision through an event handler, which is detached on reinitialization and
' disposal. The class also builds a cached label text for the module type and picks input view
' models by BACnet object type.
Option Strict On
Option Explicit On
Option Infer On


Imports System.ComponentModel
Imports RALNEZO.Gpl.Info.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Info
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.ViewModel.Common
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Namespace Configuration.Bacnet.ViewModel
    <ResourceBlockInfo(GetType(BacnetWirelessModule))>
    Public Class BacnetWirelessModuleResourceViewModel
        Inherits BacnetResourceViewModel

        ''' <summary>
        ''' Filled by SetDisplayableProperties from the profile's RepeatTime entry and read by
        ''' OnQueryEnumMembers; it is Nothing until a profile with that entry has been seen.
        ''' </summary>
        Private m_EnumerationValues As Dictionary(Of Double, String)
        ''' <summary>
        ''' Maps profile values to label text; built once on the first GetFormattedObjectType call.
        ''' </summary>
        Private m_Modules As Dictionary(Of Integer, String)

#Region "Property"

        ''' <summary>
        ''' Gets the name of the imported custom device
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                ' Created in InitializeViewProperties from the resource name, with no model
                ' reference.
                Return DirectCast(Properties.Item("ObjectName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="BacnetWirelessModule"/> Id.
        ''' </summary>
        <Category("Sensor Information")>
        <DisplayName("Sensor ID")>
        <MaxLength(8)>
        Public ReadOnly Property ModuleId As GenericProperty(Of String)
            Get
                ' Bound to the model's ModuleId in InitializeViewProperties.
                Return DirectCast(Me.Properties.Item("ModuleId"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="BacnetWirelessModule"/> type.
        ''' </summary>
        <Category("Sensor Information")>
        <DisplayName("Sensor type")>
        Public ReadOnly Property ModuleType As PropertyWithUnits(Of Double)
            Get
                Return DirectCast(Me.Properties.Item("ModuleType"), PropertyWithUnits(Of Double))
            End Get
        End Property


        ''' <summary>
        ''' RepeatTime only for rocker switch module.
        ''' </summary>
        <Category("BACnet properties")>
        <DisplayName("Number of buttons")>
        <CustomEnumProvider("OnQueryEnumMembers", False, True)>
        <Operational(False)>
        Public ReadOnly Property RepeatTime As PropertyWithUnits(Of Integer)
            Get
                ' The CustomEnumProvider attribute names OnQueryEnumMembers, so this drop-down
                ' lists the current profile's enumeration values; renaming that method breaks the
                ' link.
                Return DirectCast(Me.Properties.Item("RepeatTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' MaxReceiveTime
        ''' </summary>
        <Category("BACnet properties")>
        <DisplayName("Max receive time")>
        <Operational(False)>
        Public ReadOnly Property MaxReceiveTime As PropertyWithUnits(Of Integer)
            Get
                ' Starts non-operational and is enabled by SetDisplayableProperties only when the
                ' profile binds it.
                Return DirectCast(Me.Properties.Item("MaxReceiveTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                ' Hidden from the grid but included in reports; its text comes from
                ' GetFormattedObjectType.
                Return DirectCast(Me.Properties.Item("ReportableType"), CustomGenericProperty(Of String))
            End Get
        End Property


#End Region

#Region " Constructor & Method "

        Public Sub New(ByVal value As BacnetWirelessModuleResource)
            MyBase.New(value)

        End Sub

        ''' <summary>
        ''' Binds the view properties to the model resource, sets the initial operational state, and
        ''' then subscribes to module type changes.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim sensor As BacnetWirelessModuleResource = DirectCast(Me.ModelResource, BacnetWirelessModuleResource)
            ' ObjectName gets a Nothing reference and a copy of sensor.Name, and its attributes
            ' are supplied here rather than taken from the model.
            Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "ObjectName", sensor.Name), New System.Attribute() {
                                                     New CategoryAttribute("General"),
                                                     New DisplayNameAttribute("Object name"),
                                                     New MaxLengthAttribute(32)
                                                     })

            ' These four view properties take their values from the matching model properties.
            Me.AddViewModelPropertyWithReference(sensor.ModuleId, New GenericProperty(Of String)(Me, "ModuleId"))
            Me.AddViewModelPropertyWithReference(sensor.ModuleType, New PropertyWithUnits(Of Double)(Me, "ModuleType"))

            Me.AddViewModelPropertyWithReference(sensor.RepeatTime, New PropertyWithUnits(Of Integer)(Me, "RepeatTime"))
            Me.AddViewModelPropertyWithReference(sensor.MaxReceiveTime, New PropertyWithUnits(Of Integer)(Me, "MaxReceiveTime"))

            'ReportableType usage is for BacnetWirelessModule and should be Nothing for BacnetWirelessInput resource.
            Me.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", New Func(Of String)(AddressOf GetFormattedObjectType)))

            ' Runs before the handler is attached, so the initial state matches the current module
            ' type.
            Me.SetDisplayableProperties()
            AddHandler sensor.ModuleType.ValueChanged, AddressOf Me.OnModuleTypeChanged
        End Sub

        Protected Overrides Sub OnReinitializeViewProperties()
            ' Removes the handler attached in InitializeViewProperties before the base
            ' reinitialization, so each initialization keeps one subscription.
            RemoveHandler DirectCast(Me.ModelResource, BacnetWirelessModuleResource).ModuleType.ValueChanged, AddressOf Me.OnModuleTypeChanged
            MyBase.OnReinitializeViewProperties()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Disposed check keeps a repeated Dispose from removing the handler again through
            ' the model resource.
            If Not Disposed Then
                RemoveHandler DirectCast(Me.ModelResource, BacnetWirelessModuleResource).ModuleType.ValueChanged, AddressOf Me.OnModuleTypeChanged
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Every module type change recomputes which BACnet properties are operational.
        ''' </summary>
        Private Sub OnModuleTypeChanged(ByVal sender As System.Object, ByVal e As PropertyValueChangedEventArgs)
            SetDisplayableProperties()
        End Sub

        ''' <summary>
        ''' Looks up the EnOcean profile for the module type, converted to Integer. If a profile is
        ''' found, both properties are first made non-operational and then enabled only for the
        ''' input properties the profile binds to them, compared without regard to case. If no
        ''' profile is found, the attributes are left as they were.
        ''' </summary>
        Private Sub SetDisplayableProperties()

            'RepeatTime
            'MaxReceiveTime
            Dim deviceInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(DirectCast(Me.ModelResource, BacnetWirelessModuleResource).ModuleType.Value))
            If deviceInfo IsNot Nothing Then
                Me.MaxReceiveTime.AddAttribute(New OperationalAttribute(False))
                Me.RepeatTime.AddAttribute(New OperationalAttribute(False))

                For Each inputProp As EnOceanDeviceInputPropertyInfo In deviceInfo.DeviceInputProperties
                    Select Case True
                        Case String.Equals(inputProp.BoundProperty, "MaxReceiveTime", StringComparison.InvariantCultureIgnoreCase)
                            Me.MaxReceiveTime.AddAttribute(New OperationalAttribute(True))
                            Continue For

                        Case String.Equals(inputProp.BoundProperty, "RepeatTime", StringComparison.InvariantCultureIgnoreCase)
                            'so we can use it to drop down values
                            Me.m_EnumerationValues = inputProp.EnumerationValues
                            Me.RepeatTime.AddAttribute(New OperationalAttribute(True))
                            Continue For

                    End Select
                Next
            End If
        End Sub

        ''' <summary>
        ''' Picks the input view model from the input's BACnet object type. Analog gives the analog
        ''' view model. Binary gives the multi-state view model when the owning module is a rocker
        ''' switch, and the binary one otherwise. MultiState gives the multi-state one. Any other
        ''' object type returns Nothing.
        ''' </summary>
        Public Overloads Shared Function GetSensorInputViewModel(ByVal resource As BacnetWirelessInputResource) As Object
            Dim createResourceViewModel As BacnetWirelessInputResourceViewModel = Nothing
            ' The module type is read from the input's owning module and is used only for the
            ' rocker switch test.
            Dim moduleTypeValue As Double = resource.GetModuleResource().ModuleType.Value

            ' Determine the wireless sensor type and instantiate
            ' the appropriate view model
            Select Case resource.GetObjectType()
                Case BacnetObjectType.Analog
                    createResourceViewModel = New BacnetAnalogWirelessInputResourceViewModel(resource)
                Case BacnetObjectType.Binary
                    If Common.EnOcean.IsRockerSwitch(CInt(moduleTypeValue)) Then
                        createResourceViewModel = New BacnetMultiStateWirelessInputResourceViewModel(resource)
                    Else
                        createResourceViewModel = New BacnetBinaryWirelessInputResourceViewModel(resource)
                    End If
                Case BacnetObjectType.MultiState
                    createResourceViewModel = New BacnetMultiStateWirelessInputResourceViewModel(resource)
            End Select

            Return createResourceViewModel
        End Function

        ''' <summary>
        ''' Turns the cached value and label pairs into enum members, one per key. The list is empty
        ''' when no RepeatTime entry has been loaded.
        ''' </summary>
        Private Function OnQueryEnumMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim enumMembers As New List(Of PropertyEnumMember)

            If Me.m_EnumerationValues IsNot Nothing Then
                For Each id As Double In Me.m_EnumerationValues.Keys
                    enumMembers.Add(New PropertyEnumMember(id, Me.m_EnumerationValues(id)))
                Next
            End If

            Return enumMembers
        End Function

        ''' <summary>
        ''' Returns the cached label for the current module type, or an empty string when no profile
        ''' has that value.
        ''' </summary>
        Private Function GetFormattedObjectType() As String
            If Me.m_Modules Is Nothing Then
                Me.m_Modules = New Dictionary(Of System.Int32, System.String)()
                For Each group As EnOceanDeviceGroupInfo In EnOceanDeviceProfileManager.DeviceInfo.Groups
                    LoadSensors(group, Me.m_Modules)
                Next
            End If

            ' CInt rounds half to even, so a module type of 2.5 would look up key 2.
            If Me.m_Modules.ContainsKey(CInt(ModuleType.Value)) Then
                Return Me.m_Modules(CInt(ModuleType.Value))
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Walks the group tree depth first and stores each device's label as "EquipmentProfile:
        ''' Name", keyed by EquipmentProfileValue. A value seen again later overwrites the earlier
        ''' label.
        ''' </summary>
        Private Sub LoadSensors(ByVal group As EnOceanDeviceGroupInfo, ByVal holder As Dictionary(Of Integer, String))
            For Each sensor As EnOceanDeviceInfo In group.Devices
                Me.m_Modules(sensor.EquipmentProfileValue) = sensor.EquipmentProfile + ": " + sensor.Name
            Next

            For Each subGroup As EnOceanDeviceGroupInfo In group.Groups
                LoadSensors(subGroup, holder)
            Next
        End Sub


#End Region

    End Class


End Namespace
