Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet.ViewModel
    ''' <summary>
    ''' View model for the VAV differential pressure block, presented as a BACnet analog input. COV
    ''' times stay fixed in seconds. The COV increment and analog alarm limits follow the selected
    ''' engineering unit.
    ''' </summary>
    <ResourceBlockInfo(GetType(BacnetDiffPressure))>
    Public Class BacnetVavDiffPressureResourceViewModel
        Inherits BacnetObjectResourceViewModel
        Implements ICovSubscribableObject

        ''' <summary>
        ''' Returns Nothing instead of indexing Properties when the entry has not been added, so
        ''' callers of ICovSubscribableObject must handle Nothing.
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

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

#Region "Prop: ObjectType"
        ''' <summary>
        ''' Gets the RESOURCE BACnet object type
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.analogInput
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
                ' The defaults give 5 seconds minimum and 300 seconds maximum between COV
                ' notifications. Both are limited to 0 to 65535, the unsigned 16-bit range.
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
        <NumericPrecision(16)>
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
        <DefaultValue(CType(EngineeringUnits.NoUnites, Int32))>
        <UnitGroupRestriction("Pressure")>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                ' With the default NoUnites, UnitFromObject returns Nothing until a unit is
                ' chosen.
                Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property
#End Region

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Constructs a BACnet object view model.
        ''' </summary>
        ''' <param name="value">OWNER device of the view model.</param>
        ''' -----------------------------------------------------------------------------
        Public Sub New(value As BacnetVavDiffPressureResource)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Initializes properties and links to the view.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            ' The cast requires ModelResource to be the BacnetVavDiffPressureResource passed to
            ' the constructor.
            Dim block As BacnetVavDiffPressureResource = CType(ModelResource, BacnetVavDiffPressureResource)

            'COV properties
            AddViewModelPropertyWithReference(block.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' COV times are bound with seconds as their unit. FreezeUnits below keeps that unit
            ' from changing.
            AddViewModelPropertyWithReference(block.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' No unit is given here. UpdateUnits at the end assigns the unit taken from
            ' ObjectUnit.
            AddViewModelPropertyWithReference(block.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))

            AddViewModelPropertyWithReference(block.ObjectUnit, New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))

            'Block has no Object name so we link to view model here
            Me.ObjectName.Value = "VAV Differential Pressure"
            Me.ObjectName.Save()
            ' Units must be frozen before UpdateUnits runs, because it calls SetBaseUnits on
            ' CovIncrement.
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            ' Applies the current ObjectUnit once now. After this, only an ObjectUnit change runs
            ' it again.
            UpdateUnits()
        End Sub


#Region "Methods"
        ''' <summary>
        ''' Updates the viewmodel when the modelResource changes.
        ''' </summary>
        ''' <param name="sender">Object invoking the event.</param>
        ''' <param name="e">ResourceProperty object for the event.</param>
        Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Dim isObjectProperty As Boolean = True
            MyBase.OnModelResourcePropertyChanged(sender, e)

            ' isObjectProperty is always True, so this holds only when the changed property is
            ' ObjectUnit. The base handler still sees every change first.
            If isObjectProperty = e.PropertyName.Equals("ObjectUnit") Then
                UpdateUnits()
            End If
        End Sub

        'Updates the Units property with the unit name
        Private Sub UpdateUnits()
            'Update default value unit from engineering unit
            UpdateDefaultUnit(UnitFromObject)
            ' Alarm limits change only for an analog alarm. Any other alarm view model, or none at
            ' all, is left as it is.
            UpdateAlarmUnitAndRange(UnitFromObject)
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

        ''' --------------------------------------------------------------------------------
        '''<summary>
        ''' Updates the alarm High Limit, Low Limit and DeadBand unit with the engineering unit
        ''' </summary>
        ''' <param name="unit">the unit object</param>
        ''' --------------------------------------------------------------------------------
        Private Sub UpdateAlarmUnitAndRange(ByVal unit As Unit)
            If Alarm.Value IsNot Nothing Then
                If TypeOf Alarm.Value Is BacnetAnalogAlarmViewModel Then
                    ' make sure to freeze units before calling this method!
                    Dim analogAlarm As BacnetAnalogAlarmViewModel = CType(Alarm.Value, BacnetAnalogAlarmViewModel)
                    analogAlarm.HighLimit.SetBaseUnits(unit)
                    analogAlarm.LowLimit.SetBaseUnits(unit)
                    analogAlarm.DeadBand.SetBaseUnits(unit)
                End If
            End If
        End Sub

        'Returns the decoded unit from EngineeringUnit
        Private Function UnitFromObject() As Unit
            Dim unit As Unit = Nothing
            ' NoUnites yields Nothing, and that Nothing is what SetBaseUnits receives as the unit.
            If ObjectUnit.Value <> EngineeringUnits.NoUnites Then 'When EngineeringUnit property have a selected value and that value is not default value
                unit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If
            Return unit
        End Function
#End Region
    End Class
End Namespace
