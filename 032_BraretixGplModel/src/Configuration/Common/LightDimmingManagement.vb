' Light dimming modes: NoDimming is set to 0 and the others follow implicitly as 1, 2 and 3, each
' with a display Description.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum LightDimmingManagement
        <Description("No dimming")>
        NoDimming = 0

        <Description("From 0 to 100%")>
        From0To100

        <Description("From actual to next value")>
        FromActualToNextValue

        <Description("Dali transition")>
        DaliTransition
    End Enum
End Namespace
