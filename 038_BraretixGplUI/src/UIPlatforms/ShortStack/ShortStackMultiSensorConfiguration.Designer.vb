Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShortStackMultiSensorConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.tabSmartButton = New System.Windows.Forms.TabControl
        Me.tabConfigurationSensor = New System.Windows.Forms.TabPage
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor
        Me.npeLuxOffset = New Braretix.Network.Win.NumericPropertyEditor
        Me.NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor
        Me.tabConfigurationRemote = New System.Windows.Forms.TabPage
        Me.npeTimeout = New Braretix.Network.Win.NumericPropertyEditor
        Me.npeOffset = New Braretix.Network.Win.NumericPropertyEditor
        Me.tabShortStackProps = New System.Windows.Forms.TabPage
        Me.ogbMultiSensorProps = New Braretix.Network.Win.ObjectGroupBox
        Me.npeCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.npeCovMaxSendTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.Panel1.SuspendLayout()
        Me.tabSmartButton.SuspendLayout()
        Me.tabConfigurationSensor.SuspendLayout()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeLuxOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabConfigurationRemote.SuspendLayout()
        CType(Me.npeTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabShortStackProps.SuspendLayout()
        Me.ogbMultiSensorProps.SuspendLayout()
        CType(Me.npeCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCovMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 158)
        Me.Panel1.Size = New System.Drawing.Size(438, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(292, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(211, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabSmartButton
        '
        Me.tabSmartButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabSmartButton.Controls.Add(Me.tabConfigurationSensor)
        Me.tabSmartButton.Controls.Add(Me.tabConfigurationRemote)
        Me.tabSmartButton.Controls.Add(Me.tabShortStackProps)
        Me.tabSmartButton.Location = New System.Drawing.Point(12, 12)
        Me.tabSmartButton.Name = "tabSmartButton"
        Me.tabSmartButton.SelectedIndex = 0
        Me.tabSmartButton.Size = New System.Drawing.Size(414, 140)
        Me.tabSmartButton.TabIndex = 1
        '
        'tabConfigurationSensor
        '
        Me.tabConfigurationSensor.Controls.Add(Me.NumericPropertyEditor3)
        Me.tabConfigurationSensor.Controls.Add(Me.npeLuxOffset)
        Me.tabConfigurationSensor.Controls.Add(Me.NumericPropertyEditor2)
        Me.tabConfigurationSensor.Location = New System.Drawing.Point(4, 22)
        Me.tabConfigurationSensor.Name = "tabConfigurationSensor"
        Me.tabConfigurationSensor.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfigurationSensor.Size = New System.Drawing.Size(406, 114)
        Me.tabConfigurationSensor.TabIndex = 2
        Me.tabConfigurationSensor.Text = "Sensor Configuration"
        Me.tabConfigurationSensor.UseVisualStyleBackColor = True
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(8, 69)
        Me.NumericPropertyEditor3.MaximumValue = 10.0R
        Me.NumericPropertyEditor3.MinimumValue = 1.0R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "MotionSensitivity"
        Me.NumericPropertyEditor3.PropertyName = "Motion sensitivity:"
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(392, 23)
        Me.NumericPropertyEditor3.TabIndex = 11
        Me.NumericPropertyEditor3.UnitsChangeable = False
        Me.NumericPropertyEditor3.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'npeLuxOffset
        '
        Me.npeLuxOffset.Location = New System.Drawing.Point(8, 42)
        Me.npeLuxOffset.MaximumValue = 500.0R
        Me.npeLuxOffset.MinimumValue = -500.0R
        Me.npeLuxOffset.Name = "npeLuxOffset"
        Me.npeLuxOffset.ObjectQuery = "LuxOffset"
        Me.npeLuxOffset.PropertyName = "Lux offset:"
        Me.npeLuxOffset.RangeVisible = False
        Me.npeLuxOffset.Size = New System.Drawing.Size(392, 23)
        Me.npeLuxOffset.TabIndex = 10
        Me.npeLuxOffset.UnitsChangeable = False
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(8, 15)
        Me.NumericPropertyEditor2.MaximumValue = Single.MaxValue
        Me.NumericPropertyEditor2.MinimumValue = Single.MinValue
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.ObjectQuery = "SensorTemperatureOffset"
        Me.NumericPropertyEditor2.PropertyName = "Temperature offset:"
        Me.NumericPropertyEditor2.RangeVisible = False
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(392, 23)
        Me.NumericPropertyEditor2.TabIndex = 8
        Me.NumericPropertyEditor2.UnitsChangeable = False
        '
        'tabConfigurationRemote
        '
        Me.tabConfigurationRemote.Controls.Add(Me.npeTimeout)
        Me.tabConfigurationRemote.Controls.Add(Me.npeOffset)
        Me.tabConfigurationRemote.Location = New System.Drawing.Point(4, 22)
        Me.tabConfigurationRemote.Name = "tabConfigurationRemote"
        Me.tabConfigurationRemote.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfigurationRemote.Size = New System.Drawing.Size(406, 114)
        Me.tabConfigurationRemote.TabIndex = 3
        Me.tabConfigurationRemote.Text = "Remote Configuration"
        Me.tabConfigurationRemote.UseVisualStyleBackColor = True
        '
        'npeTimeout
        '
        Me.npeTimeout.Location = New System.Drawing.Point(8, 42)
        Me.npeTimeout.MaximumValue = 4294967295.0R
        Me.npeTimeout.MinimumValue = 0.0R
        Me.npeTimeout.Name = "npeTimeout"
        Me.npeTimeout.NumericFormat = "#,0"
        Me.npeTimeout.ObjectQuery = "RemoteTimeout"
        Me.npeTimeout.PropertyName = "Timeout:"
        Me.npeTimeout.RangeVisible = False
        Me.npeTimeout.Size = New System.Drawing.Size(392, 23)
        Me.npeTimeout.TabIndex = 7
        Me.npeTimeout.UnitsChangeable = False
        '
        'npeOffset
        '
        Me.npeOffset.Location = New System.Drawing.Point(8, 15)
        Me.npeOffset.MaximumValue = Single.MaxValue
        Me.npeOffset.MinimumValue = Single.MinValue
        Me.npeOffset.Name = "npeOffset"
        Me.npeOffset.ObjectQuery = "RemoteTemperatureOffset"
        Me.npeOffset.PropertyName = "Temperature offset:"
        Me.npeOffset.RangeVisible = False
        Me.npeOffset.Size = New System.Drawing.Size(392, 23)
        Me.npeOffset.TabIndex = 6
        Me.npeOffset.UnitsChangeable = False
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ogbMultiSensorProps)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(406, 114)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ogbMultiSensorProps
        '
        Me.ogbMultiSensorProps.Controls.Add(Me.npeCovMinSendTime)
        Me.ogbMultiSensorProps.Controls.Add(Me.npeCovMaxSendTime)
        Me.ogbMultiSensorProps.Location = New System.Drawing.Point(6, 14)
        Me.ogbMultiSensorProps.Name = "ogbMultiSensorProps"
        Me.ogbMultiSensorProps.Size = New System.Drawing.Size(392, 82)
        Me.ogbMultiSensorProps.TabIndex = 3
        Me.ogbMultiSensorProps.TabStop = False
        '
        'npeCovMinSendTime
        '
        Me.npeCovMinSendTime.BackColor = System.Drawing.Color.Transparent
        Me.npeCovMinSendTime.CustomUnits = "s"
        Me.npeCovMinSendTime.Location = New System.Drawing.Point(11, 20)
        Me.npeCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMinSendTime.MaximumValue = 6553.5R
        Me.npeCovMinSendTime.MinimumValue = 0.0R
        Me.npeCovMinSendTime.Name = "npeCovMinSendTime"
        Me.npeCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.npeCovMinSendTime.PropertyName = "Min send time:"
        Me.npeCovMinSendTime.Size = New System.Drawing.Size(363, 25)
        Me.npeCovMinSendTime.TabIndex = 61
        Me.npeCovMinSendTime.UnitsChangeable = False
        '
        'npeCovMaxSendTime
        '
        Me.npeCovMaxSendTime.BackColor = System.Drawing.Color.Transparent
        Me.npeCovMaxSendTime.CustomUnits = "s"
        Me.npeCovMaxSendTime.Location = New System.Drawing.Point(11, 47)
        Me.npeCovMaxSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMaxSendTime.MaximumValue = 6553.5R
        Me.npeCovMaxSendTime.MinimumValue = 0.0R
        Me.npeCovMaxSendTime.Name = "npeCovMaxSendTime"
        Me.npeCovMaxSendTime.ObjectQuery = "CovPeriod"
        Me.npeCovMaxSendTime.PropertyName = "Max send time:"
        Me.npeCovMaxSendTime.Size = New System.Drawing.Size(363, 25)
        Me.npeCovMaxSendTime.TabIndex = 62
        Me.npeCovMaxSendTime.UnitsChangeable = False
        '
        'ShortStackMultiSensorConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(438, 196)
        Me.Controls.Add(Me.tabSmartButton)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "409")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "ShortStackMultiSensorConfiguration"
        Me.Controls.SetChildIndex(Me.tabSmartButton, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabSmartButton.ResumeLayout(False)
        Me.tabConfigurationSensor.ResumeLayout(False)
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeLuxOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabConfigurationRemote.ResumeLayout(False)
        CType(Me.npeTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ogbMultiSensorProps.ResumeLayout(False)
        CType(Me.npeCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCovMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabSmartButton As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents ogbMultiSensorProps As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCovMaxSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents tabConfigurationSensor As System.Windows.Forms.TabPage
    Friend WithEvents tabConfigurationRemote As System.Windows.Forms.TabPage
    Friend WithEvents npeTimeout As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeLuxOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Braretix.Network.Win.NumericPropertyEditor
End Class
End Namespace
