Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.Runtime

Namespace Forms

    ''' <summary>
    ''' The Help > About dialog: the product's logo, name, version and copyright.
    ''' </summary>
    Public Class AboutBox
        Inherits System.Windows.Forms.Form

        Public Sub New()
            Dim info = My.Application.Info
            Text = "About " & ApplicationInformation.ApplicationName
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(420, 220)

            Dim logo As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(120, 120), .SizeMode = PictureBoxSizeMode.Zoom, .Image = OdmInfo.CompanyLogo}
            Dim details As New Label With {.Location = New Point(144, 12), .Size = New Size(264, 150), .AutoSize = False}
            ' Version.ToString prints every defined component, so a version of 2.1 with build and
            ' revision numbers shows all four parts.
            details.Text = String.Join(Environment.NewLine, {OdmInfo.ProductName, "Version " & info.Version.ToString(), info.Copyright, OdmInfo.CompanyName})
            Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(333, 185), .Size = New Size(75, 23)}
            Controls.AddRange(New Control() {logo, details, okButton})
            ' The same button serves as accept and cancel button, so both Enter and Esc close the
            ' dialog with DialogResult.OK.
            AcceptButton = okButton
            CancelButton = okButton
        End Sub

    End Class

End Namespace
