' Defines a diagram block with one Day input and twenty-seven outputs, twelve of them visible,
' covering current weather and hidden date, sunrise, sunset and last-update values. Both
' constructors call CreatePorts, which adds every port to the inherited InputPorts and OutputPorts
' collections and then configures the ports through the name-based accessor properties. Those
' properties index the collections by string, so CreatePorts must have added the ports before any
' accessor is read. A unit switch enters through the IMeasurementConvertible setter and goes to
' ChangeMeasurementSystem, which calls ChangePortMeasurementSystem for each of the eight
' temperature, wind and pressure outputs. That step replaces each port's conversion target and its
' display format together.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Namespace Shapes.Blocks.IP
    ''' <summary>
    ''' This weather block's temperature, wind and pressure outputs start in metric units and switch
    ''' between metric and imperial through IMeasurementConvertible. Every output depends on the Day
    ''' input.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirementAttribute("IP.Bacnet")>
    <ContextualHelpAttribute(2)>
    Public Class BacnetIPWeather
        Inherits Block
        Implements IMeasurementConvertible

        ''' <summary>
        ''' Returns a fixed name that is not derived from the class name, so every instance reports
        ''' the same value.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Weather"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            ' The image is looked up under the key HeatIndex, so a renamed or missing image entry
            ' changes the look of this block.
            Return Shape.GetBlockImage("HeatIndex")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

        ''' <summary>
        ''' Unlike the outputs, this property is Overridable. An override must still return the port
        ''' added as Day, because CreatePorts reads it to wire every output's dependency and to set
        ''' DependencyOnly and the default value.
        ''' </summary>
        <Browsable(False)>
        Public Overridable ReadOnly Property DayInput As InputPort
            Get
                ' The lookup runs on every call, and the string must match the name given in
                ' CreatePorts exactly. The same holds for every output accessor below.
                Return CType(InputPorts("Day"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' This accessor and the next five return the six last-update outputs, which CreatePorts
        ''' hides but keeps dependent on Day.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property LastUpdateYearOutput As OutputPort
            Get
                Return CType(OutputPorts("LastUpdateYear"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastUpdateMonthOutput As OutputPort
            Get
                Return CType(OutputPorts("LastUpdateMonth"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastUpdateDayOutput As OutputPort
            Get
                Return CType(OutputPorts("LastUpdateDay"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastUpdateHourOutput As OutputPort
            Get
                Return CType(OutputPorts("LastUpdateHour"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastUpdateMinuteOutput As OutputPort
            Get
                Return CType(OutputPorts("LastUpdateMinute"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastUpdateSecondOutput As OutputPort
            Get
                Return CType(OutputPorts("LastUpdateSecond"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' The three date outputs are hidden like the last-update ones.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property DateYearOutput As OutputPort
            Get
                Return CType(OutputPorts("DateYear"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DateMonthOutput As OutputPort
            Get
                Return CType(OutputPorts("DateMonth"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DateDayOutput As OutputPort
            Get
                Return CType(OutputPorts("DateDay"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' The sunrise and sunset hour, minute and second outputs are the remaining six hidden
        ''' ports.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SunriseHourOutput As OutputPort
            Get
                Return CType(OutputPorts("SunriseHour"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SunriseMinuteOutput As OutputPort
            Get
                Return CType(OutputPorts("SunriseMinute"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SunriseSecondOutput As OutputPort
            Get
                Return CType(OutputPorts("SunriseSecond"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SunsetHourOutput As OutputPort
            Get
                Return CType(OutputPorts("SunsetHour"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SunsetMinuteOutput As OutputPort
            Get
                Return CType(OutputPorts("SunsetMinute"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SunsetSecondOutput As OutputPort
            Get
                Return CType(OutputPorts("SunsetSecond"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Temperature, TemperatureHigh and TemperatureLow start in degrees Celsius and get
        ''' Fahrenheit as target unit on any non-metric switch.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TemperatureOutput As OutputPort
            Get
                Return CType(OutputPorts("Temperature"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TemperatureHighOutput As OutputPort
            Get
                Return CType(OutputPorts("TemperatureHigh"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TemperatureLowOutput As OutputPort
            Get
                Return CType(OutputPorts("TemperatureLow"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Precipitation chance carries a percent format and no unit conversion, so it keeps that
        ''' format under every measurement system.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property PrecipitationChanceOutput As OutputPort
            Get
                Return CType(OutputPorts("PrecipitationChance"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Summary carries an enumeration format instead of engineering units.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SummaryOutput As OutputPort
            Get
                Return CType(OutputPorts("Summary"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityOutput As OutputPort
            Get
                Return CType(OutputPorts("Humidity"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property WindDirectionOutput As OutputPort
            Get
                Return CType(OutputPorts("WindDirection"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property WindSpeedOutput As OutputPort
            Get
                Return CType(OutputPorts("WindSpeed"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property WindGustOutput As OutputPort
            Get
                Return CType(OutputPorts("WindGust"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Wind chill follows the temperature units when switched, yet its conversion info is built
        ''' with the same False last argument as the wind and pressure ports.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property WindChillOutput As OutputPort
            Get
                Return CType(OutputPorts("WindChill"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Pressure switches between pascals and inches of mercury.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property PressureOutput As OutputPort
            Get
                Return CType(OutputPorts("Pressure"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DewPointOutput As OutputPort
            Get
                Return CType(OutputPorts("DewPoint"), OutputPort)
            End Get
        End Property

        Public Sub New()
            ' Ports must exist before anything else touches the block, because all the accessor
            ' properties index the port collections by name.
            CreatePorts()

            ' Only this constructor sets the width. Clone also goes through it, so a copy starts
            ' at 200 before CopyShapeProperties runs on it.
            Width = 200
        End Sub

        ''' <summary>
        ''' On load, CreatePorts resets the eight converting ports to metric units. Neither Width
        ''' nor Project.MeasurementSystem is applied here.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' The base deserialization runs before the ports are built, so CreatePorts works on
            ' whatever port collections the base constructor leaves in place.
            MyBase.New(info, context)

            CreatePorts()
        End Sub

        ''' <summary>
        ''' The steps run in this order: add every port, set formats, set unit conversions, add the
        ''' Day dependency to each output, mark Day, hide outputs, then set Day's default. Every
        ''' step after the adds reads ports back through the accessor properties, so moving any of
        ''' them above the adds would make those lookups fail.
        ''' </summary>
        Private Sub CreatePorts()
            ' Standard
            InputPorts.Add(New InputPort(Me, "Day", PortType.Logic))

            ' Every output is created as PortType.Logic, including Summary and WindDirection,
            ' which are given enumeration formats further down.
            OutputPorts.Add(New OutputPort(Me, "LastUpdateYear", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "LastUpdateMonth", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "LastUpdateDay", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "LastUpdateHour", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "LastUpdateMinute", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "LastUpdateSecond", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "DateYear", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "DateMonth", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "DateDay", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "SunriseHour", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "SunriseMinute", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "SunriseSecond", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "SunsetHour", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "SunsetMinute", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "SunsetSecond", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "Temperature", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "TemperatureHigh", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "TemperatureLow", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "PrecipitationChance", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "Summary", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "Humidity", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "WindDirection", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "WindSpeed", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "WindGust", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "WindChill", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "Pressure", PortType.Logic))
            OutputPorts.Add(New OutputPort(Me, "DewPoint", PortType.Logic))

            ' These formats match the metric targets below. ChangePortMeasurementSystem replaces
            ' them together with the target unit.
            TemperatureOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
            TemperatureHighOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
            TemperatureLowOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
            WindSpeedOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.MetersPerSecond)
            WindGustOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.MetersPerSecond)
            WindChillOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)
            PressureOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Pascals)
            DewPointOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreeCelsius)

            ' Source and target start equal in metric, and ChangePortMeasurementSystem later
            ' replaces only the target unit. The last argument is True for Temperature,
            ' TemperatureHigh, TemperatureLow and DewPoint and False for WindSpeed, WindGust,
            ' WindChill and Pressure; keep that split when editing.
            TemperatureOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, False, True)
            TemperatureHighOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, False, True)
            TemperatureLowOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, False, True)
            WindSpeedOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.MetersPerSecond, EngineeringUnits.MetersPerSecond, False, False)
            WindGustOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.MetersPerSecond, EngineeringUnits.MetersPerSecond, False, False)
            WindChillOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, False, False)
            PressureOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.Pascals, EngineeringUnits.Pascals, False, False)
            DewPointOutput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeCelsius, False, True)

            ' Humidity, PrecipitationChance, Summary and WindDirection get no unit conversion and
            ' are never switched by ChangeMeasurementSystem.
            HumidityOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.PercentRelativeHumidity)
            PrecipitationChanceOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
            ' Both enumeration formats come from the shared GeneralEnumerationManager instance by
            ' key, so the keys must match enumerations registered there.
            SummaryOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.WeatherState")
            WindDirectionOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.WindDirection")

            ' This loop must stay after every OutputPorts.Add, because an output added later would
            ' not depend on Day. Hidden outputs get the dependency too.
            For Each port As OutputPort In OutputPorts

                ' With twenty-seven outputs this adds Day twenty-seven times, once per port.
                ' Running CreatePorts twice on one instance would add duplicate ports rather than
                ' replace them.
                port.Configuration.InputDependencies.Add(DayInput)

            Next

            ' The cast assumes the Day input's configuration is an InputPortConfiguration. Day is
            ' used here purely as a dependency, not as a value feeding a calculation in this
            ' class.
            CType(DayInput.Configuration, InputPortConfiguration).DependencyOnly = True

            ' The date, sunrise, sunset and last-update outputs are created but hidden. They keep
            ' their Day dependency and stay reachable through the properties above.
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

            ' The default is assigned last, after DependencyOnly has been set on the same input.
            DayInput.DefaultValue = New DefaultValueInfo(0.0)

        End Sub

        ''' <summary>
        ''' The copy is built through New, so its ports start in the metric units from CreatePorts.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' A new instance is built through the public constructor, so the copy gets freshly
            ' created ports and the default width before properties are copied onto it.
            Dim shape As New BacnetIPWeather()
            ' Copying runs from this block onto the new one, which is passed in as the target.
            CopyShapeProperties(shape)
            Return shape
        End Function

        ''' <summary>
        ''' Metric picks degrees Celsius, meters per second and pascals. Any other system picks
        ''' degrees Fahrenheit, miles per hour and inches of mercury. For example, a change to
        ''' imperial gives Pressure a target unit of inches of mercury, where 101325 Pa is about
        ''' 29.92 inHg.
        ''' </summary>
        Private Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            ' Standard units
            ChangePortMeasurementSystem(TemperatureOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeFahrenheit), EngineeringUnits))
            ' Each call picks its unit with the same test. MeasurementSystem.Metric selects the
            ' metric unit and any other value selects the imperial one, so a new enumeration
            ' member would fall to imperial.
            ChangePortMeasurementSystem(TemperatureHighOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeFahrenheit), EngineeringUnits))
            ChangePortMeasurementSystem(TemperatureLowOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeFahrenheit), EngineeringUnits))
            ' Wind speed and gust go from meters per second to miles per hour on a non-metric
            ' switch. For example, 10 m/s corresponds to about 22.37 mph.
            ChangePortMeasurementSystem(WindSpeedOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.MetersPerSecond, EngineeringUnits.MilesPerHour), EngineeringUnits))
            ChangePortMeasurementSystem(WindGustOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.MetersPerSecond, EngineeringUnits.MilesPerHour), EngineeringUnits))
            ' Wind chill uses the temperature pair, Celsius or Fahrenheit, not the wind-speed
            ' pair.
            ChangePortMeasurementSystem(WindChillOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeFahrenheit), EngineeringUnits))
            ChangePortMeasurementSystem(PressureOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.Pascals, EngineeringUnits.PressureInchesOfMercury), EngineeringUnits))
            ChangePortMeasurementSystem(DewPointOutput, newSystem, CType(If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreeCelsius, EngineeringUnits.DegreeFahrenheit), EngineeringUnits))
        End Sub

        ''' <summary>
        ''' The three steps go in this order: replace the target unit, tell the conversion info the
        ''' new system, then replace the display format. The source unit set in CreatePorts is left
        ''' unchanged.
        ''' </summary>
        Private Sub ChangePortMeasurementSystem(port As Port, newSystem As MeasurementSystem, newUnit As EngineeringUnits)
            ' The cast requires UnitConversion to be a PortUnitConversionInfo. Only the eight
            ' ports given one in CreatePorts are known to qualify, so pass no other port.
            CType(port.Configuration.UnitConversion, PortUnitConversionInfo).TargetUnit = UnitsManager.GetUnit(newUnit)
            ' The conversion info receives the new system after its TargetUnit has already been
            ' replaced, so it switches with the new target in place.
            port.Configuration.UnitConversion.ChangeMeasurementSystem(newSystem)
            ' The format is replaced as well, so the unit shown on the port follows the new target
            ' unit.
            port.Format = New EngineeringUnitsFormat(newUnit)
        End Sub

        ''' <summary>
        ''' The getter reports the project's system, not the ports' current units. The setter
        ''' converts the ports without storing anything, so a set value is not read back unless
        ''' Project changes too. With no Project, Metric is assumed, which matches the units
        ''' CreatePorts sets.
        ''' </summary>
        Private Property MeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' The property is Private, so it is reached only through the
                ' IMeasurementConvertible interface.
                If Project IsNot Nothing Then
                    Return Project.MeasurementSystem
                Else
                    'Use default measurement system
                    Return MeasurementSystem.Metric
                End If
            End Get
            Set(ByVal value As MeasurementSystem)
                ' Every set reapplies all eight ports, even when the value equals the current
                ' system. Each call replaces their target units and formats again.
                ChangeMeasurementSystem(value)
            End Set
        End Property
    End Class
End Namespace
