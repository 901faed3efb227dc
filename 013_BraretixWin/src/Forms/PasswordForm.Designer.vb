Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PasswordForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelPasswordNew As System.Windows.Forms.Label
    Friend WithEvents TextBoxPasswordNew As System.Windows.Forms.TextBox
    Friend WithEvents LabelPasswordConfirm As System.Windows.Forms.Label
    Friend WithEvents TextBoxPasswordConfirm As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelContext As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.LabelPasswordNew = New System.Windows.Forms.Label
		Me.TextBoxPasswordNew = New System.Windows.Forms.TextBox
		Me.LabelPasswordConfirm = New System.Windows.Forms.Label
		Me.TextBoxPasswordConfirm = New System.Windows.Forms.TextBox
		Me.ButtonOK = New System.Windows.Forms.Button
		Me.ButtonCancel = New System.Windows.Forms.Button
		Me.LabelContext = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'LabelPasswordNew
		'
		Me.LabelPasswordNew.AutoSize = True
		Me.LabelPasswordNew.Location = New System.Drawing.Point(12, 23)
		Me.LabelPasswordNew.Name = "LabelPasswordNew"
		Me.LabelPasswordNew.Size = New System.Drawing.Size(80, 13)
		Me.LabelPasswordNew.TabIndex = 0
		Me.LabelPasswordNew.Text = "New password:"
		'
		'TextBoxPasswordNew
		'
		Me.TextBoxPasswordNew.Location = New System.Drawing.Point(111, 20)
		Me.TextBoxPasswordNew.Name = "TextBoxPasswordNew"
		Me.TextBoxPasswordNew.Size = New System.Drawing.Size(200, 20)
		Me.TextBoxPasswordNew.TabIndex = 1
		Me.TextBoxPasswordNew.UseSystemPasswordChar = True
		'
		'LabelPasswordConfirm
		'
		Me.LabelPasswordConfirm.AutoSize = True
		Me.LabelPasswordConfirm.Location = New System.Drawing.Point(12, 49)
		Me.LabelPasswordConfirm.Name = "LabelPasswordConfirm"
		Me.LabelPasswordConfirm.Size = New System.Drawing.Size(93, 13)
		Me.LabelPasswordConfirm.TabIndex = 2
		Me.LabelPasswordConfirm.Text = "Confirm password:"
		'
		'TextBoxPasswordConfirm
		'
		Me.TextBoxPasswordConfirm.Location = New System.Drawing.Point(111, 46)
		Me.TextBoxPasswordConfirm.Name = "TextBoxPasswordConfirm"
		Me.TextBoxPasswordConfirm.Size = New System.Drawing.Size(200, 20)
		Me.TextBoxPasswordConfirm.TabIndex = 3
		Me.TextBoxPasswordConfirm.UseSystemPasswordChar = True
		'
		'ButtonOK
		'
		Me.ButtonOK.Location = New System.Drawing.Point(144, 126)
		Me.ButtonOK.Name = "ButtonOK"
		Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
		Me.ButtonOK.TabIndex = 4
		Me.ButtonOK.Text = "OK"
		Me.ButtonOK.UseVisualStyleBackColor = True
		'
		'ButtonCancel
		'
		Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonCancel.Location = New System.Drawing.Point(236, 126)
		Me.ButtonCancel.Name = "ButtonCancel"
		Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
		Me.ButtonCancel.TabIndex = 5
		Me.ButtonCancel.Text = "Cancel"
		Me.ButtonCancel.UseVisualStyleBackColor = True
		'
		'LabelContext
		'
		Me.LabelContext.Location = New System.Drawing.Point(12, 77)
		Me.LabelContext.Name = "LabelContext"
		Me.LabelContext.Size = New System.Drawing.Size(299, 40)
		Me.LabelContext.TabIndex = 6
		Me.LabelContext.Text = "Placeholder to write contextual info for this password." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "By default this text will be empty." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You can write" & _
			" up to 3 lines."
		Me.LabelContext.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'PasswordForm
		'
		Me.AcceptButton = Me.ButtonOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.ButtonCancel
		Me.ClientSize = New System.Drawing.Size(329, 161)
		Me.ControlBox = False
		Me.Controls.Add(Me.LabelContext)
		Me.Controls.Add(Me.ButtonCancel)
		Me.Controls.Add(Me.ButtonOK)
		Me.Controls.Add(Me.TextBoxPasswordConfirm)
		Me.Controls.Add(Me.LabelPasswordConfirm)
		Me.Controls.Add(Me.TextBoxPasswordNew)
		Me.Controls.Add(Me.LabelPasswordNew)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "PasswordForm"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Protect"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
End Namespace
