' Input signal types with display texts, numbered implicitly from Resistance 0 to Voltage0To5Volts
' 3.
Imports System.ComponentModel

Namespace Configuration.ShortStack
    Public Enum InputSignalType
        <Description("Resistance")>
        Resistance
        <Description("0 - 10 V")>
        Voltage0To10Volts
        <Description("0 - 20 mA")>
        Current0To20Milliamps
        <Description("0 - 5 V")>
        Voltage0To5Volts
    End Enum
End Namespace
