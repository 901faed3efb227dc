' Close is 0 and Open is 1, so an unset value means Close.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum FloatingOutputDirection

    <Description("Close")> Close
    <Description("Open")>  Open

End Enum
End Namespace
