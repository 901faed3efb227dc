' Presents one input entry of a SmartVue module resource as a BACnet object: its name, COV timing,
' COV increment, units, object type and instance, and its alarm. InitializeViewProperties links
' each view property to its counterpart on the BacnetObjectAndAlarmParametersProperty model. It
' also subscribes to the model's ObjectUnit so that UpdateUnits keeps the COV increment unit and
' the analog alarm limits' base units matching the chosen unit. Dispose removes that subscription.
' A model type code of 1 gives a binary input, which marks the increment and units as
' non-operational; any other code gives an analog input.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace Configuration.Bacnet.ViewModel
    <ResourceBlockInfo(GetType(BacnetSmartVueModule))>
    Public Class BacnetSmartVueInputObjectPropertyViewModel
        Inherits ResourcePropertyViewModel
        Implements ICovSubscribableObject, IBacnetAlarmProvider

        ''' <summary>
        ''' Both interface members return Nothing instead of indexing a missing entry when the COV
        ''' property was not registered.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property

        <ComponentModel.Category("General")>
        <ComponentModel.DisplayName("Object name")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property

        <ComponentModel.Category("BACnet Properties")>
        <ComponentModel.DisplayName("COV min send time")>
        <ComponentModel.DefaultValue(5)>
        <Range(0, 65535)>
        Public ReadOnly Property CovMinSendTime As Braretix.Network.Data.PropertyWithUnits(Of Integer)
            Get
                ' The unit is fixed to seconds in InitializeViewProperties, and FreezeUnits is set
                ' on it.
                Return Properties("CovMinSendTime")
            End Get
        End Property

        <ComponentModel.Category("BACnet Properties")>
        <ComponentModel.DisplayName("COV max send time")>
        <ComponentModel.DefaultValue(300)>
        <Range(0, 65535)>
        Public ReadOnly Property CovPeriod As Braretix.Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        <ComponentModel.Category("BACnet Properties")>
        <ComponentModel.DisplayName("Units")>
        <ValueRepresentation(ValueRepresentation.Enum)>
        <ComponentModel.DefaultValue(EngineeringUnits.NoUnits)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Properties("ObjectUnit")
            End Get
        End Property

        <ComponentModel.Category("BACnet Properties")>
        <ComponentModel.DisplayName("COV increment")>
        <ComponentModel.DefaultValue(1)>
        Public ReadOnly Property CovIncrement As Braretix.Network.Data.PropertyWithUnits(Of Single)
            Get
                Return Properties("CovIncrement")
            End Get
        End Property

        <ComponentModel.Category("Alarm")>
        <MergeInParent(True)>
        Public ReadOnly Property Alarm As GenericProperty(Of BacnetAlarmViewModel)
            Get
                Return Properties("Alarm")
            End Get
        End Property

        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetAlarmProvider.AlarmEnabled
            Get
                Return If(Alarm.Value IsNot Nothing, Alarm.Value.Enabled.Value, False)
            End Get
        End Property

        Public ReadOnly Property AlarmProperty As [Shared].Properties.GenericProperty(Of BacnetAlarmViewModel) Implements IBacnetAlarmProvider.AlarmProperty
            Get
                Return Alarm
            End Get
        End Property

        Public ReadOnly Property ObjectType As ObjectType
            Get
                ' Code 1 maps to BinaryInput; any other code, such as 0 or 2, maps to AnalogInput.
                Return If(CType(ModelObject, BacnetObjectAndAlarmParametersProperty).ObjectType.Value <> 1, Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, Braretix.Network.Data.Bacnet.ObjectType.BinaryInput)
            End Get
        End Property

        <ComponentModel.DisplayName("Object instance")>
        <ReadOnlyProperty(True)>
        <ComponentModel.Category("BACnet Properties")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <BindableProperty(False)>
        Public ReadOnly Property BacnetObjectInstanceProperty As [Shared].Properties.ReflectionMemberProperty(Of Integer)
            Get
                Return Properties("BacnetObjectInstanceProperty")
            End Get
        End Property

        <ComponentModel.DisplayName("Object type")>
        <ReadOnlyProperty(True)>
        <ComponentModel.Category("BACnet Properties")>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        <BindableProperty(False)>
        Public ReadOnly Property BacnetObjectTypeProperty As [Shared].Properties.ReflectionMemberProperty(Of ObjectType)
            Get
                Return Properties("BacnetObjectTypeProperty")
            End Get
        End Property

        Public ReadOnly Property ObjectInstance As Integer
            Get
                ' The instance is derived from this entry's position in the module's ModuleObjects
                ' list. That index is cast to SmartVueInputType and passed to GetObjectInstanceId,
                ' so reordering the list changes the instance.
                Dim resource = CType(GetResource(ModelObject), BacnetSmartVueModuleResource)
                Return resource.GetObjectInstanceId(CType(resource.ModuleObjects.Elements.IndexOf(CType(ModelObject, ResourceProperty)), SmartVueInputType))
            End Get
        End Property

        Public Sub New(value As BacnetObjectAndAlarmParametersProperty)
            ' The display name is taken from the model's ObjectName once, at construction.
            MyBase.New(value, value.ObjectName.Value)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            With CType(ModelObject, BacnetObjectAndAlarmParametersProperty)
                AddProperty(New [Shared].Properties.ReflectionMemberProperty(Of ObjectType)(Me, "BacnetObjectTypeProperty", "ObjectType"))
                AddProperty(New [Shared].Properties.ReflectionMemberProperty(Of Integer)(Me, "BacnetObjectInstanceProperty", "ObjectInstance"))

                BacnetObjectInstanceProperty.AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function() GetObjectInstanceValue()))

                AddViewModelPropertyWithReference(.ObjectName, New [Shared].Properties.GenericProperty(Of String)(Me, "ObjectName"))
                ' Both COV timing properties carry a seconds unit. CovIncrement starts without a
                ' unit, and UpdateUnits assigns one later.
                AddViewModelPropertyWithReference(.CovMinSendTime, New Braretix.Network.Data.PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
                AddViewModelPropertyWithReference(.CovPeriod, New Braretix.Network.Data.PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
                AddViewModelPropertyWithReference(.CovIncrement, New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "CovIncrement"))
                AddViewModelPropertyWithReference(.ObjectUnit, New [Shared].Properties.GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
                ' The alarm view model is looked up once from AlarmParameters and is not linked to
                ' a model property; only InitializeAlarm refreshes its values afterwards.
                AddViewModelPropertyWithReference(Nothing, New [Shared].Properties.GenericProperty(Of BacnetAlarmViewModel)(Me, "Alarm", CType(ViewModelManager.GetViewModelObject(.AlarmParameters), BacnetAlarmViewModel)))

                ' On platforms without alarm support the alarm is still created, only hidden from
                ' the property view.
                If Not IsAlarmSupported() Then Alarm.AddAttribute(New ComponentModel.BrowsableAttribute(False))
                ' Places Alarm directly after ObjectUnit in the property order.
                MovePropertyToIndex(Alarm, IndexOfProperty(ObjectUnit) + 1)
                CovPeriod.FreezeUnits = True
                CovMinSendTime.FreezeUnits = True
                CovIncrement.FreezeUnits = True

                ' Applies only to type code 1, the binary input case described at ObjectType.
                If (.ObjectType.Value = 1) Then
                    CovIncrement.AddAttribute(New OperationalAttribute(False))
                    ObjectUnit.AddAttribute(New OperationalAttribute(False))
                End If

                ' The model keeps a reference to this handler until Dispose removes it.
                ' UpdateUnits runs once here to apply the current unit immediately.
                AddHandler .ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
                UpdateUnits()
            End With
        End Sub

        Protected Overridable Function IsAlarmSupported() As Boolean
            ' Every link in the chain is checked for Nothing, and any missing link means alarms
            ' count as unsupported.
            Return ViewModelManager IsNot Nothing AndAlso
                    ViewModelManager.Project IsNot Nothing AndAlso
                    ViewModelManager.Project.DevicePlatform IsNot Nothing AndAlso
                    ViewModelManager.Project.DevicePlatform.SupportsRequirement("Alarms")
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The handler is removed before the base dispose, while ModelObject is still
            ' reachable.
            RemoveHandler CType(ModelObject, BacnetObjectAndAlarmParametersProperty).ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged

            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Function GetImage() As Image
            Return GetImage(CType(ResourceObjectStore.GetResourceObject(NameOf(My.Resources.BlockImages.SmartSensorInput), NameOf(My.Resources.BlockImages), My.Resources.BlockImages.ResourceManager), Image), NameOf(My.Resources.BlockImages.SpaceTemp))
        End Function

        ''' <summary>
        ''' Only reinitializes the existing alarm's values and never creates one; it does nothing
        ''' when Alarm has no value.
        ''' </summary>
        Public Sub InitializeAlarm()
            If Alarm.Value IsNot Nothing Then
                Alarm.Value.ReinitializeValues()
            End If
        End Sub

        Private Sub OnObjectUnitChanged(sender As Object, e As PropertyValueChangedEventArgs)
            UpdateUnits()
        End Sub

        ''' <summary>
        ''' Both steps read the current ObjectUnit, so this runs on every unit change.
        ''' </summary>
        Private Sub UpdateUnits()
            UpdateDefaultUnit()
            UpdateAlarmUnitAndRange(UnitFromObject())
        End Sub

        Private Sub UpdateDefaultUnit()
            Dim modelProperty As BacnetObjectAndAlarmParametersProperty = CType(ModelObject, BacnetObjectAndAlarmParametersProperty)
            If modelProperty IsNot Nothing Then
                ' Only CovIncrement follows the object unit; the COV times stay in seconds.
                UpdatePropertyUnit(CovIncrement, modelProperty.CovIncrement)
            End If
        End Sub

        Private Sub UpdateAlarmUnitAndRange(baseUnit As Unit)
            ' Only analog alarm view models have limits and deadband; other alarm types are left
            ' unchanged.
            If Alarm.Value IsNot Nothing AndAlso TypeOf Alarm.Value Is BacnetAnalogAlarmViewModel Then
                With CType(Alarm.Value, BacnetAnalogAlarmViewModel)
                    ' All three take the same base unit, so limits and deadband are expressed in
                    ' the object's unit.
                    .HighLimit.SetBaseUnits(baseUnit)
                    .LowLimit.SetBaseUnits(baseUnit)
                    .DeadBand.SetBaseUnits(baseUnit)
                End With
            End If
        End Sub

        Private Function UnitFromObject() As Unit
            Dim result As Unit = Nothing
            ' NoUnits yields Nothing, so the alarm limits receive no base unit; any other value is
            ' resolved through UnitsManager.
            If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                result = UnitsManager.GetUnit(ObjectUnit.Value)
            End If

            Return result
        End Function

        Private Function GetObjectInstanceValue() As List(Of [Shared].Properties.PropertyEnumMember)
            ' Builds a single-member list whose value and label are both the current instance, for
            ' example 3 and "3".
            Return New List(Of [Shared].Properties.PropertyEnumMember)() From {New [Shared].Properties.PropertyEnumMember(ObjectInstance, ObjectInstance.ToString())}
        End Function
    End Class
End Namespace
