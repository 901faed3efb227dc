' Lists the light icon states (hidden, steady or blinking), each with its display text in a
' Description attribute, counting up from 1000.
Imports System.ComponentModel

Namespace Configuration.Common
    <SmartVueSelectableIcon(2)>
    <Description("Light")>
    Public Enum SmartVueLightIcon
        <Description("(Hide)")>
        Hidden = 1000

        <Description("Show")>
        ShowLight = 1001

        <Description("Blink")>
        BlinkLight = 1002
    End Enum
End Namespace
