' Defines a Bacnet weather block with one numeric Day input and twenty-seven numeric outputs,
' covering update time, date, sunrise, sunset, temperatures, precipitation, humidity, wind,
' pressure and dew point. CreatePorts builds every port and gives each one either metric units or
' an enumeration format. It then makes each output depend on Day and hides the fifteen date and
' time outputs. The measurement-system property, reached through IMeasurementConvertible, reports
' the project's system; when set, it retargets the eight unit-bearing ports to metric or imperial
' units through ChangeMeasurementSystem and ChangePortMeasurementSystem. Both constructors call
' CreatePorts, so the named accessors work on new and deserialized blocks.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks.Basic
Imports Braretix.Gpl.Model.Shapes.Ports
Imports Braretix.Gpl.Model.Shapes.Blocks.Mathematic
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet
  <Serializable>
  <SinglePlatformRequirement("Bacnet")>
  <ContextualHelp(2)>
  Public Class BacnetWeather
    Inherits Block
    Implements IMeasurementConvertible

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' The name is a fixed literal here, not a resource lookup.
        Return "Weather"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return GetBlockImage("HeatIndex")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Time
      End Get
    End Property

    ''' <summary>
    ''' Day is the only input, and this accessor is overridable, unlike the output accessors.
    ''' CreatePorts reads the port back through this property when it wires dependencies, so an
    ''' override changes which port the outputs depend on.
    ''' </summary>
    <Browsable(False)> Public Overridable ReadOnly Property DayInput() As InputPort
      Get
        Return CType(InputPorts("Day"), InputPort)
      End Get
    End Property

#Region "Outputs"
    ''' <summary>
    ''' Every output accessor looks up OutputPorts by a name used in CreatePorts and casts it to
    ''' OutputPort; a name mismatch makes the lookup fail.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property LastUpdateYearOutput() As OutputPort
      Get
        Return CType(OutputPorts("LastUpdateYear"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property LastUpdateMonthOutput() As OutputPort
      Get
        Return CType(OutputPorts("LastUpdateMonth"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property LastUpdateDayOutput() As OutputPort
      Get
        Return CType(OutputPorts("LastUpdateDay"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property LastUpdateHourOutput() As OutputPort
      Get
        Return CType(OutputPorts("LastUpdateHour"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property LastUpdateMinuteOutput() As OutputPort
      Get
        Return CType(OutputPorts("LastUpdateMinute"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property LastUpdateSecondOutput() As OutputPort
      Get
        Return CType(OutputPorts("LastUpdateSecond"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property DateYearOutput() As OutputPort
      Get
        Return CType(OutputPorts("DateYear"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property DateMonthOutput() As OutputPort
      Get
        Return CType(OutputPorts("DateMonth"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property DateDayOutput() As OutputPort
      Get
        Return CType(OutputPorts("DateDay"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SunriseHourOutput() As OutputPort
      Get
        Return CType(OutputPorts("SunriseHour"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SunriseMinuteOutput() As OutputPort
      Get
        Return CType(OutputPorts("SunriseMinute"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SunriseSecondOutput() As OutputPort
      Get
        Return CType(OutputPorts("SunriseSecond"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SunsetHourOutput() As OutputPort
      Get
        Return CType(OutputPorts("SunsetHour"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SunsetMinuteOutput() As OutputPort
      Get
        Return CType(OutputPorts("SunsetMinute"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SunsetSecondOutput() As OutputPort
      Get
        Return CType(OutputPorts("SunsetSecond"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property TemperatureOutput() As OutputPort
      Get
        Return CType(OutputPorts("Temperature"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property TemperatureHighOutput() As OutputPort
      Get
        Return CType(OutputPorts("TemperatureHigh"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property TemperatureLowOutput() As OutputPort
      Get
        Return CType(OutputPorts("TemperatureLow"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property PrecipitationChanceOutput() As OutputPort
      Get
        Return CType(OutputPorts("PrecipitationChance"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SummaryOutput() As OutputPort
      Get
        Return CType(OutputPorts("Summary"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property HumidityOutput() As OutputPort
      Get
        Return CType(OutputPorts("Humidity"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property WindDirectionOutput() As OutputPort
      Get
        Return CType(OutputPorts("WindDirection"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property WindSpeedOutput() As OutputPort
      Get
        Return CType(OutputPorts("WindSpeed"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property WindGustOutput() As OutputPort
      Get
        Return CType(OutputPorts("WindGust"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property WindChillOutput() As OutputPort
      Get
        Return CType(OutputPorts("WindChill"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property PressureOutput() As OutputPort
      Get
        Return CType(OutputPorts("Pressure"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property DewPointOutput() As OutputPort
      Get
        Return CType(OutputPorts("DewPoint"), OutputPort)
      End Get
    End Property
#End Region

    Public Sub New()
      CreatePorts()
      ' Width is set only for a new block; the deserialization constructor does not set it.
      Width = 200
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      ' Because CreatePorts runs again here, the formats and unit conversions on a deserialized
      ' block are the metric ones assigned there, until the MeasurementSystem setter changes them.
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      ' Day must be added before the output loop below, which reads DayInput to register it as a
      ' dependency of every output.
      InputPorts.Add(New InputPort(Me, "Day", PortType.Numeric))

      ' All twenty-seven outputs are numeric; Summary and WindDirection are numeric ports whose
      ' shown meaning comes from the enumeration formats assigned below.
      OutputPorts.Add(New OutputPort(Me, "LastUpdateYear", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "LastUpdateMonth", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "LastUpdateDay", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "LastUpdateHour", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "LastUpdateMinute", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "LastUpdateSecond", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DateYear", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DateMonth", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DateDay", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SunriseHour", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SunriseMinute", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SunriseSecond", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SunsetHour", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SunsetMinute", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "SunsetSecond", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Temperature", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TemperatureHigh", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TemperatureLow", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "PrecipitationChance", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Summary", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Humidity", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "WindDirection", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "WindSpeed", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "WindGust", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "WindChill", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Pressure", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DewPoint", PortType.Numeric))

      ' Formats start in metric units, which matches the Metric fallback of the MeasurementSystem
      ' getter; ChangePortMeasurementSystem replaces them when the system changes.
      TemperatureOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
      TemperatureHighOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
      TemperatureLowOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
      WindSpeedOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.KilometersPerHour)
      WindGustOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.KilometersPerHour)
      WindChillOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
      PressureOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Kilopascals)
      DewPointOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)

      ' Each conversion starts with the same unit in both unit arguments.
      ' ChangePortMeasurementSystem later replaces only TargetUnit, so the other settings made
      ' here stay in place across system changes. That includes the final flag, which is True for
      ' the three temperatures and dew point and False for the rest.
      TemperatureOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)
      TemperatureHighOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)
      TemperatureLowOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)

      WindSpeedOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.KilometersPerHour, EngineeringUnits.KilometersPerHour, False, False)
      WindGustOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.KilometersPerHour, EngineeringUnits.KilometersPerHour, False, False)
      WindChillOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, False)
      PressureOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.Kilopascals, EngineeringUnits.Kilopascals, False, False)
      DewPointOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)

      ' Humidity and precipitation chance carry percent formats but no unit conversion, so
      ' ChangeMeasurementSystem leaves them untouched.
      HumidityOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.PercentRelativeHumidity)

      PrecipitationChanceOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)

      ' Summary and WindDirection take their display formats from named enumerations held by the
      ' general enumeration manager; the measurement system does not touch them either.
      SummaryOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.WeatherState")
      WindDirectionOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.WindDirection")

      ' This runs after every output exists, so all twenty-seven outputs gain Day as an input
      ' dependency; an output added after this loop would get none.
      For Each out In OutputPorts
        CType(out, OutputPort).Configuration.InputDependencies.Add(DayInput)
      Next
      ' The cast requires Day's configuration to be an InputPortConfiguration; any other type
      ' makes it throw before DependencyOnly is set.
      CType(DayInput.Configuration, InputPortConfiguration).DependencyOnly = True

      ' These fifteen update, date, sunrise and sunset outputs are hidden, but they stay in
      ' OutputPorts, so their accessors still work and they keep the Day dependency added above.
      LastUpdateYearOutput.Visible = False
      LastUpdateMonthOutput.Visible = False
      LastUpdateDayOutput.Visible = False
      LastUpdateHourOutput.Visible = False
      LastUpdateMinuteOutput.Visible = False
      LastUpdateSecondOutput.Visible = False
      DateYearOutput.Visible = False
      DateMonthOutput.Visible = False
      DateDayOutput.Visible = False
      SunriseHourOutput.Visible = False
      SunriseMinuteOutput.Visible = False
      SunriseSecondOutput.Visible = False
      SunsetHourOutput.Visible = False
      SunsetMinuteOutput.Visible = False
      SunsetSecondOutput.Visible = False

      '' Necessary since there is no default value for this port (it's invisible)
      DayInput.DefaultValue = New DefaultValueInfo(0.0)
    End Sub

    Public Overrides Function Clone() As Shape
      ' The new instance runs CreatePorts and gets width 200 before CopyShapeProperties copies
      ' this block's shape properties onto it.
      Dim shape = New BacnetWeather()
      CopyShapeProperties(shape)
      Return shape
    End Function

    ''' <summary>
    ''' For each of the eight unit-bearing outputs, this picks the metric unit when newSystem is
    ''' Metric and the imperial unit for any other value. Example: a non-Metric system sends
    ''' Pressure to inches of mercury, sends the temperatures, wind chill and dew point to degrees
    ''' Fahrenheit, and sends wind speed and gust to miles per hour.
    ''' </summary>
    Private Overloads Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
      ChangePortMeasurementSystem(TemperatureOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit))
      ChangePortMeasurementSystem(TemperatureHighOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit))
      ChangePortMeasurementSystem(TemperatureLowOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit))

      ChangePortMeasurementSystem(WindSpeedOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.KilometersPerHour, EngineeringUnits.MilesPerHour))
      ChangePortMeasurementSystem(WindGustOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.KilometersPerHour, EngineeringUnits.MilesPerHour))

      ChangePortMeasurementSystem(WindChillOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit))
      ChangePortMeasurementSystem(PressureOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.Kilopascals, EngineeringUnits.PressureInchesOfMercury))
      ChangePortMeasurementSystem(DewPointOutput, newSystem, If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit))
    End Sub

    ''' <summary>
    ''' Order matters here. TargetUnit is set first from UnitsManager, then the conversion info is
    ''' told the new system, and last Format is replaced so the shown unit matches the target. The
    ''' port must already carry a PortUnitConversionInfo, as the eight ports passed in do from
    ''' CreatePorts; any other conversion type fails the cast.
    ''' </summary>
    Private Overloads Sub ChangePortMeasurementSystem(ByVal port As Port, ByVal newSystem As MeasurementSystem, ByVal newUnit As EngineeringUnits)
      CType(port.Configuration.UnitConversion, PortUnitConversionInfo).TargetUnit = UnitsManager.GetUnit(newUnit)
      port.Configuration.UnitConversion.ChangeMeasurementSystem(newSystem)
      port.Format = New EngineeringUnitsFormat(newUnit)
    End Sub

    ''' <summary>
    ''' The property is private but reachable through IMeasurementConvertible. The getter falls back
    ''' to Metric when the block has no Project, which matches the units CreatePorts assigns.
    ''' </summary>
    Private Property MeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
      Get
        If Project IsNot Nothing Then
          Return Project.MeasurementSystem
        Else
          Return MeasurementSystem.Metric
        End If
      End Get
      Set(value As MeasurementSystem)
        ' The setter keeps no value of its own; it only retargets the ports, while the getter
        ' still reads the Project, or Metric without one.
        ChangeMeasurementSystem(value)
      End Set
    End Property
  End Class
End Namespace
