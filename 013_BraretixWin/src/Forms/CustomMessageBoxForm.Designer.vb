Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomMessageBoxForm
    Inherits ScalableForm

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
        Me.btnAnswer2 = New System.Windows.Forms.Button()
        Me.btnAnswer3 = New System.Windows.Forms.Button()
        Me.btnAnswer1 = New System.Windows.Forms.Button()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.pnlButtonPadLeft = New System.Windows.Forms.Panel()
        Me.pnlAnswer1 = New System.Windows.Forms.Panel()
        Me.pnlAnswer2 = New System.Windows.Forms.Panel()
        Me.pnlAnswer3 = New System.Windows.Forms.Panel()
        Me.pnlButtonPadRight = New System.Windows.Forms.Panel()
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.pnlMessage = New System.Windows.Forms.Panel()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.pnlMessagePLaceHolder = New System.Windows.Forms.Panel()
        Me.pnlIcon = New System.Windows.Forms.Panel()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.pnlButtons.SuspendLayout()
        Me.pnlAnswer1.SuspendLayout()
        Me.pnlAnswer2.SuspendLayout()
        Me.pnlAnswer3.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTop.SuspendLayout()
        Me.pnlMessagePLaceHolder.SuspendLayout()
        Me.pnlIcon.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAnswer2
        '
        Me.btnAnswer2.AutoSize = True
        Me.btnAnswer2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnswer2.Location = New System.Drawing.Point(5, 0)
        Me.btnAnswer2.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAnswer2.Name = "btnAnswer2"
        Me.btnAnswer2.Size = New System.Drawing.Size(86, 27)
        Me.btnAnswer2.TabIndex = 2
        Me.btnAnswer2.Text = "Answer2"
        Me.btnAnswer2.UseVisualStyleBackColor = True
        '
        'btnAnswer3
        '
        Me.btnAnswer3.AutoSize = True
        Me.btnAnswer3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnswer3.Location = New System.Drawing.Point(5, 0)
        Me.btnAnswer3.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAnswer3.Name = "btnAnswer3"
        Me.btnAnswer3.Size = New System.Drawing.Size(86, 27)
        Me.btnAnswer3.TabIndex = 3
        Me.btnAnswer3.Text = "Answer3"
        Me.btnAnswer3.UseVisualStyleBackColor = True
        '
        'btnAnswer1
        '
        Me.btnAnswer1.AutoSize = True
        Me.btnAnswer1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnswer1.Location = New System.Drawing.Point(5, 0)
        Me.btnAnswer1.Name = "btnAnswer1"
        Me.btnAnswer1.Size = New System.Drawing.Size(86, 27)
        Me.btnAnswer1.TabIndex = 1
        Me.btnAnswer1.Text = "Answer1"
        Me.btnAnswer1.UseVisualStyleBackColor = True
        '
        'pnlButtons
        '
        Me.pnlButtons.AutoSize = True
        Me.pnlButtons.Controls.Add(Me.pnlButtonPadLeft)
        Me.pnlButtons.Controls.Add(Me.pnlAnswer1)
        Me.pnlButtons.Controls.Add(Me.pnlAnswer2)
        Me.pnlButtons.Controls.Add(Me.pnlAnswer3)
        Me.pnlButtons.Controls.Add(Me.pnlButtonPadRight)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlButtons.Location = New System.Drawing.Point(0, 65)
        Me.pnlButtons.MinimumSize = New System.Drawing.Size(0, 27)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(318, 27)
        Me.pnlButtons.TabIndex = 0
        '
        'pnlButtonPadLeft
        '
        Me.pnlButtonPadLeft.BackColor = System.Drawing.SystemColors.Control
        Me.pnlButtonPadLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlButtonPadLeft.Location = New System.Drawing.Point(1, 0)
        Me.pnlButtonPadLeft.MinimumSize = New System.Drawing.Size(13, 0)
        Me.pnlButtonPadLeft.Name = "pnlButtonPadLeft"
        Me.pnlButtonPadLeft.Size = New System.Drawing.Size(13, 27)
        Me.pnlButtonPadLeft.TabIndex = 0
        '
        'pnlAnswer1
        '
        Me.pnlAnswer1.AutoSize = True
        Me.pnlAnswer1.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAnswer1.Controls.Add(Me.btnAnswer1)
        Me.pnlAnswer1.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlAnswer1.Location = New System.Drawing.Point(14, 0)
        Me.pnlAnswer1.Name = "pnlAnswer1"
        Me.pnlAnswer1.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.pnlAnswer1.Size = New System.Drawing.Size(99, 27)
        Me.pnlAnswer1.TabIndex = 0
        '
        'pnlAnswer2
        '
        Me.pnlAnswer2.AutoSize = True
        Me.pnlAnswer2.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAnswer2.Controls.Add(Me.btnAnswer2)
        Me.pnlAnswer2.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlAnswer2.Location = New System.Drawing.Point(113, 0)
        Me.pnlAnswer2.Name = "pnlAnswer2"
        Me.pnlAnswer2.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.pnlAnswer2.Size = New System.Drawing.Size(96, 27)
        Me.pnlAnswer2.TabIndex = 0
        '
        'pnlAnswer3
        '
        Me.pnlAnswer3.AutoSize = True
        Me.pnlAnswer3.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAnswer3.Controls.Add(Me.btnAnswer3)
        Me.pnlAnswer3.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlAnswer3.Location = New System.Drawing.Point(209, 0)
        Me.pnlAnswer3.Name = "pnlAnswer3"
        Me.pnlAnswer3.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.pnlAnswer3.Size = New System.Drawing.Size(96, 27)
        Me.pnlAnswer3.TabIndex = 0
        '
        'pnlButtonPadRight
        '
        Me.pnlButtonPadRight.BackColor = System.Drawing.SystemColors.Control
        Me.pnlButtonPadRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlButtonPadRight.Location = New System.Drawing.Point(305, 0)
        Me.pnlButtonPadRight.MinimumSize = New System.Drawing.Size(13, 0)
        Me.pnlButtonPadRight.Name = "pnlButtonPadRight"
        Me.pnlButtonPadRight.Size = New System.Drawing.Size(13, 27)
        Me.pnlButtonPadRight.TabIndex = 0
        '
        'pbIcon
        '
        Me.pbIcon.Location = New System.Drawing.Point(21, 18)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbIcon.TabIndex = 0
        Me.pbIcon.TabStop = False
        '
        'pnlMessage
        '
        Me.pnlMessage.AutoSize = True
        Me.pnlMessage.Location = New System.Drawing.Point(9, 25)
        Me.pnlMessage.Margin = New System.Windows.Forms.Padding(0, 0, 10, 16)
        Me.pnlMessage.Name = "pnlMessage"
        Me.pnlMessage.Size = New System.Drawing.Size(65, 16)
        Me.pnlMessage.TabIndex = 0
        '
        'pnlTop
        '
        Me.pnlTop.AutoSize = True
        Me.pnlTop.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlTop.Controls.Add(Me.pnlMessagePLaceHolder)
        Me.pnlTop.Controls.Add(Me.pnlIcon)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.MinimumSize = New System.Drawing.Size(0, 65)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(318, 65)
        Me.pnlTop.TabIndex = 0
        '
        'pnlMessagePLaceHolder
        '
        Me.pnlMessagePLaceHolder.AutoSize = True
        Me.pnlMessagePLaceHolder.Controls.Add(Me.pnlMessage)
        Me.pnlMessagePLaceHolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMessagePLaceHolder.Location = New System.Drawing.Point(54, 0)
        Me.pnlMessagePLaceHolder.Name = "pnlMessagePLaceHolder"
        Me.pnlMessagePLaceHolder.Size = New System.Drawing.Size(264, 65)
        Me.pnlMessagePLaceHolder.TabIndex = 0
        '
        'pnlIcon
        '
        Me.pnlIcon.Controls.Add(Me.pbIcon)
        Me.pnlIcon.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlIcon.Location = New System.Drawing.Point(0, 0)
        Me.pnlIcon.Name = "pnlIcon"
        Me.pnlIcon.Size = New System.Drawing.Size(54, 65)
        Me.pnlIcon.TabIndex = 0
        '
        'pnlFooter
        '
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFooter.Location = New System.Drawing.Point(0, 92)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(318, 10)
        Me.pnlFooter.TabIndex = 1
        '
        'CustomMessageBoxForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(318, 106)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(334, 145)
        Me.Name = "CustomMessageBoxForm"
        Me.ShowIcon = False
        Me.Text = "Title"
        Me.pnlButtons.ResumeLayout(False)
        Me.pnlButtons.PerformLayout()
        Me.pnlAnswer1.ResumeLayout(False)
        Me.pnlAnswer1.PerformLayout()
        Me.pnlAnswer2.ResumeLayout(False)
        Me.pnlAnswer2.PerformLayout()
        Me.pnlAnswer3.ResumeLayout(False)
        Me.pnlAnswer3.PerformLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.pnlMessagePLaceHolder.ResumeLayout(False)
        Me.pnlMessagePLaceHolder.PerformLayout()
        Me.pnlIcon.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAnswer2 As Button
    Friend WithEvents btnAnswer3 As Button
    Friend WithEvents btnAnswer1 As Button
    Friend WithEvents pbIcon As PictureBox
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents pnlMessage As Panel
    Friend WithEvents pnlTop As Panel
    Friend WithEvents pnlIcon As Panel
    Friend WithEvents pnlAnswer1 As Panel
    Friend WithEvents pnlAnswer2 As Panel
    Friend WithEvents pnlAnswer3 As Panel
    Friend WithEvents pnlMessagePLaceHolder As Panel
    Friend WithEvents pnlButtonPadRight As Panel
    Friend WithEvents pnlButtonPadLeft As Panel
    Friend WithEvents pnlFooter As Panel
End Class
End Namespace
