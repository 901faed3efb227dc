' Shows a read-only summary of a toolbox in a resizable dialog. The constructor lays out a
' multiline text box and an OK button, and Load fills the text box from Toolbox, so Toolbox must
' be set before the dialog is shown.
Imports Braretix.Gpl.Model.Toolboxes

Namespace Panes

    ''' <summary>
    ''' Shows the information of a toolbox library: name, description, file, version and groups.
    ''' Toolbox must be set before the dialog is shown.
    ''' </summary>
    Public Class ToolboxProperties
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Anchored on all four sides, the text box grows and shrinks with the form, while the OK
        ''' button stays at the bottom right.
        ''' </summary>
        Private ReadOnly m_Details As New TextBox With {.Location = New Point(12, 12), .Size = New Size(400, 200), .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}

        Public Property Toolbox As Toolbox

        Public Sub New()
            Text = "Toolbox Properties"
            StartPosition = FormStartPosition.CenterParent
            ShowInTaskbar = False
            MinimizeBox = False
            MaximizeBox = False
            ClientSize = New Size(424, 256)
            Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(337, 221), .Size = New Size(75, 23), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
            Controls.AddRange(New Control() {m_Details, okButton})
            ' Enter and Esc both close the dialog through the one OK button.
            AcceptButton = okButton
            CancelButton = okButton
        End Sub

        Private Sub ToolboxProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            ' One line per field: a Nothing file version gives an empty "Version: " line, and for
            ' groups only the count is shown, not their names.
            m_Details.Lines = New String() {
                "Name: " & Toolbox.Name,
                "Description: " & Toolbox.Description,
                "File: " & Toolbox.FileName,
                "Version: " & If(Toolbox.FileVersion Is Nothing, String.Empty, Toolbox.FileVersion.ToString()),
                "Groups: " & Toolbox.Groups.Count}
        End Sub

    End Class

End Namespace
