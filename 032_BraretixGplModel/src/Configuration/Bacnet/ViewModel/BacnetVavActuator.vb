' Presents a VAV actuator resource in the property view as one parent view model and two child
' view models, one for the actuator's setpoint object and one for its position object. Each child
' reads its owning BacnetVavActuatorResource through ResourceOwner and binds its view properties
' to that resource's ActuatorSetpoint or ActuatorPosition members, so edits go to the parent's
' objects. The parent gets both children from ViewModelManager and calls ReinitializeValues on the
' matching child when a resource property change arrives. Each child subscribes to its model
' object's ObjectUnit change event during initialization, re-derives the COV increment base unit
' on each change, and unsubscribes in Dispose.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet.ViewModel
#Region "VavActuatorViewModel: Command"
    ''' <summary>
    ''' Child view model bound to the actuator's ActuatorSetpoint object. Besides the COV settings
    ''' it also exposes the resource-level DefaultValue, which the position child does not have.
    ''' </summary>
    Public Class BacnetVavActuatorCommandResourceViewModel
        Inherits ResourcePropertyViewModel
        Implements ICovSubscribableObject

        ''' <summary>
        ''' Explicit interface member. Unlike the public CovMinSendTime getter, it checks Contains
        ''' first and returns Nothing when the entry is not registered, for example when queried
        ''' before InitializeViewProperties has run.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same guarded lookup as the interface CovMinSendTime, here for the CovPeriod entry.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

#Region "Bacnet Properties"
#Region "BacnetProperty: ObjectName"

        ''' <summary>
        ''' Gets BACnet Object's name.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return CType(Properties("ObjectName"), GenericProperty(Of String))
            End Get
        End Property
#End Region

#Region "BacnetProperty: CovMinSendTime"
        ''' <summary>
        ''' Gets the minimum send time
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        <RangeAttribute(0, 65535)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                ' The CType cast expects the entry to be registered as PropertyWithUnits(Of
                ' Integer), as InitializeViewProperties does. A differently typed entry under this
                ' key raises InvalidCastException.
                Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property
#End Region

#Region "BacnetProperty: CovPeriod"
        ''' <summary>
        ''' Gets the maximum send time
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <RangeAttribute(0, 65535)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property
#End Region

#Region "BacnetProperty: CovIncrement"
        ''' <summary>
        ''' Gets the COV Increment
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property
#End Region

#Region "BacnetProperty: ObjectUnit"

        ''' <summary>
        ''' Gets the BACnet "Units" property.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <ValueRepresentation(ValueRepresentation.Engineering)>
        <DefaultValue(CType(EngineeringUnits.Percent, Int32))>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                ' The attribute default is Percent, but the live value comes from the linked
                ' setpoint object. Only NoUnites makes UnitFromObject return Nothing.
                Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

#End Region

#Region "BacnetProperty: DefaultValue"
        ''' <summary>
        ''' Gets the default value of the OBJECT when it is not connected.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <DefaultValue(50)>
        <Reportable(True, 25, "Default Value")>
        Public ReadOnly Property DefaultValue As PropertyWithUnits(Of Single)
            Get
                ' Backed by the parent actuator's own DefaultValue rather than by a member of
                ' ActuatorSetpoint. Its Percent unit is frozen during initialization and never
                ' rebased by UpdateUnits.
                Return CType(Properties("DefaultValue"), PropertyWithUnits(Of Single))
            End Get
        End Property

#End Region

