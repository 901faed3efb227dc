' Dialog that asks for a password twice and closes with OK only when both entries match and are
' non-empty. It exposes the window title and a context label as plain text properties. Callers
' read Password after an OK result.
Namespace Forms
Public Class PasswordForm

    Public Property Title() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Property Context() As String
        Get
            Return Me.LabelContext.Text
        End Get
        Set(ByVal value As String)
            Me.LabelContext.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Only the first entry box is returned, because the OK handler has already required the
    ''' confirmation box to match it.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Return Me.TextBoxPasswordNew.Text
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Clears whatever text the designer placed in the context label, so it stays empty unless
        ' the caller sets Context.
        Me.Context = ""
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' The mismatch test runs first, so one empty box and one filled box report a mismatch
        ' rather than a length error.
        If TextBoxPasswordNew.Text <> TextBoxPasswordConfirm.Text Then
            MessageBox.Show("The passwords you entered did not match.", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf TextBoxPasswordNew.Text.Length < 1 Then
            MessageBox.Show("The length of the password must be at least 1.", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' This is the only branch that sets OK; both error branches leave the dialog open for
            ' another try.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
End Class
End Namespace
