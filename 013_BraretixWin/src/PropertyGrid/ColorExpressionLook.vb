' Draws a colour expression property with a filled preview square before its text. It turns on the
' base class's preview area and handles its own DrawPreviewArea event to paint the current colour.
' DisplayString gives either a colour name or the RGB components joined by the current culture's
' list separator.
Imports Braretix.Shared.Properties
Imports System.Drawing.Drawing2D
Imports System.Drawing

Namespace PropertyGrid
Public Class ColorExpressionLook
    Inherits BaseExpressionLook

    Private m_TextureBrush As New TextureBrush(My.Resources.CheckerLarge)
    Private m_ListSeperator As String

    Public Sub New()
        ' The separator is read once here, so a later culture change does not alter the text from
        ' this instance.
        Me.m_ListSeperator = Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator
    End Sub

    Public Overrides ReadOnly Property HasPreviewArea() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayString() As String
        Get
            If Me.ExpressionProperty Is Nothing Then Return String.Empty
            If Me.ExpressionProperty.Value Is Nothing Then Return String.Empty
            Dim c As Color = CType(Me.ExpressionProperty.Value, Color)
            If c.IsEmpty Then Return String.Empty
            If c.IsNamedColor Then Return c.Name
            ' With separator "," and R 10, G 20, B 30 the text is "10, 20, 30"; alpha is not
            ' shown.
            Return String.Format("{1}{0} {2}{0} {3}", Me.m_ListSeperator, c.R, c.G, c.B)
        End Get
    End Property

    Private Sub ColorExpressionLook_DrawPreviewArea(ByVal sender As Object, ByVal e As DrawPreviewAreaArgs) Handles Me.DrawPreviewArea
        If Not IsNothing(Me.ExpressionProperty) Then
            ' A Nothing value converts to the default Color, whose alpha is zero, so only the
            ' border is visible.
            Dim color As Color = CType(Me.ExpressionProperty.Value, Color)
            DrawPreview(e, color)
        Else
            DrawPreview(e, Color.White)
        End If

    End Sub

    ''' <summary>
    ''' Fills the preview rectangle with fillColor and outlines it in the grid colour.
    ''' </summary>
    Private Sub DrawPreview(ByVal e As DrawPreviewAreaArgs, ByVal fillColor As Color)
        Using previewBrush As New SolidBrush(fillColor), borderPen As New Pen(Me.Grid.GridColor, 1.5F)
            e.Graphics.FillRectangle(previewBrush, e.PreviewRect)
            e.Graphics.DrawRectangle(borderPen, e.PreviewRect)
        End Using
    End Sub

End Class
End Namespace
