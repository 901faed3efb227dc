Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageBoxYesNoCustom
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.No_Button = New System.Windows.Forms.Button()
        Me.Custom_Button = New System.Windows.Forms.Button()
        Me.Yes_Button = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblQuestion = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'No_Button
        '
        Me.No_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.No_Button.Location = New System.Drawing.Point(275, 10)
        Me.No_Button.Name = "No_Button"
        Me.No_Button.Size = New System.Drawing.Size(86, 27)
        Me.No_Button.TabIndex = 1
        Me.No_Button.Text = "&No"
        Me.No_Button.UseVisualStyleBackColor = True
        '
        'Custom_Button
        '
        Me.Custom_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Custom_Button.Location = New System.Drawing.Point(367, 10)
        Me.Custom_Button.Name = "Custom_Button"
        Me.Custom_Button.Size = New System.Drawing.Size(86, 27)
        Me.Custom_Button.TabIndex = 2
        Me.Custom_Button.Text = "&Ignore"
        Me.Custom_Button.UseVisualStyleBackColor = True
        '
        'Yes_Button
        '
        Me.Yes_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Yes_Button.Location = New System.Drawing.Point(183, 10)
        Me.Yes_Button.Name = "Yes_Button"
        Me.Yes_Button.Size = New System.Drawing.Size(86, 27)
        Me.Yes_Button.TabIndex = 0
        Me.Yes_Button.Text = "&Yes"
        Me.Yes_Button.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Yes_Button)
        Me.Panel1.Controls.Add(Me.No_Button)
        Me.Panel1.Controls.Add(Me.Custom_Button)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 67)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(465, 49)
        Me.Panel1.TabIndex = 1
        '
        'pbIcon
        '
        Me.pbIcon.Location = New System.Drawing.Point(12, 12)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(48, 48)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbIcon.TabIndex = 3
        Me.pbIcon.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.AutoSize = True
        Me.Panel2.Controls.Add(Me.lblQuestion)
        Me.Panel2.Location = New System.Drawing.Point(66, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(387, 48)
        Me.Panel2.TabIndex = 0
        '
        'lblQuestion
        '
        Me.lblQuestion.AutoSize = True
        Me.lblQuestion.Location = New System.Drawing.Point(3, 14)
        Me.lblQuestion.MaximumSize = New System.Drawing.Size(387, 0)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(49, 13)
        Me.lblQuestion.TabIndex = 0
        Me.lblQuestion.Text = "Question"
        '
        'MessageBoxYesNoCustom
        '
        Me.AcceptButton = Me.Yes_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.No_Button
        Me.ClientSize = New System.Drawing.Size(465, 116)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.pbIcon)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MessageBoxYesNoCustom"
        Me.ShowIcon = False
        Me.Text = "MessageBox Yes/No/Custom Title"
        Me.Panel1.ResumeLayout(False)
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents No_Button As System.Windows.Forms.Button
    Friend WithEvents Custom_Button As System.Windows.Forms.Button
    Friend WithEvents Yes_Button As System.Windows.Forms.Button
    Friend WithEvents pbIcon As PictureBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents lblQuestion As Label
End Class
End Namespace
