' Exposes a BACnet multisensor's name, calibration offsets, motion sensitivity and timeouts as
' categorized, attributed properties for editing. InitializeViewProperties pairs each model value
' with a view property registered under a string key, and every typed getter fetches its property
' back by that same key. Temperature offsets take Celsius or Fahrenheit from the project's
' measurement system. The two timeouts are built on milliseconds but given seconds and minutes as
' their displayed units.
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel

    ''' <summary>
    ''' Ties this view model to the multisensor block shape.
    ''' </summary>
    <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetMultiSensor))>
    Public Class BacnetMultiSensorResourceViewModel
        Inherits BacnetResourceViewModel

#Region "View properties"
        <Category("General")> _
<DisplayName("Object name")> _
<MaxLength(32)> _
Public ReadOnly Property ObjectName() As GenericProperty(Of String)
            Get
                ' The key must match the name given when the property is created in
                ' InitializeViewProperties; the CType expects that property's exact generic type.
                Return CType(Properties("ObjectName"), GenericProperty(Of String))
            End Get
        End Property


        <Category("Calibration")> _
<DisplayName("Lux offset")> _
<DefaultValue(0)> _
Public ReadOnly Property LuxOffset() As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("LuxOffset"), PropertyWithUnits(Of  Integer))
            End Get
        End Property

        <Category("Calibration")> _
<DisplayName("Sensor temperature offset")> _
<DefaultValue(0)> _
Public ReadOnly Property SensorTemperatureOffset() As [PropertyWithUnits](Of Single)
            Get
                Return CType(Properties("SensorTemperatureOffset"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Calibration")> _
<DisplayName("Remote temperature offset")> _
<DefaultValue(0)> _
Public ReadOnly Property RemoteTemperatureOffset() As [PropertyWithUnits](Of Single)
            Get
                Return CType(Properties("RemoteTemperatureOffset"), PropertyWithUnits(Of Single))
            End Get
        End Property


        ''' <summary>
        ''' Sensitivity is an integer from 1 to 10 that defaults to 1.
        ''' </summary>
        <Category("Calibration")> _
<DisplayName("Motion sensitivity")> _
<DefaultValue(1)> _
<Range(1, 10)> _
Public ReadOnly Property MotionSensitivity() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("MotionSensitivity"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' The 15000 default is in milliseconds, which is 15 seconds.
        ''' </summary>
        <Category("Options")> _
<DisplayName("Sensor timeout")> _
<DefaultValue(15000)> _
Public ReadOnly Property SensorTimeout() As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("SensorTimeout"), PropertyWithUnits(Of  Integer))
            End Get
        End Property

#End Region
        ''' <summary>
        ''' The 20000 default is 20000 ms, which is one third of a minute.
        ''' </summary>
        <Category("Options")> _
<DisplayName("Remote timeout")> _
<DefaultValue(20000)> _
Public ReadOnly Property RemoteTimeout() As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("RemoteTimeout"), PropertyWithUnits(Of  Integer))
            End Get
        End Property

        Public Sub New(owner As Model.Configuration.AdvancedConfigurableResource)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Builds every property that the getters above read, so it has to run before any of them
        ''' is used.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            ' Throws an InvalidCastException if the owner's resource is not a multisensor
            ' resource.
            Dim model = CType(ModelResource, BacnetMultiSensorResource)


            ' Metric gives Celsius and any other measurement system gives Fahrenheit; both
            ' temperature offsets use this unit.
            Dim temperatureUnit = If(ModelResource.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric, Network.Data.Units.EngineeringUnits.CelsiusUnit, Network.Data.Units.EngineeringUnits.FahrenheitUnit)

            ' Has no model reference, so it only starts from the resource's current name.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "ObjectName", ModelResource.Name), New CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32))

            AddViewModelPropertyWithReference(model.SensorTemperatureOffset, New PropertyWithUnits(Of Single)(Me, "SensorTemperatureOffset", temperatureUnit))
            AddViewModelPropertyWithReference(model.LuxOffset, New PropertyWithUnits(Of Integer)(Me, "LuxOffset", Network.Data.Units.EngineeringUnits.LuxUnit))
            AddViewModelPropertyWithReference(model.RemoteTemperatureOffset, New PropertyWithUnits(Of Single)(Me, "RemoteTemperatureOffset", temperatureUnit))
            AddViewModelPropertyWithReference(model.MotionSensitivity, New GenericProperty(Of Integer)(Me, "MotionSensitivity"))
            AddViewModelPropertyWithReference(model.SensorTimeout, New PropertyWithUnits(Of Integer)(Me, "SensorTimeout", Network.Data.Units.EngineeringUnits.MillisecondUnit))
            AddViewModelPropertyWithReference(model.RemoteTimeout, New PropertyWithUnits(Of Integer)(Me, "RemoteTimeout", Network.Data.Units.EngineeringUnits.MillisecondUnit))

            ' Each timeout's unit is swapped between unfreezing and refreezing, so milliseconds
            ' stay the base and seconds or minutes are shown.
            SensorTimeout.FreezeUnits = False

            RemoteTimeout.FreezeUnits = False
            SensorTimeout.Units = UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.SecondUnit)
            RemoteTimeout.Units = UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.MinuteUnit)
            SensorTimeout.FreezeUnits = True
            RemoteTimeout.FreezeUnits = True

            ' Offsets keep their construction units.
            LuxOffset.FreezeUnits = True
            SensorTemperatureOffset.FreezeUnits = True
            RemoteTemperatureOffset.FreezeUnits = True

            ' Runs last, once every unit is frozen.
            ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)

        End Sub


    End Class


End Namespace
