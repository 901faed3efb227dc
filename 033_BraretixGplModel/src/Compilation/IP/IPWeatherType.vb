' Numbers weather fields from 0 to 26 without gaps. The last-update time, the date, sunrise and
' sunset are each split into separate year, month, day or hour, minute, second members rather than
' held as one value.
Namespace Compilation.IP
    Public Enum IPWeatherType
        LastUpdateYear = 0
        LastUpdateMonth = 1
        LastUpdateDay = 2
        LastUpdateHour = 3
        LastUpdateMinute = 4
        LastUpdateSecond = 5
        DateYear = 6
        DateMonth = 7
        DateDay = 8
        SunriseHour = 9
        SunriseMinute = 10
        SunriseSecond = 11
        SunsetHour = 12
        SunsetMinute = 13
        SunsetSecond = 14
        Summary = 15
        Temperature = 16
        TemperatureLow = 17
        TemperatureHigh = 18
        Humidity = 19
        Pressure = 20
        DewPoint = 21
        PrecipitationChance = 22
        WindDirection = 23
        WindSpeed = 24
        WindGust = 25
        WindChill = 26
    End Enum
End Namespace
