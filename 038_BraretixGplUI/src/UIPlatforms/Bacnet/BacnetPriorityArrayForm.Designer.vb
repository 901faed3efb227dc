Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetPriorityArrayForm
        Inherits Braretix.Network.Win.ObjectForm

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
            Me.btnCabcel = New System.Windows.Forms.Button()
            Me.btnWrite = New System.Windows.Forms.Button()
            Me.pnbase = New System.Windows.Forms.Panel()
            Me.pnlButtons = New System.Windows.Forms.Panel()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnRead = New System.Windows.Forms.Button()
            Me.pnlDynamicUI = New System.Windows.Forms.Panel()
            Me.pnbase.SuspendLayout()
            Me.pnlButtons.SuspendLayout()
            Me.SuspendLayout()
            '
            'btnCabcel
            '
            Me.btnCabcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCabcel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCabcel.Location = New System.Drawing.Point(212, 12)
            Me.btnCabcel.Name = "btnCabcel"
            Me.btnCabcel.Size = New System.Drawing.Size(75, 23)
            Me.btnCabcel.TabIndex = 2
            Me.btnCabcel.Text = "Cancel"
            Me.btnCabcel.UseVisualStyleBackColor = True
            '
            'btnWrite
            '
            Me.btnWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnWrite.Location = New System.Drawing.Point(12, 12)
            Me.btnWrite.Name = "btnWrite"
            Me.btnWrite.Size = New System.Drawing.Size(75, 23)
            Me.btnWrite.TabIndex = 1
            Me.btnWrite.Text = "Apply"
            Me.btnWrite.UseVisualStyleBackColor = True
            '
            'pnbase
            '
            Me.pnbase.Controls.Add(Me.pnlDynamicUI)
            Me.pnbase.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnbase.Location = New System.Drawing.Point(0, 0)
            Me.pnbase.Name = "pnbase"
            Me.pnbase.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
            Me.pnbase.Size = New System.Drawing.Size(299, 272)
            Me.pnbase.TabIndex = 3
            '
            'pnlButtons
            '
            Me.pnlButtons.Controls.Add(Me.btnOK)
            Me.pnlButtons.Controls.Add(Me.btnCabcel)
            Me.pnlButtons.Controls.Add(Me.btnRead)
            Me.pnlButtons.Controls.Add(Me.btnWrite)
            Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.pnlButtons.Location = New System.Drawing.Point(0, 225)
            Me.pnlButtons.Name = "pnlButtons"
            Me.pnlButtons.Size = New System.Drawing.Size(299, 47)
            Me.pnlButtons.TabIndex = 4
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOK.Location = New System.Drawing.Point(131, 12)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 3
            Me.btnOK.Text = "OK"
            Me.btnOK.UseVisualStyleBackColor = True
            '
            'btnRead
            '
            Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnRead.Location = New System.Drawing.Point(93, 12)
            Me.btnRead.Name = "btnRead"
            Me.btnRead.Size = New System.Drawing.Size(24, 23)
            Me.btnRead.TabIndex = 1
            Me.btnRead.UseVisualStyleBackColor = True
            '
            'pnlDynamicUI
            '
            Me.pnlDynamicUI.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlDynamicUI.Location = New System.Drawing.Point(5, 0)
            Me.pnlDynamicUI.Name = "pnlDynamicUI"
            Me.pnlDynamicUI.Size = New System.Drawing.Size(294, 272)
            Me.pnlDynamicUI.TabIndex = 0
            '
            'BacnetPriorityArrayForm
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnCabcel
            Me.ClientSize = New System.Drawing.Size(299, 272)
            Me.Controls.Add(Me.pnlButtons)
            Me.Controls.Add(Me.pnbase)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(315, 311)
            Me.Name = "BacnetPriorityArrayForm"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Set Object Value"
            Me.pnbase.ResumeLayout(False)
            Me.pnlButtons.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents btnCabcel As System.Windows.Forms.Button
        Friend WithEvents btnWrite As System.Windows.Forms.Button
        Friend WithEvents pnbase As System.Windows.Forms.Panel
        Friend WithEvents pnlButtons As System.Windows.Forms.Panel
        Friend WithEvents btnRead As Windows.Forms.Button
    Friend WithEvents btnOK As Windows.Forms.Button
    Friend WithEvents pnlDynamicUI As Windows.Forms.Panel
End Class
End Namespace
