Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HardwareOutputConfiguration
    Inherits BacnetResourceConfiguration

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
        Dim CustomEnumItem1 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem2 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem3 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem4 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Me.flpSettings = New Braretix.Network.Win.ObjectFlowLayoutPanel
        Me.pnlEnumeration = New System.Windows.Forms.Panel
        Me.epeEnumeration = New Braretix.Network.Win.EnumPropertyEditor
        Me.lnkConfigure = New System.Windows.Forms.LinkLabel
        Me.epeDefaultEnum = New Braretix.Network.Win.EnumPropertyEditor
        Me.peMinimum = New Braretix.Network.Win.NumericPropertyEditor
        Me.peMaximum = New Braretix.Network.Win.NumericPropertyEditor
        Me.peDefaultNumeric = New Braretix.Network.Win.NumericPropertyEditor
        Me.pePwmPeriod = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCoolDownTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.peWarmUpTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.peReverseAction = New Braretix.Network.Win.BooleanPropertyEditor
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.tabHwOutput = New System.Windows.Forms.TabControl
        Me.tabConfiguration = New System.Windows.Forms.TabPage
        Me.peSignalType = New Braretix.Network.Win.EnumPropertyEditor
        Me.tabBacnetProps = New System.Windows.Forms.TabPage
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor
        Me.peObjectUnit = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor
        Me.tabpAlarms = New System.Windows.Forms.TabPage
        Me.Panel1.SuspendLayout()
        Me.flpSettings.SuspendLayout()
        Me.pnlEnumeration.SuspendLayout()
        CType(Me.peMinimum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peMaximum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peDefaultNumeric, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pePwmPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCoolDownTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peWarmUpTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHwOutput.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 350)
        Me.Panel1.Size = New System.Drawing.Size(457, 38)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(320, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(239, 3)
        '
        'flpSettings
        '
        Me.flpSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpSettings.Controls.Add(Me.pnlEnumeration)
        Me.flpSettings.Controls.Add(Me.epeDefaultEnum)
        Me.flpSettings.Controls.Add(Me.peMinimum)
        Me.flpSettings.Controls.Add(Me.peMaximum)
        Me.flpSettings.Controls.Add(Me.peDefaultNumeric)
        Me.flpSettings.Controls.Add(Me.pePwmPeriod)
        Me.flpSettings.Controls.Add(Me.peCoolDownTime)
        Me.flpSettings.Controls.Add(Me.peWarmUpTime)
        Me.flpSettings.Controls.Add(Me.peReverseAction)
        Me.flpSettings.Location = New System.Drawing.Point(6, 44)
        Me.flpSettings.Name = "flpSettings"
        Me.flpSettings.Size = New System.Drawing.Size(413, 256)
        Me.flpSettings.TabIndex = 0
        '
        'pnlEnumeration
        '
        Me.pnlEnumeration.Controls.Add(Me.epeEnumeration)
        Me.pnlEnumeration.Controls.Add(Me.lnkConfigure)
        Me.pnlEnumeration.Location = New System.Drawing.Point(3, 3)
        Me.pnlEnumeration.Name = "pnlEnumeration"
        Me.pnlEnumeration.Size = New System.Drawing.Size(393, 24)
        Me.pnlEnumeration.TabIndex = 14
        '
        'epeEnumeration
        '
        Me.epeEnumeration.ControlContainerAutoAlign = Me.flpSettings
        CustomEnumItem1.CustomName = "Inactive"
        CustomEnumItem1.NumericValue = 0
        CustomEnumItem2.CustomName = "Active"
        CustomEnumItem2.NumericValue = 1
        Me.epeEnumeration.CustomEnumItems.Add(CustomEnumItem1)
        Me.epeEnumeration.CustomEnumItems.Add(CustomEnumItem2)
        Me.epeEnumeration.Location = New System.Drawing.Point(3, 0)
        Me.epeEnumeration.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.epeEnumeration.Name = "epeEnumeration"
        Me.epeEnumeration.ObjectQuery = "EnumID"
        Me.epeEnumeration.PropertyName = "Enumeration:"
        Me.epeEnumeration.Size = New System.Drawing.Size(323, 25)
        Me.epeEnumeration.TabIndex = 8
        '
        'lnkConfigure
        '
        Me.lnkConfigure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkConfigure.AutoSize = True
        Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkConfigure.Location = New System.Drawing.Point(332, 6)
        Me.lnkConfigure.Name = "lnkConfigure"
        Me.lnkConfigure.Size = New System.Drawing.Size(59, 12)
        Me.lnkConfigure.TabIndex = 13
        Me.lnkConfigure.TabStop = True
        Me.lnkConfigure.Text = "Configure..."
        '
        'epeDefaultEnum
        '
        CustomEnumItem3.CustomName = "Inactive"
        CustomEnumItem3.NumericValue = 0
        CustomEnumItem4.CustomName = "Active"
        CustomEnumItem4.NumericValue = 1
        Me.epeDefaultEnum.CustomEnumItems.Add(CustomEnumItem3)
        Me.epeDefaultEnum.CustomEnumItems.Add(CustomEnumItem4)
        Me.epeDefaultEnum.Location = New System.Drawing.Point(6, 31)
        Me.epeDefaultEnum.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.epeDefaultEnum.Name = "epeDefaultEnum"
        Me.epeDefaultEnum.ObjectQuery = "Default"
        Me.epeDefaultEnum.PropertyName = "Default:"
        Me.epeDefaultEnum.Size = New System.Drawing.Size(390, 25)
        Me.epeDefaultEnum.TabIndex = 3
        '
        'peMinimum
        '
        Me.peMinimum.Location = New System.Drawing.Point(6, 58)
        Me.peMinimum.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peMinimum.MaximumValue = 0
        Me.peMinimum.MinimumValue = 0
        Me.peMinimum.Name = "peMinimum"
        Me.peMinimum.ObjectQuery = "Minimum"
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMinimum.Size = New System.Drawing.Size(387, 25)
        Me.peMinimum.TabIndex = 0
        Me.peMinimum.UnitsChangeable = False
        '
        'peMaximum
        '
        Me.peMaximum.Location = New System.Drawing.Point(6, 85)
        Me.peMaximum.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peMaximum.MaximumValue = 0
        Me.peMaximum.MinimumValue = 0
        Me.peMaximum.Name = "peMaximum"
        Me.peMaximum.ObjectQuery = "Maximum"
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peMaximum.Size = New System.Drawing.Size(387, 25)
        Me.peMaximum.TabIndex = 1
        Me.peMaximum.UnitsChangeable = False
        '
        'peDefaultNumeric
        '
        Me.peDefaultNumeric.Location = New System.Drawing.Point(6, 112)
        Me.peDefaultNumeric.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peDefaultNumeric.MaximumValue = 100
        Me.peDefaultNumeric.MinimumValue = 0
        Me.peDefaultNumeric.Name = "peDefaultNumeric"
        Me.peDefaultNumeric.ObjectQuery = "Default"
        Me.peDefaultNumeric.PropertyName = "Default:"
        Me.peDefaultNumeric.Size = New System.Drawing.Size(390, 25)
        Me.peDefaultNumeric.TabIndex = 2
        Me.peDefaultNumeric.UnitsChangeable = False
        '
        'pePwmPeriod
        '
        Me.pePwmPeriod.Location = New System.Drawing.Point(6, 139)
        Me.pePwmPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.pePwmPeriod.MaximumValue = 65000
        Me.pePwmPeriod.MinimumValue = 2000
        Me.pePwmPeriod.Name = "pePwmPeriod"
        Me.pePwmPeriod.ObjectQuery = "PwmPeriod"
        Me.pePwmPeriod.PropertyName = "Period:"
        Me.pePwmPeriod.Size = New System.Drawing.Size(387, 25)
        Me.pePwmPeriod.TabIndex = 4
        Me.pePwmPeriod.UnitsChangeable = False
        '
        'peCoolDownTime
        '
        Me.peCoolDownTime.Location = New System.Drawing.Point(6, 166)
        Me.peCoolDownTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCoolDownTime.MaximumValue = 65535
        Me.peCoolDownTime.MinimumValue = 0
        Me.peCoolDownTime.Name = "peCoolDownTime"
        Me.peCoolDownTime.ObjectQuery = "CoolDownTime"
        Me.peCoolDownTime.PropertyName = "Cool down time:"
        Me.peCoolDownTime.Size = New System.Drawing.Size(387, 25)
        Me.peCoolDownTime.TabIndex = 5
        Me.peCoolDownTime.UnitsChangeable = False
        '
        'peWarmUpTime
        '
        Me.peWarmUpTime.Location = New System.Drawing.Point(6, 193)
        Me.peWarmUpTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peWarmUpTime.MaximumValue = 65535
        Me.peWarmUpTime.MinimumValue = 0
        Me.peWarmUpTime.Name = "peWarmUpTime"
        Me.peWarmUpTime.ObjectQuery = "WarmUpTime"
        Me.peWarmUpTime.PropertyName = "Warm up time:"
        Me.peWarmUpTime.Size = New System.Drawing.Size(387, 25)
        Me.peWarmUpTime.TabIndex = 6
        Me.peWarmUpTime.UnitsChangeable = False
        '
        'peReverseAction
        '
        Me.peReverseAction.Location = New System.Drawing.Point(6, 220)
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
        Me.tabHwOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabHwOutput.Controls.Add(Me.tabConfiguration)
        Me.tabHwOutput.Controls.Add(Me.tabBacnetProps)
        Me.tabHwOutput.Controls.Add(Me.tabpAlarms)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(433, 332)
        Me.tabHwOutput.TabIndex = 0
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.flpSettings)
        Me.tabConfiguration.Controls.Add(Me.peSignalType)
        Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfiguration.Size = New System.Drawing.Size(425, 306)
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
        Me.peSignalType.TabIndex = 1
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.tabBacnetProps.Size = New System.Drawing.Size(425, 306)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        Me.tabBacnetProps.UseVisualStyleBackColor = True
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peObjectName)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peObjectUnit)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovMinSendTime)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovPeriod)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovIncrement)
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 10)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(419, 293)
        Me.ObjectFlowLayoutPanel1.TabIndex = 5
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(6, 1)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(395, 25)
        Me.peObjectName.TabIndex = 0
        '
        'peObjectUnit
        '
        Me.peObjectUnit.Location = New System.Drawing.Point(6, 28)
        Me.peObjectUnit.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectUnit.Name = "peObjectUnit"
        Me.peObjectUnit.ObjectQuery = "ObjectUnit"
        Me.peObjectUnit.PropertyName = "Object unit:"
        Me.peObjectUnit.Size = New System.Drawing.Size(367, 25)
        Me.peObjectUnit.TabIndex = 1
        Me.peObjectUnit.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(6, 55)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 65535
        Me.peCovMinSendTime.MinimumValue = 0
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(6, 82)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 65535
        Me.peCovPeriod.MinimumValue = 0
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(6, 109)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovIncrement.MaximumValue = 3.4028234663852886E+38
        Me.peCovIncrement.MinimumValue = -3.4028234663852886E+38
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.ObjectQuery = "CovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.RangeVisible = False
        Me.peCovIncrement.Size = New System.Drawing.Size(395, 25)
        Me.peCovIncrement.TabIndex = 4
        Me.peCovIncrement.UnitsChangeable = False
        '
        'tabpAlarms
        '
        Me.tabpAlarms.Location = New System.Drawing.Point(4, 22)
        Me.tabpAlarms.Name = "tabpAlarms"
        Me.tabpAlarms.Padding = New System.Windows.Forms.Padding(3)
        Me.tabpAlarms.Size = New System.Drawing.Size(425, 306)
        Me.tabpAlarms.TabIndex = 3
        Me.tabpAlarms.Text = "Alarms"
        Me.tabpAlarms.UseVisualStyleBackColor = True
        '
        'HardwareOutputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(457, 388)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "953")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "HardwareOutputConfiguration"
        Me.Text = "Hardware Output Configuration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.flpSettings.ResumeLayout(False)
        Me.pnlEnumeration.ResumeLayout(False)
        Me.pnlEnumeration.PerformLayout()
        CType(Me.peMinimum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peMaximum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peDefaultNumeric, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pePwmPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCoolDownTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peWarmUpTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        Me.tabBacnetProps.ResumeLayout(False)
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peDefaultNumeric As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peMinimum As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents peObjectUnit As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents epeDefaultEnum As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents ObjectFlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents tabpAlarms As System.Windows.Forms.TabPage
    Friend WithEvents epeEnumeration As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents pnlEnumeration As System.Windows.Forms.Panel
    Friend WithEvents lnkConfigure As System.Windows.Forms.LinkLabel
End Class
End Namespace
