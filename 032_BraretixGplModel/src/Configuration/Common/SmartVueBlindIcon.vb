' Blind icon states numbered from 1000: Hidden, Show and Blink, each with a Description.
Imports System.ComponentModel

Namespace Configuration.Common
    <SmartVueSelectableIcon(2)>
    <Description("Blind")>
    Public Enum SmartVueBlindIcon
        <Description("(Hide)")>
        Hidden = 1000

        <Description("Show")>
        ShowBlind = 1001

        <Description("Blink")>
        BlinkBlind = 1002
    End Enum
End Namespace
