Namespace UIPlatforms.Common
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class InputDialog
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
            Me.components = New System.ComponentModel.Container()
            Me.buttonOK = New System.Windows.Forms.Button()
            Me.buttonCancel = New System.Windows.Forms.Button()
            Me.lblInput = New System.Windows.Forms.Label()
            Me.epDataValue = New System.Windows.Forms.ErrorProvider(Me.components)
            Me.cboValues = New System.Windows.Forms.ComboBox()
            CType(Me.epDataValue, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'buttonOK
            '
            Me.buttonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.buttonOK.Location = New System.Drawing.Point(251, 93)
            Me.buttonOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
            Me.buttonOK.Name = "OK_Button"
            Me.buttonOK.Size = New System.Drawing.Size(89, 28)
            Me.buttonOK.TabIndex = 2
            Me.buttonOK.Text = "OK"
            '
            'buttonCancel
            '
            Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.buttonCancel.Location = New System.Drawing.Point(350, 93)
            Me.buttonCancel.Margin = New System.Windows.Forms.Padding(4, 4, 0, 4)
            Me.buttonCancel.Name = "Cancel_Button"
            Me.buttonCancel.Size = New System.Drawing.Size(89, 28)
            Me.buttonCancel.TabIndex = 3
            Me.buttonCancel.Text = "Cancel"
            '
            'lblInput
            '
            Me.lblInput.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblInput.AutoSize = True
            Me.lblInput.Location = New System.Drawing.Point(8, 18)
            Me.lblInput.Margin = New System.Windows.Forms.Padding(0, 0, 4, 7)
            Me.lblInput.MaximumSize = New System.Drawing.Size(453, 0)
            Me.lblInput.Name = "lblInput"
            Me.lblInput.Size = New System.Drawing.Size(139, 17)
            Me.lblInput.TabIndex = 1
            Me.lblInput.Text = "Select Start Number:"
            '
            'epDataValue
            '
            Me.epDataValue.ContainerControl = Me
            '
            'cboValues
            '
            Me.cboValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cboValues.FormattingEnabled = True
            Me.cboValues.Location = New System.Drawing.Point(11, 45)
            Me.cboValues.Name = "ComboBox1"
            Me.cboValues.Size = New System.Drawing.Size(428, 24)
            Me.cboValues.DropDownStyle = ComboBoxStyle.DropDownList
            Me.cboValues.TabIndex = 4
            '
            'InputDialog
            '
            Me.AcceptButton = Me.buttonOK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.buttonCancel
            Me.ClientSize = New System.Drawing.Size(456, 135)
            Me.Controls.Add(Me.lblInput)
            Me.Controls.Add(Me.buttonOK)
            Me.Controls.Add(Me.buttonCancel)
            Me.Controls.Add(Me.cboValues)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "InputDialog"
            Me.Padding = New System.Windows.Forms.Padding(11, 10, 11, 10)
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Input Dialog"
            CType(Me.epDataValue, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents buttonOK As System.Windows.Forms.Button
        Friend WithEvents buttonCancel As System.Windows.Forms.Button
        Friend WithEvents lblInput As System.Windows.Forms.Label
        Friend WithEvents epDataValue As System.Windows.Forms.ErrorProvider
        Friend WithEvents cboValues As System.Windows.Forms.ComboBox
    End Class
End Namespace