#End Region

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Constructs a BACnet object view model.
        ''' </summary>
        ''' <param name="value">OWNER device of the view model.</param>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal value As BacnetObjectParametersProperty)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Initializes properties and links to the view.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()


            MyBase.InitializeViewProperties()

            Dim modelProperty As BacnetObjectParametersProperty = CType(ModelObject, BacnetObjectParametersProperty)
            ' The cast requires the owner to be a BacnetVavActuatorResource. Any other owner type
            ' throws InvalidCastException here, before any property is registered.
            Dim parent As BacnetVavActuatorResource = CType(modelProperty.ResourceOwner, BacnetVavActuatorResource)

            'Make use of properties from the parent!
            AddViewModelPropertyWithReference(parent.ActuatorSetpoint.ObjectName, New GenericProperty(Of String)(Me, "ObjectName"))
            ' CovMinSendTime and CovPeriod both use Seconds, so their defaults of 5 and 300 read
            ' as 5 s and 300 s. RangeAttribute limits each to 0..65535.
            AddViewModelPropertyWithReference(parent.ActuatorSetpoint.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            AddViewModelPropertyWithReference(parent.ActuatorSetpoint.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' CovIncrement starts in Percent, and UpdateUnits later rebases it to the unit
            ' selected by ObjectUnit.
            AddViewModelPropertyWithReference(parent.ActuatorSetpoint.CovIncrement, (New PropertyWithUnits(Of Single)(Me, "CovIncrement", EngineeringUnits.Percent)))
            AddViewModelPropertyWithReference(parent.ActuatorSetpoint.ObjectUnit, (New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit")))
            ' DefaultValue references parent.DefaultValue directly, unlike the other five entries,
            ' which come from ActuatorSetpoint.
            AddViewModelPropertyWithReference(parent.DefaultValue, (New PropertyWithUnits(Of Single)(Me, "DefaultValue", EngineeringUnits.Percent)))

            Me.ObjectName.Save()
            ' Units are frozen before the handler is added and before the first UpdateUnits call,
            ' which keeps the precondition stated in UpdateDefaultUnit.
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True
            Me.DefaultValue.FreezeUnits = True
            Me.CovIncrement.FreezeUnits = True

            ' Listens on ModelObject's ObjectUnit. Dispose removes the same delegate, and the two
            ' must stay paired so the model's event no longer keeps this view model reachable
            ' after disposal.
            AddHandler modelProperty.ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
            ' Applies the current unit once, because the handler only reacts to later changes.
            UpdateUnits()
        End Sub

#Region "Methods"
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Casts ModelObject again the same way as during initialization. RemoveHandler with
            ' AddressOf the same method matches the delegate that was added.
            RemoveHandler CType(Me.ModelObject, BacnetObjectParametersProperty).ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Ignores its arguments and recomputes the unit from the current ObjectUnit value.
        ''' </summary>
        Private Sub OnObjectUnitChanged(sender As Object, e As PropertyValueChangedEventArgs)
            UpdateUnits()
        End Sub

        ''' <summary>
        ''' Only CovIncrement is rebased here. Nothing in this class rebases DefaultValue when
        ''' ObjectUnit changes.
        ''' </summary>
        Private Sub UpdateUnits()
            'Update default value unit from engineering unit
            UpdateDefaultUnit(UnitFromObject)
        End Sub

        ''' --------------------------------------------------------------------------------
        '''<summary>
        ''' Updates the default value unit with the engineering unit
        ''' </summary>
        ''' <param name="unit">the unit object</param>
        ''' --------------------------------------------------------------------------------
        Private Sub UpdateDefaultUnit(ByVal unit As Unit)
            ' make sure to freeze units before calling this method!
            Me.CovIncrement.SetBaseUnits(unit)
        End Sub

        'Returns the decoded unit from EngineeringUnit
        Private Function UnitFromObject() As Unit
            Dim unit As Unit = Nothing
            ' Example: ObjectUnit = Percent gives UnitsManager.GetUnit(Percent). ObjectUnit =
            ' NoUnites skips the lookup and returns Nothing, which is passed on unchanged to
            ' SetBaseUnits.
            If ObjectUnit.Value <> EngineeringUnits.NoUnites Then 'When EngineeringUnit property have a selected value and that value is not default value
                unit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If
            Return unit
        End Function
#End Region

    End Class
#End Region

#Region "VavActuatorViewModel: Position"
    ''' <summary>
    ''' Child view model bound to the ActuatorPosition object. It has the same structure as the
    ''' setpoint child but no DefaultValue, so three properties get frozen units and only
    ''' CovIncrement tracks ObjectUnit.
    ''' </summary>
    Public Class BacnetVavActuatorPositionResourceViewModel
        Inherits ResourcePropertyViewModel
        Implements ICovSubscribableObject

        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

#Region "Bacnet Properties"
#Region "BacnetProperty: ObjectName"

        ''' <summary>
        ''' Gets BACnet Object's name.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return CType(Properties("ObjectName"), GenericProperty(Of String))
            End Get
        End Property
#End Region

#Region "BacnetProperty: CovMinSendTime"
        ''' <summary>
        ''' Gets the minimum send time
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        <RangeAttribute(0, 65535)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property
#End Region

#Region "BacnetProperty: CovPeriod"
        ''' <summary>
        ''' Gets the maximum send time
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <RangeAttribute(0, 65535)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property
#End Region

#Region "BacnetProperty: CovIncrement"
        ''' <summary>
        ''' Gets the COV Increment
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property
#End Region
#Region "BacnetProperty: ObjectUnit"

        ''' <summary>
        ''' Gets the BACnet "Units" property.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <ValueRepresentation(ValueRepresentation.Engineering)>
        <DefaultValue(CType(EngineeringUnits.Percent, Int32))>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

#End Region
#End Region
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Constructs a BACnet object view model.
        ''' </summary>
        ''' <param name="value">OWNER device of the view model.</param>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal value As BacnetObjectParametersProperty)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Initializes properties and links to the view.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim modelProperty As BacnetObjectParametersProperty = CType(ModelObject, BacnetObjectParametersProperty)
            ' Reads the owner through ResourceOwner exactly as the setpoint child does, but every
            ' binding below targets ActuatorPosition instead of ActuatorSetpoint.
            Dim parent As BacnetVavActuatorResource = CType(modelProperty.ResourceOwner, BacnetVavActuatorResource)

            'Make use of properties from the parent!
            AddViewModelPropertyWithReference(parent.ActuatorPosition.ObjectName, (New GenericProperty(Of String)(Me, "ObjectName")))
            ' Same Seconds units and 0..65535 range as the setpoint child's COV timing properties.
            AddViewModelPropertyWithReference(parent.ActuatorPosition.CovMinSendTime, (New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds))))
            AddViewModelPropertyWithReference(parent.ActuatorPosition.CovPeriod, (New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds))))
            AddViewModelPropertyWithReference(parent.ActuatorPosition.CovIncrement, (New PropertyWithUnits(Of Single)(Me, "CovIncrement", EngineeringUnits.Percent)))
            AddViewModelPropertyWithReference(parent.ActuatorPosition.ObjectUnit, (New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit")))

            Me.ObjectName.Save()
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True
            Me.CovIncrement.FreezeUnits = True

            ' Paired with the RemoveHandler in Dispose. The UpdateUnits call that follows applies
            ' the current unit, because the event only reports later changes.
            AddHandler modelProperty.ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
            UpdateUnits()
        End Sub

#Region "Methods"
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Detaches the handler added in InitializeViewProperties before base disposal runs.
            RemoveHandler CType(Me.ModelObject, BacnetObjectParametersProperty).ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
            MyBase.Dispose(disposing)
        End Sub

        Private Sub OnObjectUnitChanged(sender As Object, e As PropertyValueChangedEventArgs)
            UpdateUnits()
        End Sub

        ''' <summary>
        ''' Only CovIncrement is rebased, because this child exposes no DefaultValue.
        ''' </summary>
        Private Sub UpdateUnits()
            'Update default value unit from engineering unit
            UpdateDefaultUnit(UnitFromObject)
        End Sub

        ''' --------------------------------------------------------------------------------
        '''<summary>
        ''' Updates the default value unit with the engineering unit
        ''' </summary>
        ''' <param name="unit">the unit object</param>
        ''' --------------------------------------------------------------------------------
        Private Sub UpdateDefaultUnit(ByVal unit As Unit)
            ' make sure to freeze units before calling this method!
            Me.CovIncrement.SetBaseUnits(unit)
        End Sub

        'Returns the decoded unit from EngineeringUnit
        Private Function UnitFromObject() As Unit
            Dim unit As Unit = Nothing
            ' NoUnites yields Nothing. Any other value, such as Percent, is looked up in
            ' UnitsManager.
            If ObjectUnit.Value <> EngineeringUnits.NoUnites Then 'When EngineeringUnit property have a selected value and that value is not default value
                unit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If
            Return unit
        End Function
#End Region

    End Class
#End Region

    ''' <summary>
    ''' Parent view model. ResourceBlockInfo associates it with the BacnetActuatorControl block
    ''' type.
    ''' </summary>
    <ResourceBlockInfo(GetType(BacnetActuatorControl))>
    Public Class BacnetVavActuatorResourceViewModel
        Inherits BacnetResourceViewModel


#Region "Bacnet Properties"


#Region "BacnetProperty: ObjectName"

        ''' <summary>
        ''' Gets BACnet Object's name.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return CType(Properties("ObjectName"), GenericProperty(Of String))
            End Get
        End Property
#End Region
        ''' <summary>
        ''' Despite the name Command, this holds the child built for actuator.ActuatorSetpoint in
        ''' InitializeViewProperties.
        ''' </summary>
        <Category("Actuator Command")>
        <MergeInParent(True)>
        Public ReadOnly Property ActuatorCommand As GenericProperty(Of BacnetVavActuatorCommandResourceViewModel)
            Get
                Return CType(Properties("ActuatorCommand"), GenericProperty(Of BacnetVavActuatorCommandResourceViewModel))
            End Get
        End Property

        <Category("Actuator Position")>
        <MergeInParent(True)>
        Public ReadOnly Property ActuatorPosition As GenericProperty(Of BacnetVavActuatorPositionResourceViewModel)
            Get
                Return CType(Properties("ActuatorPosition"), GenericProperty(Of BacnetVavActuatorPositionResourceViewModel))
            End Get
        End Property
#End Region


        ''' <summary>
        ''' Constructs a BACnet resource viewmodel from an actuator.
        ''' </summary>
        ''' <param name="value">The Actuator resource the viewmodel will encapsulate.</param>
        Public Sub New(ByVal value As BacnetVavActuatorResource)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Initializes properties and links to the view.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            ' The cast expects ModelResource to be a BacnetVavActuatorResource, the type the
            ' constructor accepts.
            MyBase.InitializeViewProperties()
            Dim actuator As BacnetVavActuatorResource = CType(ModelResource, BacnetVavActuatorResource)
            ' Passing Nothing as the model reference leaves ObjectName tied to no model field. It
            ' starts from ModelResource.Name, and its category, display name and 32-character
            ' limit are supplied here as attributes.
            AddViewModelPropertyWithReference(Nothing, (New GenericProperty(Of String)(Me, "ObjectName", ModelResource.Name)), New Attribute() {New CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32)})
            ' The child is not created here. It is looked up with
            ' ViewModelManager.GetViewModelObject for the setpoint object and cast, so that lookup
            ' must return a BacnetVavActuatorCommandResourceViewModel.
            AddViewModelPropertyWithReference(Nothing, (New GenericProperty(Of BacnetVavActuatorCommandResourceViewModel)(Me, "ActuatorCommand", CType(ViewModelManager.GetViewModelObject(actuator.ActuatorSetpoint), BacnetVavActuatorCommandResourceViewModel))))
            ' Same lookup for the position object, which must yield a
            ' BacnetVavActuatorPositionResourceViewModel.
            AddViewModelPropertyWithReference(Nothing, (New GenericProperty(Of BacnetVavActuatorPositionResourceViewModel)(Me, "ActuatorPosition", CType(ViewModelManager.GetViewModelObject(actuator.ActuatorPosition), BacnetVavActuatorPositionResourceViewModel))))
        End Sub

        ''' <summary>
        ''' Routes a change to at most one child. The reference check on e.RootEvent.Property picks
        ''' the position or setpoint child, and changes to any other property reach only the base
        ''' handler.
        ''' </summary>
        Protected Overrides Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            MyBase.OnModelResourceResourcePropertyChanged(sender, e)
            Dim actuator As BacnetVavActuatorResource = CType(ModelResource, BacnetVavActuatorResource)

            If e.RootEvent.Property Is actuator.ActuatorPosition Then
                ' Uses the child stored during InitializeViewProperties. ReinitializeValues is
                ' called only on the child whose object raised the root event.
                Me.ActuatorPosition.Value.ReinitializeValues()
            ElseIf e.RootEvent.Property Is actuator.ActuatorSetpoint Then
                Me.ActuatorCommand.Value.ReinitializeValues()
            End If
        End Sub

    End Class

End Namespace
