' Signal types 0 to 3; Voltage0To5Volts is 3, placed after the current type.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum InputSignalType

    <Description("Resistance")>    Resistance
    <Description("0 - 10 V")>      Voltage0To10Volts
    <Description("0 - 20 mA")>     Current0To20Milliamps
    <Description("0 - 5 V")>       Voltage0To5Volts

End Enum
End Namespace
