' Lists input signal interpretations with display texts and a MemberOrder rank that differs from
' the implicit value. Linear is 1 but ranked 200, TransTable (shown as Custom) is 2 but ranked
' 700, and Digital is 3 but ranked 100.
Imports System.ComponentModel
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    Public Enum InputSignalInterpretation
        <Description("Disconnected")>
        <MemberOrder(0)>
        [Disconnected] = 0
        <Description("Linear")>
        <MemberOrder(200)>
        [Linear]
        <Description("Custom")>
        <MemberOrder(700)>
        [TransTable]
        <Description("Digital")>
        <MemberOrder(100)>
        [Digital]
        <Description("MultiLevel")>
        <MemberOrder(300)>
        [MultiLevel]
        <Description("RTD & Thermistors")>
        <MemberOrder(500)>
        [Thermistor]
        <Description("Setpoint Offset")>
        <MemberOrder(600)>
        [SetpointOffset]
        <Description("Pulse")>
        <MemberOrder(400)>
        [Pulse]
    End Enum
End Namespace
