' Light colour modes, numbered 0 to 3 in the order listed, each with a display Description.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum LightColorManagement
        <Description("No color")>
        NoColor

        <Description("RGB")>
        RGB

        <Description("RGBW")>
        RGBW

        <Description("Tunable white")>
        TunableWhite
    End Enum
End Namespace
