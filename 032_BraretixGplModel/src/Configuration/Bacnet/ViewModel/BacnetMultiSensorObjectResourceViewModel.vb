' Presents a BACnet multi-sensor object, whose model is an illuminance, temperature or remote
' temperature resource, as an editable property set. InitializeViewProperties binds view
' properties to the model's COV timing, COV increment and unit fields. It then places the alarm
' after the unit, freezes units on the COV values and applies the project's measurement system.
' The object's engineering unit drives the base unit of the COV increment and of analog alarm
' limits. That unit is applied once at setup and again whenever the model reports an ObjectUnit
' change.
Imports System.ComponentModel
Imports Braretix.Automation.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel

  ''' <summary>
  ''' The COV timing values are also exposed through ICovSubscribableObject, whose members return
  ''' Nothing for a missing entry instead of failing on a cast.
  ''' </summary>
  <ResourceBlockInfo(GetType(BacnetMultiSensor))>
  Public Class BacnetMultiSensorObjectResourceViewModel
    Inherits BacnetObjectResourceViewModel
    Implements ICovSubscribableObject

    ''' <summary>
    ''' The owner must be a BacnetObjectResource; CType raises InvalidCastException for any other
    ''' resource type before the base constructor runs.
    ''' </summary>
    Public Sub New(owner As AdvancedConfigurableResource)
      MyBase.New(CType(owner, BacnetObjectResource))
    End Sub

    Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
      Get
        ' Returns Nothing when the entry was never registered, for instance when ModelResource
        ' matched none of the three sensor kinds in InitializeViewProperties.
        Dim result As ObjectProperty = Nothing
        If Properties.Contains("CovMinSendTime") Then result = Properties("CovMinSendTime")
        Return result
      End Get
    End Property

    Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
      Get
        Dim result As ObjectProperty = Nothing
        If Properties.Contains("CovPeriod") Then result = Properties("CovPeriod")
        Return result
      End Get
    End Property

    ''' <summary>
    ''' The typed getters below look the entry up by name and cast it without checking that the name
    ''' is registered.
    ''' </summary>
    <DisplayName("COV min send time"), Range(0, 65535), DefaultValue(5), Category("BACnet Properties")>
    Public ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Integer)
      Get
        Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
      End Get
    End Property

    <DisplayName("COV max send time"), Range(0, 65535), DefaultValue(300), Category("BACnet Properties")>
    Public ReadOnly Property CovPeriod() As PropertyWithUnits(Of Integer)
      Get
        Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
      End Get
    End Property

    <DisplayName("Controller specific"), DefaultValue(False), Category("General")>
    Public ReadOnly Property ControllerSpecific() As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("ControllerSpecific"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Returns the same fixed enum value for all three sensor kinds, whatever ModelResource is.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectType As ObjectType
      Get
        Return CType(0, ObjectType)
      End Get
    End Property

    <Category("BACnet Properties"),
    DisplayName("Units"),
    DefaultValue(EngineeringUnits.NoUnits),
    ValueRepresentation(ValueRepresentation.[Enum])>
    Public ReadOnly Property ObjectUnit() As GenericProperty(Of EngineeringUnits)
      Get
        Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
      End Get
    End Property

    <Category("BACnet Properties"),
    DisplayName("COV increment"),
    DefaultValue(1)>
    Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
      End Get
    End Property

    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()

      ' Select Case True runs the first branch whose TypeOf test holds. Each branch binds the same
      ' four entries to the matching subtype's fields, with COV times in seconds and the increment
      ' left without a unit until UpdateUnits sets one.
      Select Case True
        Case TypeOf ModelResource Is BacnetMultiSensorIlluminanceObjectResource
          With CType(ModelResource, BacnetMultiSensorIlluminanceObjectResource)
            AddViewModelPropertyWithReference(.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.second)))
            AddViewModelPropertyWithReference(.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.second)))
            AddViewModelPropertyWithReference(.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            AddViewModelPropertyWithReference(.ObjectUnit, New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
          End With
        Case TypeOf ModelResource Is BacnetMultiSensorTemperatureObjectResource
          With CType(ModelResource, BacnetMultiSensorTemperatureObjectResource)
            AddViewModelPropertyWithReference(.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.second)))
            AddViewModelPropertyWithReference(.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.second)))
            AddViewModelPropertyWithReference(.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            AddViewModelPropertyWithReference(.ObjectUnit, New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
          End With
        Case TypeOf ModelResource Is BacnetMultiSensorRemoteTemperatureObjectResource
          With CType(ModelResource, BacnetMultiSensorRemoteTemperatureObjectResource)
            AddViewModelPropertyWithReference(.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.second)))
            AddViewModelPropertyWithReference(.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.second)))
            AddViewModelPropertyWithReference(.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            AddViewModelPropertyWithReference(.ObjectUnit, New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
          End With
      End Select

      ' Puts Alarm in the slot right after ObjectUnit; for example, ObjectUnit at index 6 sends
      ' Alarm to index 7. This step and the ones below read entries that only the branch above
      ' registers.
      MyBase.MovePropertyToIndex(Alarm, Properties.IndexOf(ObjectUnit) + 1)
      ' Set before ChangeMeasurementSystem, so these three are already frozen when the project's
      ' measurement system is applied.
      CovPeriod.FreezeUnits = True
      CovMinSendTime.FreezeUnits = True
      CovIncrement.FreezeUnits = True

      ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)

      ' Runs last, so the COV increment and alarm limits take the object's unit after the
      ' measurement system has been applied.
      UpdateUnits()
    End Sub

    Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      MyBase.OnModelResourcePropertyChanged(sender, e)
      Select Case True
        ' Only an ObjectUnit change re-derives units; other property names get just the base
        ' handling.
        Case e.PropertyName.Equals("ObjectUnit")
          UpdateUnits()
      End Select
    End Sub

    Private Sub UpdateUnits()
      UpdateDefaultUnit(UnitFromObject)
      UpdateAlarmUnitAndRange(UnitFromObject)
    End Sub

    Private Sub UpdateDefaultUnit(unit As Network.Data.Units.Unit)
      CovIncrement.SetBaseUnits(unit)
    End Sub

    Private Sub UpdateAlarmUnitAndRange(unit As Network.Data.Units.Unit)
      ' Alarms of any other view model type, and an empty alarm, are skipped, so only analog high
      ' limit, low limit and dead band follow the object's unit.
      If Alarm.Value IsNot Nothing AndAlso TypeOf (Alarm.Value) Is BacnetAnalogAlarmViewModel Then
        Dim bacnetAlarm As BacnetAnalogAlarmViewModel = CType(Alarm.Value, BacnetAnalogAlarmViewModel)
        bacnetAlarm.HighLimit.SetBaseUnits(unit)
        bacnetAlarm.LowLimit.SetBaseUnits(unit)
        bacnetAlarm.DeadBand.SetBaseUnits(unit)
      End If
    End Sub

    Private Function UnitFromObject() As Network.Data.Units.Unit
      Dim unit As Network.Data.Units.Unit = Nothing
      ' NoUnits maps to Nothing, which callers then pass to SetBaseUnits. Any other value is
      ' looked up; for example, ObjectUnit = second yields UnitsManager.GetUnit(second).
      If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
        unit = UnitsManager.GetUnit(ObjectUnit.Value)
      End If
      Return unit
    End Function

  End Class


End Namespace
