' Default SmartVue registers; values skip 4 and 5, because Altitude is set to 6 and the rest
' follow from it.
Namespace Configuration.Common
    Public Enum SmartVueDefaultRegisters
        SpaceTemperature
        RelativeHumidity
        CO2
        Motion
        Altitude = 6
        BaudRate
        MacAddress
        DateOrTime
    End Enum
End Namespace
