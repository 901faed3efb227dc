Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LightAndSunblindModuleInputConfigurator
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.tcModuleInput = New System.Windows.Forms.TabControl()
        Me.tabModuleInput = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tcModuleInput.SuspendLayout()
        Me.tabModuleInput.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcModuleInput
        '
        Me.tcModuleInput.Controls.Add(Me.tabModuleInput)
        Me.tcModuleInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcModuleInput.Location = New System.Drawing.Point(0, 0)
        Me.tcModuleInput.Name = "tcModuleInput"
        Me.tcModuleInput.SelectedIndex = 0
        Me.tcModuleInput.Size = New System.Drawing.Size(446, 505)
        Me.tcModuleInput.TabIndex = 3
        '
        'tabModuleInput
        '
        Me.tabModuleInput.AutoScroll = True
        Me.tabModuleInput.BackColor = System.Drawing.Color.White
        Me.tabModuleInput.Controls.Add(Me.Label1)
        Me.tabModuleInput.Location = New System.Drawing.Point(4, 22)
        Me.tabModuleInput.Name = "tabModuleInput"
        Me.tabModuleInput.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabModuleInput.Size = New System.Drawing.Size(438, 479)
        Me.tabModuleInput.TabIndex = 0
        Me.tabModuleInput.Text = "Light Sunblind Input"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 18)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 3, 3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(182, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Inputs do not need to be configured."
        '
        'LightAndSunblindModuleInputConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tcModuleInput)
        Me.Name = "LightAndSunblindModuleInputConfigurator"
        Me.Size = New System.Drawing.Size(446, 505)
        Me.tcModuleInput.ResumeLayout(False)
        Me.tabModuleInput.ResumeLayout(False)
        Me.tabModuleInput.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcModuleInput As System.Windows.Forms.TabControl
    Friend WithEvents tabModuleInput As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
End Namespace
