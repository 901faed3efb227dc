Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShortStackSmartVueConfiguration
    Inherits ShortStackResourceConfiguration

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
        Me.SmartVueSceneConfigurator1 = New Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator()
        Me.btnResetConfig = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnResetConfig)
        Me.Panel1.Location = New System.Drawing.Point(12, 486)
        Me.Panel1.Size = New System.Drawing.Size(752, 38)
        Me.Panel1.Controls.SetChildIndex(Me.btnResetConfig, 0)
        Me.Panel1.Controls.SetChildIndex(Me.btnOK, 0)
        Me.Panel1.Controls.SetChildIndex(Me.btnCancel, 0)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(1248, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(1167, 3)
        '
        'SmartVueSceneConfigurator1
        '
        Me.SmartVueSceneConfigurator1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SmartVueSceneConfigurator1.Location = New System.Drawing.Point(12, 12)
        Me.SmartVueSceneConfigurator1.Name = "SmartVueSceneConfigurator1"
        Me.SmartVueSceneConfigurator1.Resource = Nothing
        Me.SmartVueSceneConfigurator1.Size = New System.Drawing.Size(752, 474)
        Me.SmartVueSceneConfigurator1.TabIndex = 1
        '
        'btnResetConfig
        '
        Me.btnResetConfig.Location = New System.Drawing.Point(3, 3)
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
        'ShortStackSmartVueConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(776, 524)
        Me.Controls.Add(Me.SmartVueSceneConfigurator1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1008")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MinimumSize = New System.Drawing.Size(792, 562)
        Me.Name = "ShortStackSmartVueConfiguration"
        Me.Padding = New System.Windows.Forms.Padding(12, 12, 12, 0)
        Me.ShowIcon = False
        Me.Text = "ComSensor Configuration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.SmartVueSceneConfigurator1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SmartVueSceneConfigurator1 As Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator
    Friend WithEvents btnResetConfig As Button
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
