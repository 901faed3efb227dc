Namespace Units

    ''' <summary>
    ''' Unit identifiers, numbered as the BACnet engineering units; the ids of EngineeringUnits.xml.
    ''' Some units are also known under a second name.
    ''' </summary>
    Public Enum EngineeringUnits
        Custom = -1
        Milliamperes = 2
        Amperes = 3
        Ohms = 4
        Volts = 5
        Joules = 16
        KilowattHours = 19
        EnthalpyBtuLb = 24
        GramsOfWaterPerKilogramDryAir = 28
        PercentRelativeHumidity = 29
        Millimeters = 30
        Meters = 31
        Inches = 32
        Feet = 33
        Lumens = 36
        Luxes = 37
        Lux = 37
        Kilograms = 39
        Watts = 47
        Kilowatts = 48
        Pascals = 53
        PressureKilopascals = 54
        Kilopascals = 54
        Bars = 55
        Psi = 56
        InchesOfWater = 58
        PressureMillimetersOfMercury = 59
        PressureInchesOfMercury = 61
        DegreesCelsius = 62
        DegreeCelsius = 62
        TemperatureDegreeCelsius = 62
        TemperatureInCelsius = 62
        DegreesKelvin = 63
        DegreesFahrenheit = 64
        DegreeFahrenheit = 64
        TemperatureInFahrenheit = 64
        Days = 70
        Hours = 71
        Minutes = 72
        Seconds = 73
        Second = 73
        HundredthsSeconds = 158
        MetersPerSecond = 74
        KilometersPerHour = 75
        MilesPerHour = 78
        CubicMeters = 80
        Liters = 82
        LitersPerSecond = 87
        DegreesAngular = 90
        NoUnits = 95
        PartsPerMillion = 96
        Percent = 98
        DeltaDegreesFahrenheit = 120
        DeltaDegreesKelvin = 121
        Millibar = 134
        Milliseconds = 159
        KilogramsPerCubicMeter = 186
        Ph = 234
        PoundsMassPerCubicFoot = 50000

        ' Names other parts use for the same units (a temperature difference in °C equals one in K).
        Millisecond = 159
        MillisecondUnit = 159
        TimeSecond = 73
        TimeSeconds = 73
        SecondUnit = 73
        UNITS_SECONDS = 73
        ESECONDS = 73
        enUnitSecs = 73
        Minute = 72
        TimeMinute = 72
        MinuteUnit = 72
        dtc_minutes = 72
        min = 72
        Hour = 71
        TimeHour = 71
        Day = 70
        None = 95
        NO_UNITS = 95
        UnitsNoUnits = 95
        MBUS_NO_UNITS = 95
        NoUnites = 95
        units_no_units = 95
        Percentage = 98
        PercentageUnits = 98
        UNITS_PERCENT = 98
        lev_percent = 98
        ELUX_PERCENTAGE = 98
        NV_UNITS_PERCENT_S = 98
        PercentageRelativeHumidity = 29
        RelativeHumidityInPercent = 29
        DegreesC = 62
        CelsiusUnit = 62
        GPL_SI_Temperature_Celsius = 62
        DegreesF = 64
        FahrenheitUnit = 64
        GPL_Imperial_Temperature_Fahrenheit = 64
        DeltaDegreesCelsius = 121
        MilliAmp = 2
        PascalUnit = 53
        LuxUnit = 37
        CO2Ppm = 96
        ''' <summary>
        ''' The names the SmartSense model uses for the same BACnet units.
        ''' </summary>
        UnitCelsius = 62
        Celsius = 62
        DEG_CELSIUS = 62
        UnitFahrenheit = 64
        Fahrenheit = 64
        DEG_FAHRENHEIT = 64
        UnitDeltaCelsius = 121
        DegreeCelsiusDifference = 121
        UnitDeltaFahrenheit = 120
        DegreeFahrenheitDifference = 120
        Degree = 90
        PARTS_PER_MILLION = 96
        CarbonDioxide = 96
        Humidity = 29
        IlluminanceInLux = 37
        ''' <summary>
        ''' Names the M-Bus plug-in gives units: EU_95 is no units; kWhReverseRate3 is an M-Bus
        ''' unit no file settles (a value from the proprietary range, chosen).
        ''' </summary>
        EU_95 = 95
        kWhReverseRate3 = 50003
    End Enum

End Namespace
