Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Collections

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
Public NotInheritable Class LcdScreenPreviewHelper
    ''' <summary>
    ''' Updates the screen preview with the specified lines.
    ''' </summary>
    ''' <param name="textLines">The lines to show.</param>
    ''' <param name="previewContainer">The container of the preview.</param>
    ''' <param name="previewAreaHeight">The height of the preview area</param>
    Public Shared Sub UpdateScreenPreview(ByVal textLines As PowerList(Of CommonLcdScreenTextLineInfo), ByVal previewContainer As Control, ByVal previewAreaHeight As Integer)
        Dim oldControls(previewContainer.Controls.Count - 1) As Control
        previewContainer.Controls.CopyTo(oldControls, 0)
        previewContainer.Controls.Clear()
        For Each oldControl As Control In oldControls
            Dim oldFont As Font = oldControl.Font
            oldControl.Dispose()
            oldFont.Dispose()
        Next

        For i As Integer = 0 To textLines.Count - 1
            Dim line As CommonLcdScreenTextLineInfo = textLines(i)

            Dim textLabel As New Label()
            textLabel.Font = New Font("Arial", 9.5F, CType(IIf(line.IsBold.Value, FontStyle.Bold, FontStyle.Regular), FontStyle), GraphicsUnit.Point, CType(0, Byte))
            textLabel.ForeColor = line.GetColor()
            textLabel.AutoSize = False
            textLabel.Width = 1000
            textLabel.Height = 14

            ' Set text as single line to display correctly white spaces.
            textLabel.Text = line.Text.Value

            ' The label needs to have a transparent background to avoid hiding the images in the background
            textLabel.BackColor = Color.Transparent

            previewContainer.Controls.Add(textLabel)

            If (previewContainer.Controls.Count = 1) Then
                ' Vertically centers the text by count the number of lines and displaying half the line height per 
                ' line
                textLabel.Location = New Point(-3, CType((previewAreaHeight / 2) - (textLines.Count * 7), Integer))
            Else
                ' Index i - 1 is the previous label, because the container holds only the labels
                ' added in this loop.
                textLabel.Location = New Point(-3, previewContainer.Controls.Item(i - 1).Location.Y + previewContainer.Controls.Item(i - 1).Size.Height)
            End If
        Next '  i 
    End Sub
End Class
End Namespace
