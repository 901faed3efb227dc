' Floating output directions with display texts: Close is 0 and Open is 1.
Imports System.ComponentModel

Namespace Configuration.ShortStack
    Public Enum FloatingOutputDirection
        <Description("Close")>
        [Close] = 0
        <Description("Open")>
        [Open] = 1
    End Enum
End Namespace
