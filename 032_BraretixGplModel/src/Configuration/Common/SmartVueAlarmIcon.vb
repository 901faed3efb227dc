' Alarm icon states from 1000: Hidden, Show and Blink, each with a display Description.
Imports System.ComponentModel

Namespace Configuration.Common
    <SmartVueSelectableIcon(2)>
    <Description("Alarm")>
    Public Enum SmartVueAlarmIcon

        <Description("(Hide)")>
        Hidden = 1000

        <Description("Show")>
        ShowAlarm = 1001

        <Description("Blink")>
        BlinkAlarm = 1002
    End Enum
End Namespace
