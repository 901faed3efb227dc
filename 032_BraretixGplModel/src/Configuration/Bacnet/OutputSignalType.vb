' Output signal kinds numbered 0 to 6, each with a display text. Unassigned is 0, so a default
' value reads as Unassigned.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum OutputSignalType

    <Description("Unassigned")>         Unassigned
    <Description("Digital")>            Digital
    <Description("PWM")>                PulseWidthModulation
    <Description("Analog 0 - 10 V")>    Analog0To10Volts
    <Description("Analog 0 - 20 mA")>   Analog0To20Milliamps
    <Description("Floating")>           Floating
    <Description("Pulse")>              Pulse

End Enum
End Namespace
