''' <summary>
''' A dialog that closes with DialogResult OK when OK is clicked. The first text change in
''' TextBoxName selects that box once, tracked by m_Loaded.
''' </summary>
Public Class SelectName


    Private m_Loaded As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub
    Private Sub TextBoxName_TextChanged(sender As Object, e As EventArgs) Handles TextBoxName.TextChanged
        If m_Loaded Then
            Return
        End If

        m_Loaded = True
        TextBoxName.Select()
    End Sub

End Class
