' Rebuilds a preview of LCD text lines inside a container: old labels and their fonts are
' disposed, then one fixed-size label per line is stacked and vertically centered in the given
' height.
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Configuration.IP

Public NotInheritable Class LcdScreenPreviewHelper
    Public Shared Sub UpdateScreenPreview(ByVal textLines As PowerList(Of LcdScreenTextLineInfo), ByVal previewContainer As Control, ByVal previewAreaHeight As Integer)
        ' Controls are copied out before disposal so the live collection is not changed mid-loop;
        ' each font was created for its label, so it is disposed too.
        Dim oldControls(previewContainer.Controls.Count - 1) As Control
        previewContainer.Controls.CopyTo(oldControls, 0)
        previewContainer.Controls.Clear()
        For Each oldControl As Control In oldControls
            Dim oldFont As Font = oldControl.Font
            oldControl.Dispose()
            oldFont.Dispose()
        Next

        For index = 0 To textLines.Count - 1
            Dim line = textLines(index)
            Dim label As New Windows.Forms.Label
            label.Font = New Font("Arial", 9.5, CType(IIf(line.IsBold.Value = True, FontStyle.Bold, FontStyle.Regular), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            label.ForeColor = line.GetColor
            label.AutoSize = False
            label.Width = 1000
            label.Height = 14
            label.Text = line.Text.Value
            label.BackColor = Color.Transparent

            previewContainer.Controls.Add(label)

            If previewContainer.Controls.Count = 1 Then
                ' Lines are 14 pixels tall, so count * 7 is half the stack: height 60 with three
                ' lines gives tops 9, 23 and 37.
                label.Location = New Point(-3, previewAreaHeight / 2 - (textLines.Count * 7))
            Else
                ' Control indices match line indices because the container was cleared above.
                label.Location = New Point(-3, previewContainer.Controls(index - 1).Location.Y + previewContainer.Controls(index - 1).Size.Height)
            End If
        Next
    End Sub
End Class
