' Modal dialog that asks for a layout document's password before the document may be opened in the
' player, with an optional route to the full program that is guarded by the project password. The
' caller sets LayoutDocument, plus ProjectManager if the program button is used, before showing
' the dialog. Afterwards the caller reads CustomResult: OpenPlayer after a matching password,
' OpenProgram after project verification, or None on cancel.
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Shared.Runtime
Imports System.Windows.Forms

Namespace Player

    Public Class PlayerValidationForm
        Inherits Form
        Implements IPlayerSupportForm

        Private m_CustomResult As CustomResult = CustomResult.None

        ''' <summary>
        ''' Backed directly by the button's Visible flag, so setting it before the dialog is shown
        ''' hides or shows the program route.
        ''' </summary>
        Public Property ShowOpenProgam As Boolean
            Get
                Return ButtonProgram.Visible
            End Get
            Set(value As Boolean)
                ButtonProgram.Visible = value
            End Set
        End Property

        Public Property LayoutDocument As Documents.DefaultLayoutDocument

        Public Property ProjectManager As ProjectManager


        Private Function DisplayDialog(ByVal owner As IWin32Window) As DialogResult Implements IPlayerSupportForm.DisplayDialog
            Return ShowDialog(owner)
        End Function

        Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
            ' Uses an ordinal, case-sensitive comparison against the stored password; a missing
            ' LayoutDocument counts as a wrong password, and the dialog stays open with focus back
            ' in the text box for another try.
            If LayoutDocument Is Nothing OrElse Not [String].Equals(TextBoxPassword.Text, LayoutDocument.Password) Then
                MessageBox.Show("The password is incorrect. Try again.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                TextBoxPassword.Focus()
                Exit Sub
            End If

            m_CustomResult = CustomResult.OpenPlayer
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        Private Sub ButtonProgram_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonProgram.Click
            ' The program route closes with OK only after the project password is verified;
            ' otherwise nothing changes.
            If ProjectManager IsNot Nothing AndAlso
               ProjectManager.Application.VerifyProjectPassword(Me, ProjectManager) Then
                m_CustomResult = CustomResult.OpenProgram
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End Sub

        Private Sub PlayerValidationForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ButtonProgram.Text = String.Format("Open {0}", ApplicationInformation.ApplicationName)
        End Sub
        Private ReadOnly Property DefaultLayoutDocument As Documents.DefaultLayoutDocument Implements IPlayerSupportForm.DefaultLayoutDocument
            Get
                Return LayoutDocument
            End Get
        End Property

        Private ReadOnly Property CustomResult As CustomResult Implements IPlayerSupportForm.CustomResult
            Get
                Return m_CustomResult
            End Get
        End Property
    End Class

End Namespace
