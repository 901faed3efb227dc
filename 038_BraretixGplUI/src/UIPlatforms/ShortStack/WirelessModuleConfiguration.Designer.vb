Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Network.Win
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls
Imports Braretix.Win.Infragistics
Imports Braretix.Win.Forms

Namespace UIPlatforms.ShortStack
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WirelessModuleConfiguration
        Inherits ShortStackResourceConfiguration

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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WirelessModuleConfiguration))
            Me.OK_Button = New System.Windows.Forms.Button()
            Me.Cancel_Button = New System.Windows.Forms.Button()
            Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
            Me.gbSensorInformation = New Braretix.Network.Win.ObjectGroupBox()
            Me.peModuleType = New Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackWirelessSensorPropertyEditor()
            Me.peModuleId = New Braretix.Network.Win.TextPropertyEditor()
            Me.lblSignalStrength = New System.Windows.Forms.Label()
            Me.pbSignalBars = New System.Windows.Forms.PictureBox()
            Me.btnLearn = New System.Windows.Forms.Button()
            Me.tcInputs = New System.Windows.Forms.TabControl()
            Me.bgPanel = New System.Windows.Forms.Panel()
            Me.Panel3 = New System.Windows.Forms.Panel()
            Me.SignalBarImageList = New System.Windows.Forms.ImageList(Me.components)
            Me.Panel1.SuspendLayout()
            Me.gbSensorInformation.SuspendLayout()
            CType(Me.pbSignalBars, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.bgPanel.SuspendLayout()
            Me.Panel3.SuspendLayout()
            Me.SuspendLayout()
            '
            'Panel1
            '
            Me.Panel1.Location = New System.Drawing.Point(0, 472)
            Me.Panel1.Size = New System.Drawing.Size(495, 38)
            '
            'btnCancel
            '
            Me.btnCancel.Location = New System.Drawing.Point(865, 3)
            '
            'btnOK
            '
            Me.btnOK.Location = New System.Drawing.Point(785, 3)
            '
            'OK_Button
            '
            Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.OK_Button.Location = New System.Drawing.Point(3, 3)
            Me.OK_Button.Name = "OK_Button"
            Me.OK_Button.Size = New System.Drawing.Size(67, 23)
            Me.OK_Button.TabIndex = 0
            Me.OK_Button.Text = "OK"
            '
            'Cancel_Button
            '
            Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
            Me.Cancel_Button.Name = "Cancel_Button"
            Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
            Me.Cancel_Button.TabIndex = 1
            Me.Cancel_Button.Text = "Cancel"
            '
            'HelpProvider1
            '
            Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
            '
            'gbSensorInformation
            '
            Me.gbSensorInformation.Controls.Add(Me.lblSignalStrength)
            Me.gbSensorInformation.Controls.Add(Me.peModuleType)
            Me.gbSensorInformation.Controls.Add(Me.pbSignalBars)
            Me.gbSensorInformation.Controls.Add(Me.peModuleId)
            Me.gbSensorInformation.Controls.Add(Me.btnLearn)
            Me.gbSensorInformation.Dock = System.Windows.Forms.DockStyle.Top
            Me.gbSensorInformation.Location = New System.Drawing.Point(10, 8)
            Me.gbSensorInformation.Margin = New System.Windows.Forms.Padding(12, 12, 3, 3)
            Me.gbSensorInformation.Name = "gbSensorInformation"
            Me.gbSensorInformation.Size = New System.Drawing.Size(475, 79)
            Me.gbSensorInformation.TabIndex = 2
            Me.gbSensorInformation.TabStop = False
            Me.gbSensorInformation.Text = "Sensor Information"
            '
            'peModuleType
            '
            Me.peModuleType.EditingControlDropDownWidth = 500
            Me.peModuleType.EditingControlWidth = 328
            Me.peModuleType.Location = New System.Drawing.Point(12, 43)
            Me.peModuleType.Margin = New System.Windows.Forms.Padding(4)
            Me.peModuleType.Name = "peModuleType"
            Me.peModuleType.ObjectQuery = "ModuleType"
            Me.peModuleType.PropertyName = "Sensor type:"
            Me.peModuleType.Size = New System.Drawing.Size(461, 25)
            Me.peModuleType.TabIndex = 3
            '
            'peModuleId
            '
            Me.peModuleId.EditingControlWidth = 100
            Me.peModuleId.Location = New System.Drawing.Point(12, 18)
            Me.peModuleId.Margin = New System.Windows.Forms.Padding(4)
            Me.peModuleId.MaxLength = 8
            Me.peModuleId.Name = "peModuleId"
            Me.peModuleId.ObjectQuery = "ModuleId"
            Me.peModuleId.PropertyName = "Sensor ID:"
            Me.peModuleId.Size = New System.Drawing.Size(242, 25)
            Me.peModuleId.TabIndex = 1
            '
            'lblSignalStrength
            '
            Me.lblSignalStrength.AutoSize = True
            Me.lblSignalStrength.ForeColor = System.Drawing.SystemColors.GrayText
            Me.lblSignalStrength.Location = New System.Drawing.Point(375, 23)
            Me.lblSignalStrength.Name = "lblSignalStrength"
            Me.lblSignalStrength.Size = New System.Drawing.Size(46, 13)
            Me.lblSignalStrength.TabIndex = 7
            Me.lblSignalStrength.Text = "-98 dBm"
            Me.lblSignalStrength.Visible = False
            '
            'pbSignalBars
            '
            Me.pbSignalBars.Location = New System.Drawing.Point(345, 16)
            Me.pbSignalBars.Margin = New System.Windows.Forms.Padding(2)
            Me.pbSignalBars.Name = "pbSignalBars"
            Me.pbSignalBars.Size = New System.Drawing.Size(24, 24)
            Me.pbSignalBars.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Me.pbSignalBars.TabIndex = 6
            Me.pbSignalBars.TabStop = False
            Me.pbSignalBars.Visible = False
            '
            'btnLearn
            '
            Me.btnLearn.Location = New System.Drawing.Point(260, 18)
            Me.btnLearn.Name = "btnLearn"
            Me.btnLearn.Size = New System.Drawing.Size(75, 23)
            Me.btnLearn.TabIndex = 2
            Me.btnLearn.Text = "Learn..."
            Me.btnLearn.UseVisualStyleBackColor = True
            '
            'tcInputs
            '
            Me.tcInputs.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tcInputs.Location = New System.Drawing.Point(0, 10)
            Me.tcInputs.Name = "tcInputs"
            Me.tcInputs.SelectedIndex = 0
            Me.tcInputs.Size = New System.Drawing.Size(475, 367)
            Me.tcInputs.TabIndex = 2
            '
            'bgPanel
            '
            Me.bgPanel.Controls.Add(Me.Panel3)
            Me.bgPanel.Controls.Add(Me.gbSensorInformation)
            Me.bgPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.bgPanel.Location = New System.Drawing.Point(0, 0)
            Me.bgPanel.Name = "bgPanel"
            Me.bgPanel.Padding = New System.Windows.Forms.Padding(10, 8, 10, 8)
            Me.bgPanel.Size = New System.Drawing.Size(495, 472)
            Me.bgPanel.TabIndex = 3
            '
            'Panel3
            '
            Me.Panel3.Controls.Add(Me.tcInputs)
            Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel3.Location = New System.Drawing.Point(10, 87)
            Me.Panel3.Name = "Panel3"
            Me.Panel3.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
            Me.Panel3.Size = New System.Drawing.Size(475, 377)
            Me.Panel3.TabIndex = 3
            '
            'SignalBarImageList
            '
            Me.SignalBarImageList.ImageStream = CType(resources.GetObject("SignalBarImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.SignalBarImageList.TransparentColor = System.Drawing.Color.White
            Me.SignalBarImageList.Images.SetKeyName(0, "Signal0Bar")
            Me.SignalBarImageList.Images.SetKeyName(1, "Signal1Bar")
            Me.SignalBarImageList.Images.SetKeyName(2, "Signal2Bars")
            Me.SignalBarImageList.Images.SetKeyName(3, "Signal3Bars")
            Me.SignalBarImageList.Images.SetKeyName(4, "Signal4Bars")
            Me.SignalBarImageList.Images.SetKeyName(5, "Signal5Bars")
            Me.SignalBarImageList.Images.SetKeyName(6, "Signal0BarDisabled")
            '
            'WirelessModuleConfiguration
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(495, 510)
            Me.Controls.Add(Me.bgPanel)
            Me.HelpButton = True
            Me.HelpProvider1.SetHelpKeyword(Me, "610")
            Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            Me.Name = "WirelessModuleConfiguration"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Wireless Sensor Configuration"
            Me.Controls.SetChildIndex(Me.Panel1, 0)
            Me.Controls.SetChildIndex(Me.bgPanel, 0)
            Me.Panel1.ResumeLayout(False)
            Me.Panel1.PerformLayout()
            Me.gbSensorInformation.ResumeLayout(False)
            Me.gbSensorInformation.PerformLayout()
            CType(Me.pbSignalBars, System.ComponentModel.ISupportInitialize).EndInit()
            Me.bgPanel.ResumeLayout(False)
            Me.Panel3.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents OK_Button As System.Windows.Forms.Button
        Friend WithEvents Cancel_Button As System.Windows.Forms.Button
        Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
        Friend WithEvents btnLearn As System.Windows.Forms.Button
        Friend WithEvents gbSensorInformation As Braretix.Network.Win.ObjectGroupBox
        Friend WithEvents tcInputs As System.Windows.Forms.TabControl
        Friend WithEvents bgPanel As System.Windows.Forms.Panel
        Friend WithEvents Panel3 As System.Windows.Forms.Panel
        Friend WithEvents peModuleId As Braretix.Network.Win.TextPropertyEditor
        Friend WithEvents SignalBarImageList As System.Windows.Forms.ImageList
        Friend WithEvents pbSignalBars As System.Windows.Forms.PictureBox
        Friend WithEvents peModuleType As ShortStackWirelessSensorPropertyEditor
        Friend WithEvents lblSignalStrength As System.Windows.Forms.Label
    End Class
End Namespace
