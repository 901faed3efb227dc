Imports System.Windows.Forms

Namespace Shapes.Blocks
    ''' <summary>
    ''' Dialog asking which outgoing tag an incoming tag reads. The caller fills TagNames and reads
    ''' the chosen name from cbOutgoingTags.SelectedItem when the result is OK.
    ''' </summary>
    Public Class OutgoingTagSelection
        Inherits Form

        Public WithEvents cbOutgoingTags As ComboBox
        Friend WithEvents btnOk As Button
        Friend WithEvents btnCancel As Button
        Private lblOutgoingTags As Label

        Public Sub New()
            lblOutgoingTags = New Label() With {.Text = "Outgoing tag:", .AutoSize = True, .Location = New Point(12, 15)}
            cbOutgoingTags = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(100, 12), .Width = 200}
            btnOk = New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(144, 48)}
            btnCancel = New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(225, 48)}
            Me.Text = "Select Outgoing Tag"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.MinimizeBox = False
            Me.MaximizeBox = False
            Me.ShowInTaskbar = False
            Me.ClientSize = New Size(312, 83)
            Me.AcceptButton = btnOk
            Me.CancelButton = btnCancel
            Me.Controls.AddRange(New Control() {lblOutgoingTags, cbOutgoingTags, btnOk, btnCancel})
        End Sub

        ''' <summary>
        ''' Gets or sets the tag names offered; the first one is selected.
        ''' </summary>
        Public Property TagNames As List(Of String)
            Get
                Return cbOutgoingTags.Items.Cast(Of String)().ToList()
            End Get
            Set(value As List(Of String))
                cbOutgoingTags.Items.Clear()
                cbOutgoingTags.Items.AddRange(value.ToArray())
                If cbOutgoingTags.Items.Count > 0 Then cbOutgoingTags.SelectedIndex = 0
            End Set
        End Property

    End Class
End Namespace
