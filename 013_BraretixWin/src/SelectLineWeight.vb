''' <summary>
''' Lets the user choose a line weight through a NumericUpDown. SetSelectedValue seeds the control
''' before the dialog is shown, and GetSelectedValue reads it back as a Single after OK.
''' </summary>
Public Class SelectLineWeight

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If IsDataValid() = False Then
            MessageBox.Show("This is not a valid measurement.", Braretix.[Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.None)
            Exit Sub
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Function IsDataValid() As Boolean
        Return True
    End Function

    Public Function GetSelectedValue() As Single
        Return Convert.ToSingle(NumericUpDown1.Value)
    End Function

    Public Sub SetSelectedValue(value As Single)
        ' A value outside the control's Minimum to Maximum range raises
        ' ArgumentOutOfRangeException.
        Me.NumericUpDown1.Value = value
    End Sub

End Class
