Namespace Lon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultipleQuestion
    Inherits System.Windows.Forms.Form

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
        Me.LabelMessage = New System.Windows.Forms.Label
        Me.ButtonYes = New System.Windows.Forms.Button
        Me.ButtonYesToAll = New System.Windows.Forms.Button
        Me.ButtonNo = New System.Windows.Forms.Button
        Me.ButtonNoToAll = New System.Windows.Forms.Button
        Me.LabelQuestion = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LabelMessage
        '
        Me.LabelMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelMessage.Location = New System.Drawing.Point(27, 28)
        Me.LabelMessage.Name = "LabelMessage"
        Me.LabelMessage.Size = New System.Drawing.Size(389, 38)
        Me.LabelMessage.TabIndex = 1
        Me.LabelMessage.Text = "LabelMessage"
        '
        'ButtonYes
        '
        Me.ButtonYes.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonYes.Location = New System.Drawing.Point(32, 103)
        Me.ButtonYes.Name = "ButtonYes"
        Me.ButtonYes.Size = New System.Drawing.Size(86, 23)
        Me.ButtonYes.TabIndex = 2
        Me.ButtonYes.Text = "&Yes"
        Me.ButtonYes.UseVisualStyleBackColor = True
        '
        'ButtonYesToAll
        '
        Me.ButtonYesToAll.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonYesToAll.Location = New System.Drawing.Point(124, 103)
        Me.ButtonYesToAll.Name = "ButtonYesToAll"
        Me.ButtonYesToAll.Size = New System.Drawing.Size(86, 23)
        Me.ButtonYesToAll.TabIndex = 3
        Me.ButtonYesToAll.Text = "Yes to &All"
        Me.ButtonYesToAll.UseVisualStyleBackColor = True
        '
        'ButtonNo
        '
        Me.ButtonNo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonNo.Location = New System.Drawing.Point(216, 103)
        Me.ButtonNo.Name = "ButtonNo"
        Me.ButtonNo.Size = New System.Drawing.Size(86, 23)
        Me.ButtonNo.TabIndex = 4
        Me.ButtonNo.Text = "&No"
        Me.ButtonNo.UseVisualStyleBackColor = True
        '
        'ButtonNoToAll
        '
        Me.ButtonNoToAll.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonNoToAll.Location = New System.Drawing.Point(308, 103)
        Me.ButtonNoToAll.Name = "ButtonNoToAll"
        Me.ButtonNoToAll.Size = New System.Drawing.Size(86, 23)
        Me.ButtonNoToAll.TabIndex = 5
        Me.ButtonNoToAll.Text = "No to A&ll"
        Me.ButtonNoToAll.UseVisualStyleBackColor = True
        '
        'LabelQuestion
        '
        Me.LabelQuestion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelQuestion.AutoSize = True
        Me.LabelQuestion.Location = New System.Drawing.Point(27, 66)
        Me.LabelQuestion.Name = "LabelQuestion"
        Me.LabelQuestion.Size = New System.Drawing.Size(75, 13)
        Me.LabelQuestion.TabIndex = 6
        Me.LabelQuestion.Text = "LabelQuestion"
        '
        'MultipleQuestion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(430, 138)
        Me.Controls.Add(Me.LabelQuestion)
        Me.Controls.Add(Me.ButtonNoToAll)
        Me.Controls.Add(Me.ButtonNo)
        Me.Controls.Add(Me.ButtonYesToAll)
        Me.Controls.Add(Me.ButtonYes)
        Me.Controls.Add(Me.LabelMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 170)
        Me.Name = "MultipleQuestion"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MultipleQuestion"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelMessage As System.Windows.Forms.Label
    Friend WithEvents ButtonYes As System.Windows.Forms.Button
    Friend WithEvents ButtonYesToAll As System.Windows.Forms.Button
    Friend WithEvents ButtonNo As System.Windows.Forms.Button
    Friend WithEvents ButtonNoToAll As System.Windows.Forms.Button
    Friend WithEvents LabelQuestion As System.Windows.Forms.Label
End Class
End Namespace
