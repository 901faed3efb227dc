' Clock icon states starting at 1000: Hidden, Show and Blink, each with a display Description.
Imports System.ComponentModel

Namespace Configuration.Common
    <SmartVueSelectableIcon(2)>
    <Description("Clock")>
    Public Enum SmartVueClockIcon
        <Description("(Hide)")>
        Hidden = 1000

        <Description("Show")>
        ShowClock = 1001

        <Description("Blink")>
        BlinkClock = 1002
    End Enum
End Namespace
