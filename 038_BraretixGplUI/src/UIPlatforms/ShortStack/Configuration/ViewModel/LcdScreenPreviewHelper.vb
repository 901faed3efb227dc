' Rebuilds an LCD screen preview inside a container by disposing its current controls and adding
' one fixed-size, transparent label per text line, stacked top to bottom and centred vertically in
' the preview area.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports System.Drawing

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
Public NotInheritable Class LcdScreenPreviewHelper

    Public Shared Sub UpdateScreenPreview(ByVal textLines As [Shared].Collections.PowerList(Of CommonLcdScreenTextLineInfo), ByVal previewContainer As Control, ByVal previewAreaHeight As Integer)
        Dim oldControls(previewContainer.Controls.Count - 1) As Control
        previewContainer.Controls.CopyTo(oldControls, 0)
        ' The container is emptied before disposal, so each new label's index in Controls equals
        ' its line index i.
        previewContainer.Controls.Clear()
        For Each oldControl As Control In oldControls
            ' Each label below gets its own new Font, so that font is disposed together with its
            ' label.
            Dim oldFont As Font = oldControl.Font
            oldControl.Dispose()
            oldFont.Dispose()
        Next
        For i As Integer = 0 To textLines.Count - 1
            Dim textLine As CommonLcdScreenTextLineInfo = textLines(i)
            Dim linePreview As New Label

            ' Add characteristics to label
            linePreview.Font = New Font("Arial", 9.5, IIf(textLine.IsBold.Value, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point, 0)
            linePreview.ForeColor = textLine.GetColor()
            linePreview.AutoSize = False
            linePreview.Width = 1000
            linePreview.Height = 14
            linePreview.Text = textLine.Text.Value
            linePreview.BackColor = Color.Transparent

            ' Add current text preview
            previewContainer.Controls.Add(linePreview)
            If previewContainer.Controls.Count = 1 Then
                ' Each line takes 14 px, so half the block is Count * 7; for example, a height of
                ' 56 with 2 lines starts at 28 - 14 = 14.
                linePreview.Location = New Point(-3, CInt(previewAreaHeight / 2 - (textLines.Count * 7)))
            Else
                ' Later lines start at the bottom edge of the previous label.
                linePreview.Location = New Point(-3, previewContainer.Controls(i - 1).Location.Y + previewContainer.Controls(i - 1).Size.Height)
            End If
        Next
    End Sub


End Class
End Namespace
