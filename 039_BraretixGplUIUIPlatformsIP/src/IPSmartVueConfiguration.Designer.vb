<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IPSmartVueConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.ResourceConfiguration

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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SmartVueSceneConfigurator1 = New Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator()
        Me.btnResetConfig = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnResetConfig)
        Me.Panel1.Location = New System.Drawing.Point(12, 479)
        Me.Panel1.Size = New System.Drawing.Size(755, 38)
        Me.Panel1.Controls.SetChildIndex(Me.btnResetConfig, 0)
        Me.Panel1.Controls.SetChildIndex(Me.btnOK, 0)
        Me.Panel1.Controls.SetChildIndex(Me.btnCancel, 0)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(1251, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(1170, 3)
        '
        'SmartVueSceneConfigurator1
        '
        Me.SmartVueSceneConfigurator1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SmartVueSceneConfigurator1.Location = New System.Drawing.Point(12, 12)
        Me.SmartVueSceneConfigurator1.Name = "SmartVueSceneConfigurator1"
        Me.SmartVueSceneConfigurator1.Resource = Nothing
        Me.SmartVueSceneConfigurator1.Size = New System.Drawing.Size(755, 467)
        Me.SmartVueSceneConfigurator1.TabIndex = 1
        '
        'btnResetConfig
        '
        Me.btnResetConfig.Location = New System.Drawing.Point(1, 3)
        Me.btnResetConfig.Name = "btnResetConfig"
        Me.btnResetConfig.Size = New System.Drawing.Size(106, 23)
        Me.btnResetConfig.TabIndex = 22
        Me.btnResetConfig.Text = "Reset to Default"
        Me.btnResetConfig.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'BacnetSmartVueConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(779, 517)
        Me.Controls.Add(Me.SmartVueSceneConfigurator1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "908")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MinimumSize = New System.Drawing.Size(795, 555)
        Me.Name = "BacnetSmartVueConfiguration"
        Me.Padding = New System.Windows.Forms.Padding(12, 12, 12, 0)
        Me.ShowIcon = False
        Me.Text = "ComSensor Configuration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.SmartVueSceneConfigurator1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SmartVueSceneConfigurator1 As IPSmartVueSceneConfigurator
    Friend WithEvents btnResetConfig As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
