' Holds the drawable rectangle of a page as four edges, with width and height derived from them.
' The margin constructor shrinks the page bounds inward: bounds 0 to 850 wide with 100 margins on
' both sides give Left 100, Right 750 and Width 650.
Imports Braretix.Shared.Collections

Namespace Reports
Public Class PrintableArea

    Public Property Left As Integer
    Public Property Right As Integer
    Public Property Top As Integer
    Public Property Bottom As Integer

    Public ReadOnly Property Width As Integer
        Get
            Return Right - Left
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Return Bottom - Top
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(pageBounds As Rectangle, margins As System.Drawing.Printing.Margins)
        Left = pageBounds.Left + margins.Left
        Right = pageBounds.Right - margins.Right
        Top = pageBounds.Top + margins.Top
        Bottom = pageBounds.Bottom - margins.Bottom
    End Sub
End Class
End Namespace
