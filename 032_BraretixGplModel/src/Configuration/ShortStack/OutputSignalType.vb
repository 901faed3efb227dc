' Output signal types with display texts. Unassigned is 0 and the rest are implicit, ending at
' Pulse 6, so an uninitialised variable reads as Unassigned.
Imports System.ComponentModel

Namespace Configuration.ShortStack
    Public Enum OutputSignalType
        <Description("Unassigned")>
        Unassigned = 0
        <Description("Digital")>
        Digital
        <Description("PWM")>
        PulseWidthModulation
        <Description("Analog 0 - 10 V")>
        Analog0To10Volts
        <Description("Analog 0 - 20 mA")>
        Analog0To20Milliamps
        <Description("Floating")>
        Floating
        <Description("Pulse")>
        Pulse
    End Enum
End Namespace
