Namespace UIPlatforms.ShortStack
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class SetTreeNodeBaseValueForm
        Inherits Braretix.Network.Win.ObjectForm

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
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.MultiplePropertyEditor1 = New Braretix.Network.Win.MultiplePropertyEditor()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.Panel1.SuspendLayout()
            Me.SuspendLayout()
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(380, 13)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 2
            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOK.Location = New System.Drawing.Point(299, 13)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 1
            Me.btnOK.Text = "OK"
            Me.btnOK.UseVisualStyleBackColor = True
            '
            'MultiplePropertyEditor1
            '
            Me.MultiplePropertyEditor1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.MultiplePropertyEditor1.Location = New System.Drawing.Point(0, 0)
            Me.MultiplePropertyEditor1.Name = "MultiplePropertyEditor1"
            Me.MultiplePropertyEditor1.Padding = New System.Windows.Forms.Padding(5)
            Me.MultiplePropertyEditor1.PropertyNameVisible = False
            Me.MultiplePropertyEditor1.Size = New System.Drawing.Size(470, 42)
            Me.MultiplePropertyEditor1.TabIndex = 0
            '
            'Panel1
            '
            Me.Panel1.Controls.Add(Me.btnOK)
            Me.Panel1.Controls.Add(Me.btnCancel)
            Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.Panel1.Location = New System.Drawing.Point(0, 42)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(470, 46)
            Me.Panel1.TabIndex = 3
            '
            'SetTreeNodeBaseValueForm
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(470, 88)
            Me.Controls.Add(Me.MultiplePropertyEditor1)
            Me.Controls.Add(Me.Panel1)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(486, 126)
            Me.Name = "SetTreeNodeBaseValueForm"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Set Object Value"
            Me.Panel1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents MultiplePropertyEditor1 As Braretix.Network.Win.MultiplePropertyEditor
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
    End Class
End Namespace
