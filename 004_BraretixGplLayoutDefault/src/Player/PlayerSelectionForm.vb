' Modal picker that lets a user choose which layout document to open in the player, or switch to
' the full program instead. The caller fills the combo box with SetLayouts, shows the form through
' IPlayerSupportForm.DisplayDialog, and then reads CustomResult and DefaultLayoutDocument to learn
' which path was taken. Password-protected layouts go through a nested PlayerValidationForm before
' they are accepted, and the program path requires the project password through ProjectManager.
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Collections
Imports System.Windows.Forms

Namespace Player

    Public Class PlayerSelectionForm
        Inherits Form
        Implements IPlayerSupportForm

        ''' <summary>
        ''' Stays None on cancel; the two OK paths set it to OpenPlayer or OpenProgram, so the
        ''' caller can tell them apart even though both return DialogResult.OK.
        ''' </summary>
        Private m_CustomResult As CustomResult = CustomResult.None

        Public Property LayoutDocument As Documents.DefaultLayoutDocument

        Public Property ProjectManager As ProjectManager


        Private Function DisplayDialog(ByVal owner As IWin32Window) As DialogResult Implements IPlayerSupportForm.DisplayDialog
            Return ShowDialog(owner)
        End Function

        Public Sub SetLayouts(ByVal layoutDocuments As IEnumerable(Of Documents.DefaultLayoutDocument))
            For Each d In layoutDocuments
                cbLayouts.Items.Add(New DefaultLayoutDocumentItem(d))
            Next d

            ' Selects the first entry so the OK handler has an item to cast; an empty sequence
            ' leaves no index 0, and this assignment throws.
            cbLayouts.SelectedIndex = 0
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
            ' A protected layout must pass the nested validation dialog first; that dialog's
            ' program button is hidden, so it can only accept or cancel the password, and
            ' cancelling keeps this picker open.
            If DirectCast(cbLayouts.SelectedItem, DefaultLayoutDocumentItem).Document.PasswordProtected Then
                Using pfd As New PlayerValidationForm()
                    pfd.ShowOpenProgam = False
                    pfd.LayoutDocument = DirectCast(cbLayouts.SelectedItem, DefaultLayoutDocumentItem).Document
                    If pfd.ShowDialog(Me) = System.Windows.Forms.DialogResult.Cancel Then
                        cbLayouts.Focus()
                        Exit Sub
                    End If
                End Using
            End If

            ' Reached either for an unprotected layout or after its password was accepted.
            LayoutDocument = DirectCast(cbLayouts.SelectedItem, DefaultLayoutDocumentItem).Document
            m_CustomResult = CustomResult.OpenPlayer
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End Sub

        Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        End Sub

        Private Sub ButtonProgram_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonProgram.Click
            ' If no ProjectManager was supplied or verification fails, the form stays open and its
            ' result is unchanged.
            If ProjectManager IsNot Nothing AndAlso
               ProjectManager.Application.VerifyProjectPassword(Me, ProjectManager) Then
                m_CustomResult = CustomResult.OpenProgram
                DialogResult = Windows.Forms.DialogResult.OK
                Close()
            End If
        End Sub

        Private Sub PlayerSelectionForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ButtonProgram.Text = String.Format("Open {0}", ApplicationInformation.ApplicationName)
        End Sub

        ''' <summary>
        ''' Wraps a document so the combo box lists it by Name through ToString.
        ''' </summary>
        Private Class DefaultLayoutDocumentItem

            Public Property Document As Documents.DefaultLayoutDocument

            Public Sub New(ByVal document As Documents.DefaultLayoutDocument)
                Me.Document = document
            End Sub

            Public Overrides Function ToString() As String
                Return Document.Name
            End Function
        End Class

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
