' Stores System.Drawing rectangles in a list that adds nothing beyond List.
Imports System.Drawing

Namespace Edit.Links.Regions
    Public Class RectangleCollection
        Inherits List(Of Rectangle)

        ''' <summary>
        ''' Starts empty; items are added through the inherited List methods.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class

End Namespace
