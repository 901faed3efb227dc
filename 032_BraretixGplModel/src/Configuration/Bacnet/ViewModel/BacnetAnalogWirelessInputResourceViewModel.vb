Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet.ViewModel

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Represents an EnOcean Analog Input view model.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class BacnetAnalogWirelessInputResourceViewModel
        Inherits BacnetWirelessInputResourceViewModel

#Region "BacnetProperty: ObjectUnit"

        ''' <summary>
        ''' Gets the BACnet "Units" property.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <ValueRepresentation(ValueRepresentation.Engineering)>
        <DefaultValue(CType(EngineeringUnits.NoUnites, Int32))>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                ' With the default NoUnites, UnitFromObject returns Nothing, so CovIncrement and
                ' the alarm limits get no unit until one is chosen.
                Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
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


#Region "Enocean configuration properties"

        <Category("Configuration")>
        <DisplayName("Offset")>
        <DefaultValue(1)>
        Public ReadOnly Property Offset As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Offset"), PropertyWithUnits(Of Single))
            End Get
        End Property


#End Region


        ''' <summary>
        ''' Represents the type of BACnet object__Analog Input.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.analogInput
            End Get
        End Property

        ''' -----------------------------------------------------------------------------
        ''' Project:  Braretix.Gpl.Model
        ''' Class:    BacnetAnalogWirelessInputResourceViewModel
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Constructs a BACnet object view model.
        ''' </summary>
        ''' <param name="owner">OWNER device of the view model.</param>
        ''' -----------------------------------------------------------------------------
        Public Sub New(owner As BacnetWirelessInputResource)
            MyBase.New(owner)
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' Project:  Braretix.Gpl.Model
        ''' Class:    BacnetAnalogWirelessInputResourceViewModel
        ''' Method:   InitializeViewProperties
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Initializes properties and links to the view.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Protected Overrides Sub InitializeViewProperties()

            'Initialize common properties first.
            MyBase.InitializeViewProperties()

            ' ModelResource must be a BacnetWirelessInputResource, or the cast fails.
            Dim wirelessResource As BacnetWirelessInputResource = CType(ModelResource, BacnetWirelessInputResource)

            'Initialize COV properties.
            AddViewModelPropertyWithReference(wirelessResource.CovIncrement, (New PropertyWithUnits(Of Single)(Me, "CovIncrement")))

            'Initialize RESOURCE properties.
            AddViewModelPropertyWithReference(wirelessResource.ObjectUnit, (New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit")))

            ' Returns Nothing when there is no input info for this device. In that case no
            ' DefaultValue property is added here.
            Dim currentInfo As EnOceanDeviceInputPropertyInfo = AddConfigurationProperties()

            If currentInfo IsNot Nothing Then
                ' The value is the property of wirelessResource that BoundProperty names, and it
                ' is registered under the name DefaultValue.
                AddViewModelProperty(ObjectTools.GetObjectFromQuery(wirelessResource, currentInfo.BoundProperty), currentInfo, "DefaultValue")
            End If

            ' Offset, DefaultValue and Range go straight after ObjectName in that order, each only
            ' when present. Because index grows only for properties that exist, no gaps appear.
            ' Example: with ObjectName at 2 and no Offset, DefaultValue lands at 3 and Range at 4.
            ' Alarm is moved last only after these moves.
            Dim index As Integer = IndexOfProperty(ObjectName)

            If Offset IsNot Nothing Then
                index += 1
                MovePropertyToIndex(Offset, index)
            End If

            If DefaultValue IsNot Nothing Then
                index += 1
                MovePropertyToIndex(DefaultValue, index)
            End If

            If Range IsNot Nothing Then
                index += 1
                MovePropertyToIndex(Range, index)
            End If

            'Move alarm as latest property
            MovePropertyToIndex(Alarm, GetNextAvailablePropertyIndex())

            'Dummy call to change the units with the new unit SI Value and orientation.
            UpdateUnits()
        End Sub

#Region "Enocean configuration properties"

        <Category("Configuration")>
        <DisplayName("Min range")>
        <DefaultValue(1)>
        Public ReadOnly Property MinRange As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("MinRange"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Configuration")>
        <DisplayName("Max range")>
        <DefaultValue(1)>
        Public ReadOnly Property MaxRange As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("MaxRange"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Configuration")>
        <DisplayName("Range")>
        <DefaultValue(1)>
        Public ReadOnly Property Range As GenericProperty(Of Integer)
            Get
                Return CType(Properties("Range"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region

#Region "Methods"
        ''' -----------------------------------------------------------------------------
        ''' Project:  Braretix.Gpl.Model
        ''' Class:    BacnetAnalogWirelessInputResourceViewModel
        ''' Method:   OnModelResourcePropertyChanged
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Updates the viewmodel when the modelResource changes.
        ''' </summary>
        ''' <param name="sender">Object invoking the event.</param>
        ''' <param name="e">ResourceProperty object for the event.</param>
        ''' -----------------------------------------------------------------------------
        Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Dim isObjectProperty As Boolean = True
            MyBase.OnModelResourcePropertyChanged(sender, e)

            'Dummy call to change the units with the new unit SI Value and orientation.
            If isObjectProperty = e.PropertyName.Equals("ObjectUnit") Then
                UpdateUnits()
            End If

        End Sub

        'Updates the Units property with the unit name
        Private Sub UpdateUnits()
            'Update default value unit from engineering unit
            UpdateDefaultUnit(UnitFromObject)
            ' Alarm limits change only when the alarm is an analog alarm.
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
            ' With no alarm, or a non-analog alarm, nothing is changed.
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
            ' NoUnites yields Nothing, which is passed to SetBaseUnits as the unit.
            If ObjectUnit.Value <> EngineeringUnits.NoUnites Then 'When EngineeringUnit property have a selected value and that value is not default value
                unit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If
            Return unit
        End Function
#End Region


    End Class

End Namespace
