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
        Milliseconds = 159
        KilogramsPerCubicMeter = 186
    End Enum

End Namespace
