''' <summary>
''' Collects a time span as a number plus a unit in a dialog and converts it to seconds. OK closes
''' the dialog with DialogResult.OK only when a unit is chosen and the text is numeric. The caller
''' then reads the span through GetLength.
''' </summary>
Public Class SelectDateTimeRange

    Private Sub SelectDateTimeRange_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Public Function GetLength() As Single
        Dim result As Single
        ' Non-numeric text yields NaN rather than raising a conversion exception.
        If IsNumeric(TextBoxLength.Text) = False Then Return Single.NaN
        ' CSng keeps fractional input before scaling, so 1.6 Hours becomes 5760 seconds.
        result = CSng(TextBoxLength.Text)

        Select Case ComboBoxUnits.Text
            Case "Seconds"
                Return result
            Case "Minutes"
                Return result * 60
            Case "Hours"
                Return result * (60 * 60)
            Case "Days"
                Return result * (60 * 60 * 24)
            ' A month is counted as 30 days, so 2 Months gives 5184000 seconds.
            Case "Months"
                Return result * (60 * 60 * 24 * 30)
            ' Any other unit text, including an empty one, is treated as years of 360 days; 2
            ' gives 62208000 seconds.
            Case Else
                Return result * (60 * 60 * 24 * 30 * 12)
        End Select
    End Function

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim YES As Boolean = True

        If String.IsNullOrEmpty(ComboBoxUnits.Text) = True Then
            YES = False
        Else
            If IsNumeric(TextBoxLength.Text) = False Then YES = False
        End If

        If YES = False Then
            Exit Sub
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
End Class
