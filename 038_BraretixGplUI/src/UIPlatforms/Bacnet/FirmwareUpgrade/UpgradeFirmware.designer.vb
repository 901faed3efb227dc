Namespace UIPlatforms.Bacnet.FirmwareUpgrade
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpgradeFirmware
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
    Me.btnClose = New System.Windows.Forms.Button()
    Me.mainPanel = New System.Windows.Forms.Panel()
    Me.wmUpgradeFirmware = New Braretix.Win.Wizard.WizardManager()
    Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
    Me.SuspendLayout()
    '
    'btnClose
    '
    Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnClose.Location = New System.Drawing.Point(642, 453)
    Me.btnClose.Name = "btnClose"
    Me.btnClose.Size = New System.Drawing.Size(75, 23)
    Me.btnClose.TabIndex = 1
    Me.btnClose.Text = "Close"
    Me.btnClose.UseVisualStyleBackColor = True
    '
    'mainPanel
    '
    Me.HelpProvider1.SetHelpKeyword(Me.mainPanel, "674")
    Me.HelpProvider1.SetHelpNavigator(Me.mainPanel, System.Windows.Forms.HelpNavigator.TopicId)
    Me.mainPanel.Location = New System.Drawing.Point(0, 0)
    Me.mainPanel.Name = "mainPanel"
    Me.mainPanel.Size = New System.Drawing.Size(729, 488)
    Me.mainPanel.TabIndex = 2
    '
    'wmUpgradeFirmware
    '
    Me.wmUpgradeFirmware.ParentControl = Me.mainPanel
    Me.wmUpgradeFirmware.SecondTitleColor = System.Drawing.Color.White
    Me.wmUpgradeFirmware.Title = ""
    Me.wmUpgradeFirmware.TitleFont = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.wmUpgradeFirmware.TitleGradientDirection = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
    '
    'HelpProvider1
    '
    Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
    '
    'UpgradeFirmware
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(729, 488)
    Me.Controls.Add(Me.mainPanel)
    Me.Controls.Add(Me.btnClose)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.HelpButton = True
    Me.HelpProvider1.SetHelpKeyword(Me, "53")
    Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "UpgradeFirmware"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Upgrade BACnet Device Firmware"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents btnClose As System.Windows.Forms.Button
  Friend WithEvents mainPanel As System.Windows.Forms.Panel
  Friend WithEvents wmUpgradeFirmware As Braretix.Win.Wizard.WizardManager
  Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
