' Reader is 1 (Input) and Writer is 2 (Output). No member is 0, so a default value matches
' neither.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum ExternalPointMode

    <Description("Input")>     Reader = 1
    <Description("Output")>    Writer = 2

End Enum
End Namespace
