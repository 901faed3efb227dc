Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HardwareOutputConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackResourceConfiguration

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
        Dim CustomEnumItem1 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem2 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Me.flpSettings = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.peMinimum = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peMaximum = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDefaultNumeric = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDefaultEnum = New Braretix.Network.Win.EnumPropertyEditor()
        Me.pePwmPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCoolDownTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peWarmUpTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peReverseAction = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabHwOutput = New System.Windows.Forms.TabControl()
        Me.tabConfiguration = New System.Windows.Forms.TabPage()
        Me.peSignalType = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tabShortStackProps = New System.Windows.Forms.TabPage()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.ogbNetworkControlTimingConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.peCovPeriodNetworkControl = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbStatusTimingConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbCommonTimingConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.peCovMinSendTimeCommon = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriodCommon = New Braretix.Network.Win.NumericPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.flpSettings.SuspendLayout()
        CType(Me.peMinimum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peMaximum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peDefaultNumeric, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pePwmPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCoolDownTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peWarmUpTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHwOutput.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        Me.ogbNetworkControlTimingConfiguration.SuspendLayout()
        CType(Me.peCovPeriodNetworkControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbStatusTimingConfiguration.SuspendLayout()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbCommonTimingConfiguration.SuspendLayout()
        CType(Me.peCovMinSendTimeCommon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriodCommon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 311)
        Me.Panel1.Size = New System.Drawing.Size(457, 38)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(369, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(288, 3)
        '
        'flpSettings
        '
        Me.flpSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.flpSettings.Controls.Add(Me.peMinimum)
        Me.flpSettings.Controls.Add(Me.peMaximum)
        Me.flpSettings.Controls.Add(Me.peDefaultNumeric)
        Me.flpSettings.Controls.Add(Me.peDefaultEnum)
        Me.flpSettings.Controls.Add(Me.pePwmPeriod)
        Me.flpSettings.Controls.Add(Me.peCoolDownTime)
        Me.flpSettings.Controls.Add(Me.peWarmUpTime)
        Me.flpSettings.Controls.Add(Me.peReverseAction)
        Me.flpSettings.Location = New System.Drawing.Point(6, 44)
        Me.flpSettings.Name = "flpSettings"
        Me.flpSettings.Size = New System.Drawing.Size(413, 217)
        Me.flpSettings.TabIndex = 1
        '
        'peMinimum
        '
        Me.peMinimum.Location = New System.Drawing.Point(6, 1)
        Me.peMinimum.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peMinimum.MaximumValue = 0.0R
        Me.peMinimum.MinimumValue = 0.0R
        Me.peMinimum.Name = "peMinimum"
        Me.peMinimum.ObjectQuery = "Minimum"
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMinimum.Size = New System.Drawing.Size(387, 25)
        Me.peMinimum.TabIndex = 0
        Me.peMinimum.UnitsChangeable = False
        '
        'peMaximum
        '
        Me.peMaximum.Location = New System.Drawing.Point(6, 28)
        Me.peMaximum.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peMaximum.MaximumValue = 0.0R
        Me.peMaximum.MinimumValue = 0.0R
        Me.peMaximum.Name = "peMaximum"
        Me.peMaximum.ObjectQuery = "Maximum"
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peMaximum.Size = New System.Drawing.Size(387, 25)
        Me.peMaximum.TabIndex = 1
        Me.peMaximum.UnitsChangeable = False
        '
        'peDefaultNumeric
        '
        Me.peDefaultNumeric.Location = New System.Drawing.Point(6, 55)
        Me.peDefaultNumeric.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peDefaultNumeric.MaximumValue = 100.0R
        Me.peDefaultNumeric.MinimumValue = 0.0R
        Me.peDefaultNumeric.Name = "peDefaultNumeric"
        Me.peDefaultNumeric.ObjectQuery = "Default"
        Me.peDefaultNumeric.PropertyName = "Default:"
        Me.peDefaultNumeric.Size = New System.Drawing.Size(390, 25)
        Me.peDefaultNumeric.TabIndex = 2
        Me.peDefaultNumeric.UnitsChangeable = False
        '
        'peDefaultEnum
        '
        CustomEnumItem1.CustomName = "Inactive"
        CustomEnumItem1.NumericValue = 0.0R
        CustomEnumItem2.CustomName = "Active"
        CustomEnumItem2.NumericValue = 1.0R
        Me.peDefaultEnum.CustomEnumItems.Add(CustomEnumItem1)
        Me.peDefaultEnum.CustomEnumItems.Add(CustomEnumItem2)
        Me.peDefaultEnum.Location = New System.Drawing.Point(6, 82)
        Me.peDefaultEnum.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peDefaultEnum.Name = "peDefaultEnum"
        Me.peDefaultEnum.ObjectQuery = "Default"
        Me.peDefaultEnum.PropertyName = "Default:"
        Me.peDefaultEnum.Size = New System.Drawing.Size(390, 25)
        Me.peDefaultEnum.TabIndex = 3
        '
        'pePwmPeriod
        '
        Me.pePwmPeriod.Location = New System.Drawing.Point(6, 109)
        Me.pePwmPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.pePwmPeriod.MaximumValue = 65000.0R
        Me.pePwmPeriod.MinimumValue = 2000.0R
        Me.pePwmPeriod.Name = "pePwmPeriod"
        Me.pePwmPeriod.ObjectQuery = "PwmPeriod"
        Me.pePwmPeriod.PropertyName = "Period:"
        Me.pePwmPeriod.Size = New System.Drawing.Size(387, 25)
        Me.pePwmPeriod.TabIndex = 4
        Me.pePwmPeriod.UnitsChangeable = False
        '
        'peCoolDownTime
        '
        Me.peCoolDownTime.Location = New System.Drawing.Point(6, 136)
        Me.peCoolDownTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCoolDownTime.MaximumValue = 65535.0R
        Me.peCoolDownTime.MinimumValue = 0.0R
        Me.peCoolDownTime.Name = "peCoolDownTime"
        Me.peCoolDownTime.ObjectQuery = "CoolDownTime"
        Me.peCoolDownTime.PropertyName = "Cool down time:"
        Me.peCoolDownTime.Size = New System.Drawing.Size(387, 25)
        Me.peCoolDownTime.TabIndex = 5
        Me.peCoolDownTime.UnitsChangeable = False
        '
        'peWarmUpTime
        '
        Me.peWarmUpTime.Location = New System.Drawing.Point(6, 163)
        Me.peWarmUpTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peWarmUpTime.MaximumValue = 65535.0R
        Me.peWarmUpTime.MinimumValue = 0.0R
        Me.peWarmUpTime.Name = "peWarmUpTime"
        Me.peWarmUpTime.ObjectQuery = "WarmUpTime"
        Me.peWarmUpTime.PropertyName = "Warm up time:"
        Me.peWarmUpTime.Size = New System.Drawing.Size(387, 25)
        Me.peWarmUpTime.TabIndex = 6
        Me.peWarmUpTime.UnitsChangeable = False
        '
        'peReverseAction
        '
        Me.peReverseAction.Location = New System.Drawing.Point(6, 190)
        Me.peReverseAction.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peReverseAction.Name = "peReverseAction"
        Me.peReverseAction.ObjectQuery = "Options/Value(0)"
        Me.peReverseAction.PropertyName = "Reverse action:"
        Me.peReverseAction.Size = New System.Drawing.Size(322, 25)
        Me.peReverseAction.TabIndex = 7
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabHwOutput
        '
        Me.tabHwOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabHwOutput.Controls.Add(Me.tabConfiguration)
        Me.tabHwOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(433, 293)
        Me.tabHwOutput.TabIndex = 0
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.flpSettings)
        Me.tabConfiguration.Controls.Add(Me.peSignalType)
        Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfiguration.Size = New System.Drawing.Size(425, 267)
        Me.tabConfiguration.TabIndex = 0
        Me.tabConfiguration.Text = "Configuration"
        Me.tabConfiguration.UseVisualStyleBackColor = True
        '
        'peSignalType
        '
        Me.peSignalType.Location = New System.Drawing.Point(6, 12)
        Me.peSignalType.Name = "peSignalType"
        Me.peSignalType.ObjectQuery = "SignalType"
        Me.peSignalType.PropertyName = "Signal type:"
        Me.peSignalType.Size = New System.Drawing.Size(322, 25)
        Me.peSignalType.TabIndex = 0
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(425, 267)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.ogbNetworkControlTimingConfiguration)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.ogbStatusTimingConfiguration)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.ogbCommonTimingConfiguration)
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 10)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(419, 254)
        Me.ObjectFlowLayoutPanel1.TabIndex = 5
        '
        'ogbNetworkControlTimingConfiguration
        '
        Me.ogbNetworkControlTimingConfiguration.Controls.Add(Me.peCovPeriodNetworkControl)
        Me.ogbNetworkControlTimingConfiguration.Location = New System.Drawing.Point(3, 3)
        Me.ogbNetworkControlTimingConfiguration.Name = "ogbNetworkControlTimingConfiguration"
        Me.ogbNetworkControlTimingConfiguration.Size = New System.Drawing.Size(413, 47)
        Me.ogbNetworkControlTimingConfiguration.TabIndex = 0
        Me.ogbNetworkControlTimingConfiguration.TabStop = False
        Me.ogbNetworkControlTimingConfiguration.Text = "Network Control Timing Configuration"
        '
        'peCovPeriodNetworkControl
        '
        Me.peCovPeriodNetworkControl.Location = New System.Drawing.Point(14, 17)
        Me.peCovPeriodNetworkControl.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriodNetworkControl.MaximumValue = 6553.5R
        Me.peCovPeriodNetworkControl.MinimumValue = 0.0R
        Me.peCovPeriodNetworkControl.Name = "peCovPeriodNetworkControl"
        Me.peCovPeriodNetworkControl.ObjectQuery = "CovPeriodNetworkControl"
        Me.peCovPeriodNetworkControl.PropertyName = "Max receive time:"
        Me.peCovPeriodNetworkControl.Size = New System.Drawing.Size(389, 25)
        Me.peCovPeriodNetworkControl.TabIndex = 3
        Me.peCovPeriodNetworkControl.UnitsChangeable = False
        '
        'ogbStatusTimingConfiguration
        '
        Me.ogbStatusTimingConfiguration.Controls.Add(Me.peCovPeriod)
        Me.ogbStatusTimingConfiguration.Controls.Add(Me.peCovIncrement)
        Me.ogbStatusTimingConfiguration.Controls.Add(Me.peCovMinSendTime)
        Me.ogbStatusTimingConfiguration.Location = New System.Drawing.Point(3, 56)
        Me.ogbStatusTimingConfiguration.Name = "ogbStatusTimingConfiguration"
        Me.ogbStatusTimingConfiguration.Size = New System.Drawing.Size(413, 109)
        Me.ogbStatusTimingConfiguration.TabIndex = 1
        Me.ogbStatusTimingConfiguration.TabStop = False
        Me.ogbStatusTimingConfiguration.Text = "Status Timing Configuration"
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(8, 45)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 6553.5R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "Max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(8, 72)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovIncrement.MaximumValue = 3.4028234663852886E+38R
        Me.peCovIncrement.MinimumValue = -3.4028234663852886E+38R
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.RangeVisible = False
        Me.peCovIncrement.Size = New System.Drawing.Size(395, 25)
        Me.peCovIncrement.TabIndex = 4
        Me.peCovIncrement.UnitsChangeable = False
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(8, 18)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 6553.5R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "Min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'ogbCommonTimingConfiguration
        '
        Me.ogbCommonTimingConfiguration.Controls.Add(Me.peCovMinSendTimeCommon)
        Me.ogbCommonTimingConfiguration.Controls.Add(Me.peCovPeriodCommon)
        Me.ogbCommonTimingConfiguration.Location = New System.Drawing.Point(3, 171)
        Me.ogbCommonTimingConfiguration.Name = "ogbCommonTimingConfiguration"
        Me.ogbCommonTimingConfiguration.Size = New System.Drawing.Size(413, 75)
        Me.ogbCommonTimingConfiguration.TabIndex = 2
        Me.ogbCommonTimingConfiguration.TabStop = False
        Me.ogbCommonTimingConfiguration.Text = "Common Timing Configuration"
        '
        'peCovMinSendTimeCommon
        '
        Me.peCovMinSendTimeCommon.Location = New System.Drawing.Point(14, 17)
        Me.peCovMinSendTimeCommon.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTimeCommon.MaximumValue = 6553.5R
        Me.peCovMinSendTimeCommon.MinimumValue = 0.0R
        Me.peCovMinSendTimeCommon.Name = "peCovMinSendTimeCommon"
        Me.peCovMinSendTimeCommon.ObjectQuery = "CovMinSendTimeCommon"
        Me.peCovMinSendTimeCommon.PropertyName = "Min send time:"
        Me.peCovMinSendTimeCommon.Size = New System.Drawing.Size(389, 25)
        Me.peCovMinSendTimeCommon.TabIndex = 2
        Me.peCovMinSendTimeCommon.UnitsChangeable = False
        '
        'peCovPeriodCommon
        '
        Me.peCovPeriodCommon.Location = New System.Drawing.Point(14, 44)
        Me.peCovPeriodCommon.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriodCommon.MaximumValue = 6553.5R
        Me.peCovPeriodCommon.MinimumValue = 0.0R
        Me.peCovPeriodCommon.Name = "peCovPeriodCommon"
        Me.peCovPeriodCommon.ObjectQuery = "CovPeriodCommon"
        Me.peCovPeriodCommon.PropertyName = "Max send time:"
        Me.peCovPeriodCommon.Size = New System.Drawing.Size(389, 25)
        Me.peCovPeriodCommon.TabIndex = 3
        Me.peCovPeriodCommon.UnitsChangeable = False
        '
        'HardwareOutputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(457, 349)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "548")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "HardwareOutputConfiguration"
        Me.Text = "Hardware Output Configuration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.flpSettings.ResumeLayout(False)
        CType(Me.peMinimum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peMaximum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peDefaultNumeric, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pePwmPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCoolDownTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peWarmUpTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        Me.ogbNetworkControlTimingConfiguration.ResumeLayout(False)
        CType(Me.peCovPeriodNetworkControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbStatusTimingConfiguration.ResumeLayout(False)
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbCommonTimingConfiguration.ResumeLayout(False)
        CType(Me.peCovMinSendTimeCommon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriodCommon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents peSignalType As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents peReverseAction As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents peCoolDownTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peWarmUpTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peMaximum As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents flpSettings As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents pePwmPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peDefaultNumeric As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peMinimum As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peDefaultEnum As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents ObjectFlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents ogbCommonTimingConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents peCovMinSendTimeCommon As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriodCommon As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbNetworkControlTimingConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents peCovPeriodNetworkControl As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbStatusTimingConfiguration As Braretix.Network.Win.ObjectGroupBox
End Class
End Namespace
