Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnalogValueConfiguration
    Inherits BacnetResourceConfiguration

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabAnalogValue = New System.Windows.Forms.TabControl()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.peObjectUnit = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.NumericPropertyEditor1 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.tabpAlarms = New System.Windows.Forms.TabPage()
        Me.ObjectPanel1 = New Braretix.Network.Win.ObjectPanel()
        Me.AnalogValueAlarmConfigurator1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.AnalogValueAlarmConfigurator()
        Me.Panel1.SuspendLayout
        Me.tabAnalogValue.SuspendLayout
        Me.tabBacnetProps.SuspendLayout
        CType(Me.NumericPropertyEditor1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.peCovIncrement,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.peCovMinSendTime,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.peCovPeriod,System.ComponentModel.ISupportInitialize).BeginInit
        Me.tabpAlarms.SuspendLayout
        CType(Me.ObjectPanel1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.ObjectPanel1.SuspendLayout
        Me.SuspendLayout
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 319)
        Me.Panel1.Size = New System.Drawing.Size(464, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(377, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(296, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = true
        '
        'tabAnalogValue
        '
        Me.tabAnalogValue.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tabAnalogValue.Controls.Add(Me.tabBacnetProps)
        Me.tabAnalogValue.Controls.Add(Me.tabpAlarms)
        Me.tabAnalogValue.Location = New System.Drawing.Point(12, 12)
        Me.tabAnalogValue.Name = "tabAnalogValue"
        Me.tabAnalogValue.SelectedIndex = 0
        Me.tabAnalogValue.Size = New System.Drawing.Size(440, 301)
        Me.tabAnalogValue.TabIndex = 1
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.Controls.Add(Me.peObjectUnit)
        Me.tabBacnetProps.Controls.Add(Me.NumericPropertyEditor1)
        Me.tabBacnetProps.Controls.Add(Me.peCovIncrement)
        Me.tabBacnetProps.Controls.Add(Me.peCovMinSendTime)
        Me.tabBacnetProps.Controls.Add(Me.peCovPeriod)
        Me.tabBacnetProps.Controls.Add(Me.peObjectName)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBacnetProps.Size = New System.Drawing.Size(432, 275)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        Me.tabBacnetProps.UseVisualStyleBackColor = true
        '
        'peObjectUnit
        '
        Me.peObjectUnit.Location = New System.Drawing.Point(9, 41)
        Me.peObjectUnit.Name = "peObjectUnit"
        Me.peObjectUnit.ObjectQuery = "ObjectUnit"
        Me.peObjectUnit.PropertyName = "Object unit:"
        Me.peObjectUnit.Size = New System.Drawing.Size(401, 25)
        Me.peObjectUnit.TabIndex = 1
        Me.peObjectUnit.UnitsDisplayMode = UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor1
        '
        Me.NumericPropertyEditor1.Location = New System.Drawing.Point(9, 154)
        Me.NumericPropertyEditor1.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor1.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor1.Name = "NumericPropertyEditor1"
        Me.NumericPropertyEditor1.ObjectQuery = "DefaultValue"
        Me.NumericPropertyEditor1.PropertyName = "Default value:"
        Me.NumericPropertyEditor1.RangeVisible = false
        Me.NumericPropertyEditor1.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor1.TabIndex = 5
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(9, 126)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovIncrement.MaximumValue = 1000000.0R
        Me.peCovIncrement.MinimumValue = -1000000.0R
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.ObjectQuery = "CovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.RangeVisible = false
        Me.peCovIncrement.Size = New System.Drawing.Size(395, 25)
        Me.peCovIncrement.TabIndex = 4
        Me.peCovIncrement.UnitsChangeable = false
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 70)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = false
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 98)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = false
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(9, 13)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(395, 25)
        Me.peObjectName.TabIndex = 0
        '
        'tabpAlarms
        '
        Me.tabpAlarms.Controls.Add(Me.ObjectPanel1)
        Me.tabpAlarms.Location = New System.Drawing.Point(4, 22)
        Me.tabpAlarms.Name = "tabpAlarms"
        Me.tabpAlarms.Padding = New System.Windows.Forms.Padding(3)
        Me.tabpAlarms.Size = New System.Drawing.Size(432, 275)
        Me.tabpAlarms.TabIndex = 2
        Me.tabpAlarms.Text = "Alarms"
        Me.tabpAlarms.UseVisualStyleBackColor = true
        '
        'ObjectPanel1
        '
        Me.ObjectPanel1.Controls.Add(Me.AnalogValueAlarmConfigurator1)
        Me.ObjectPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectPanel1.Location = New System.Drawing.Point(3, 3)
        Me.ObjectPanel1.Name = "ObjectPanel1"
        Me.ObjectPanel1.Size = New System.Drawing.Size(186, 68)
        Me.ObjectPanel1.TabIndex = 8
        '
        'AnalogValueAlarmConfigurator1
        '
        Me.AnalogValueAlarmConfigurator1.Application = Nothing
        Me.AnalogValueAlarmConfigurator1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AnalogValueAlarmConfigurator1.Location = New System.Drawing.Point(0, 0)
        Me.AnalogValueAlarmConfigurator1.Name = "AnalogValueAlarmConfigurator1"
        Me.AnalogValueAlarmConfigurator1.Resource = Nothing
        Me.AnalogValueAlarmConfigurator1.Size = New System.Drawing.Size(186, 68)
        Me.AnalogValueAlarmConfigurator1.TabIndex = 0
        '
        'AnalogValueConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 357)
        Me.Controls.Add(Me.tabAnalogValue)
        Me.HelpButton = true
        Me.HelpProvider1.SetHelpKeyword(Me, "990")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "AnalogValueConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabAnalogValue, 0)
        Me.Panel1.ResumeLayout(false)
        Me.tabAnalogValue.ResumeLayout(false)
        Me.tabBacnetProps.ResumeLayout(false)
        CType(Me.NumericPropertyEditor1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.peCovIncrement,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.peCovMinSendTime,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.peCovPeriod,System.ComponentModel.ISupportInitialize).EndInit
        Me.tabpAlarms.ResumeLayout(false)
        CType(Me.ObjectPanel1,System.ComponentModel.ISupportInitialize).EndInit
        Me.ObjectPanel1.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabAnalogValue As System.Windows.Forms.TabControl
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents NumericPropertyEditor1 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectUnit As BacnetUnitPropertyEditor
    Friend WithEvents tabpAlarms As TabPage
    Friend WithEvents ObjectPanel1 As Braretix.Network.Win.ObjectPanel
    Friend WithEvents AnalogValueAlarmConfigurator1 As AnalogValueAlarmConfigurator
End Class
End Namespace
