' Shows a drop-down of the integers supplied through Values and preselects the first one. When the
' user confirms with OK, the chosen number is returned through Value. Cancel closes the dialog
' with a Cancel result.
Imports System.Windows.Forms


Namespace UIPlatforms.Common
    Public Class InputDialog
        Public ReadOnly Property Value As Integer
            Get
                ' With no selection, converting Nothing gives 0, so callers should check for an OK
                ' result before reading this.
                Return CType(cboValues.SelectedItem, Integer)
            End Get
        End Property
        Public Property Values As Integer()
        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InputDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' Values must be assigned before the form loads. With an empty array the list stays
            ' empty and nothing is preselected, which IsDataValid then rejects.
            If Me.Values.Length > 0 Then
                For i = 0 To Me.Values.Length - 1
                    cboValues.Items.Add(Me.Values(i))
                Next
                cboValues.SelectedIndex = 0
            End If

        End Sub

        Private Sub InputDialog_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
            cboValues.Focus()
        End Sub

        Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonOK.Click
            If IsDataValid() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End Sub

        Private Function IsDataValid() As Boolean

            ' The error provider marks the combo box, and the dialog stays open until a value is
            ' chosen.
            If cboValues.SelectedIndex < 0 Then
                SetError("No value is selected.")
                Return False
            End If

            Return True
        End Function

        Private Sub SetError(ByVal value As String)
            epDataValue.SetError(Me.cboValues, value)
        End Sub

        Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonCancel.Click
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub


    End Class
End Namespace
