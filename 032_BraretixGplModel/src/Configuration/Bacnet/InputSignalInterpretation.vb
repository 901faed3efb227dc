' Input interpretations numbered in declaration order, from Disconnected 0 to Pulse 7. MemberOrder
' gives a separate rank, so Digital (value 3) ranks 100, ahead of Linear (value 1) at 200.
' TransTable shows as Custom.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum InputSignalInterpretation

    <Description("Disconnected"), [Shared].Tools.MemberOrder(0)> Disconnected = 0
    <Description("Linear"), [Shared].Tools.MemberOrder(200)> Linear
    <Description("Custom"), [Shared].Tools.MemberOrder(700)> TransTable
    <Description("Digital"), [Shared].Tools.MemberOrder(100)> Digital
    <Description("MultiLevel"), [Shared].Tools.MemberOrder(300)> MultiLevel
    <Description("RTD & Thermistors"), [Shared].Tools.MemberOrder(500)> Thermistor
    <Description("Setpoint Offset"), [Shared].Tools.MemberOrder(600)> SetpointOffset
    <Description("Pulse"), [Shared].Tools.MemberOrder(400)> Pulse
End Enum
End Namespace
