' Builds and maintains a WinForms editor for LCD screen text lines and a live preview of them.
' CreateTextLine adds a row to a container up to a maximum, fills its colour picker and refreshes
' the remaining-lines label. UpdateTextLineNames renumbers the rows after one is removed.
' UpdateScreenPreview rebuilds the preview from the rows. The container's Controls collection is
' the shared state: its count and order drive row numbering, the remaining count and preview
' positions.
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Win.Controls

Namespace UIPlatforms.Common
    Public NotInheritable Class LcdScreenConfigurationHelper

        Public Shared Function CreateTextLine(textLineContainer As Control, maxLines As Integer, remainingLines As Label) As LcdScreenTextLine
            ' When the container already holds maxLines controls, no row is made and Nothing is
            ' returned, so callers must check for Nothing.
            If textLineContainer.Controls.Count = maxLines Then Return Nothing

            Dim textLine = New LcdScreenTextLine()
            textLine.lblLine.Text = String.Format("Line {0}:", textLineContainer.Controls.Count + 1)
            textLine.Width = textLineContainer.Width - 20
            textLine.cbColorPicker.DropDownWidth = 100

            For Each colorDefinition In LcdScreenColorHelper.ColorDefinitions
                Dim colorInfo = New ColorInfo(colorDefinition.ColorName, colorDefinition.Color)
                textLine.cbColorPicker.AddColor(colorInfo)

                ' If several definitions are flagged as default, the last one is the one left
                ' selected.
                If colorDefinition.IsDefaultColor Then
                    textLine.cbColorPicker.SelectedItem = colorInfo
                End If
            Next

            ' Suspending layout lets the add and the label update cause a single layout pass.
            LayoutLogic.SuspendLayout(textLineContainer)

            textLineContainer.Controls.Add(textLine)

            ' This runs after Add, so the count includes the new row: with maxLines 4 and three
            ' rows the label reads "(1 remaining)".
            UpdateRemainingLines(textLineContainer, maxLines, remainingLines)

            LayoutLogic.ResumeLayout(textLineContainer)

            Return textLine
        End Function

        Public Shared Sub UpdateTextLineNames(textLineContainer As Control)
            Dim lineIndex = 1

            ' Only text line controls advance the number, so other children get no label and leave
            ' no gap.
            For Each ctl As Control In textLineContainer.Controls
                If TypeOf ctl Is LcdScreenTextLine Then
                    DirectCast(ctl, LcdScreenTextLine).lblLine.Text = String.Format("Line {0}:", lineIndex)
                    lineIndex = lineIndex + 1
                End If
            Next
        End Sub

        Public Shared Sub UpdateRemainingLines(textLineContainer As Control, maxLines As Integer, remainingLinesLabel As Label)
            remainingLinesLabel.Text = String.Format("({0} remaining)", maxLines - textLineContainer.Controls.Count)
        End Sub

        Public Shared Sub UpdateScreenPreview(textLineContainer As Control, previewContainer As Control, previewAreaHeight As Integer)
            ' Each preview label owns its font, so that font is disposed with it unless it is the
            ' container's own font.
            For j As Integer = previewContainer.Controls.Count - 1 To 0 Step -1
                Dim oldCtl As Control = previewContainer.Controls(j)
                Dim oldFont As Drawing.Font = oldCtl.Font
                oldCtl.Dispose()
                If oldFont IsNot previewContainer.Font Then oldFont.Dispose()
            Next
            previewContainer.Controls.Clear()

            For i As Integer = 0 To textLineContainer.Controls.Count - 1
                ' Every child of the container is expected to be a text line row.
                Dim textLine As LcdScreenTextLine = textLineContainer.Controls(i)

                Dim previewLbl As New Label()
                previewLbl.Font = New Drawing.Font("Arial", 9.5, IIf(textLine.cbBold.Checked, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point, CType(0, Byte))
                previewLbl.ForeColor = textLine.cbColorPicker.SelectedValue
                previewLbl.AutoSize = False
                previewLbl.Width = 1000
                previewLbl.Height = 14
                previewLbl.Text = textLine.txtLine.Text
                previewLbl.BackColor = Drawing.Color.Transparent
                previewContainer.Controls.Add(previewLbl)
                ' Labels are 14 px high, so count*7 is half the stack height. With height 100 and
                ' three lines the first label sits at 50-21=29.
                If previewContainer.Controls.Count = 1 Then
                    previewLbl.Location = New Point(-3, previewAreaHeight / 2 - textLineContainer.Controls.Count * 7)
                Else
                    ' Later labels go straight below the previous one, at 43 and then 57. Index
                    ' i-1 matches because the preview was cleared and labels are added in row
                    ' order.
                    previewLbl.Location = New Point(-3, previewContainer.Controls(i - 1).Location.Y + previewContainer.Controls(i - 1).Size.Height)
                End If
            Next
        End Sub

        Public Shared Function IsValidPasswordCharacter(input As Char) As Boolean
            ' Backspace is accepted so typed text can still be edited. Any other character must be
            ' a single ASCII letter or digit.
            If input = ControlChars.Back Then Return True

            Dim regex = New Regex("[a-zA-Z0-9]")
            Return regex.IsMatch(input)
        End Function
    End Class
End Namespace
