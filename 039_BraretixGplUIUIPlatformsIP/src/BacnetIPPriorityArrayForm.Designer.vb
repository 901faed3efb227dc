<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetIPPriorityArrayForm
  Inherits Network.Win.ObjectForm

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
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.btnRead = New System.Windows.Forms.Button()
    Me.pnlBase = New System.Windows.Forms.Panel()
    Me.pnlButtons = New System.Windows.Forms.Panel()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.btnWrite = New System.Windows.Forms.Button()
    Me.pnlDynamicUI = New System.Windows.Forms.Panel()
    Me.pnlBase.SuspendLayout()
    Me.pnlButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(248, 12)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.TabIndex = 2
    Me.btnCancel.Text = "Cancel"
    Me.btnCancel.UseVisualStyleBackColor = True
    '
    'btnRead
    '
    Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnRead.Location = New System.Drawing.Point(93, 12)
    Me.btnRead.Name = "btnRead"
    Me.btnRead.Size = New System.Drawing.Size(25, 23)
    Me.btnRead.TabIndex = 1
    Me.btnRead.UseVisualStyleBackColor = True
    '
    'pnlBase
    '
    Me.pnlBase.Controls.Add(Me.pnlDynamicUI)
    Me.pnlBase.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlBase.Location = New System.Drawing.Point(0, 0)
    Me.pnlBase.Name = "pnlBase"
    Me.pnlBase.Size = New System.Drawing.Size(335, 393)
    Me.pnlBase.TabIndex = 3
    '
    'pnlButtons
    '
    Me.pnlButtons.Controls.Add(Me.btnOK)
    Me.pnlButtons.Controls.Add(Me.btnWrite)
    Me.pnlButtons.Controls.Add(Me.btnCancel)
    Me.pnlButtons.Controls.Add(Me.btnRead)
    Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnlButtons.Location = New System.Drawing.Point(0, 346)
    Me.pnlButtons.Name = "pnlButtons"
    Me.pnlButtons.Size = New System.Drawing.Size(335, 47)
    Me.pnlButtons.TabIndex = 4
    '
    'btnOK
    '
    Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOK.Location = New System.Drawing.Point(167, 12)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(75, 23)
    Me.btnOK.TabIndex = 4
    Me.btnOK.Text = "OK"
    Me.btnOK.UseVisualStyleBackColor = True
    '
    'btnWrite
    '
    Me.btnWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnWrite.Location = New System.Drawing.Point(12, 12)
    Me.btnWrite.Name = "btnWrite"
    Me.btnWrite.Size = New System.Drawing.Size(75, 23)
    Me.btnWrite.TabIndex = 3
    Me.btnWrite.Text = "Apply"
    Me.btnWrite.UseVisualStyleBackColor = True
    '
    'pnlDynamicUI
    '
    Me.pnlDynamicUI.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlDynamicUI.Location = New System.Drawing.Point(0, 0)
    Me.pnlDynamicUI.Name = "pnlDynamicUI"
    Me.pnlDynamicUI.Size = New System.Drawing.Size(335, 393)
    Me.pnlDynamicUI.TabIndex = 0
    '
    'BacnetIPPriorityArrayForm
    '
    Me.AcceptButton = Me.btnOK
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(335, 393)
    Me.Controls.Add(Me.pnlButtons)
    Me.Controls.Add(Me.pnlBase)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(315, 311)
    Me.Name = "BacnetIPPriorityArrayForm"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Set Object Value"
    Me.pnlBase.ResumeLayout(False)
    Me.pnlButtons.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents btnRead As System.Windows.Forms.Button
  Friend WithEvents pnlBase As System.Windows.Forms.Panel
  Friend WithEvents pnlButtons As System.Windows.Forms.Panel
  Friend WithEvents btnWrite As System.Windows.Forms.Button
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents pnlDynamicUI As System.Windows.Forms.Panel
End Class
