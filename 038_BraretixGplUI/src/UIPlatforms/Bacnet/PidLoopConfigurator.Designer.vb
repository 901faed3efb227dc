Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PidLoopConfigurator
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
      Me.ObjectPanel1 = New Braretix.Network.Win.ObjectPanel
      Me.tabPidLoop = New System.Windows.Forms.TabControl
      Me.tabConfiguration = New System.Windows.Forms.TabPage
      Me.peAction = New Braretix.Network.Win.BooleanPropertyEditor
      Me.peSaturationTimeHighLimit = New Braretix.Network.Win.BooleanPropertyEditor
      Me.peOptionsSaturationTimeLowLimit = New Braretix.Network.Win.BooleanPropertyEditor
      Me.peSaturationTime = New Braretix.Network.Win.NumericPropertyEditor
      Me.peRampTime = New Braretix.Network.Win.NumericPropertyEditor
      Me.peBias = New Braretix.Network.Win.NumericPropertyEditor
      Me.peDeadBand = New Braretix.Network.Win.NumericPropertyEditor
      Me.peDerivativeTime = New Braretix.Network.Win.NumericPropertyEditor
      Me.peIntegralTime = New Braretix.Network.Win.NumericPropertyEditor
      Me.peProportionalBand = New Braretix.Network.Win.NumericPropertyEditor
      Me.tabBacnetProps = New System.Windows.Forms.TabPage
      Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor
      Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor
      Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor
      Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor
      Me.peUnit = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
      Me.ObjectPanel1.SuspendLayout()
      Me.tabPidLoop.SuspendLayout()
      Me.tabConfiguration.SuspendLayout()
      CType(Me.peSaturationTime, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peRampTime, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peBias, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peDeadBand, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peDerivativeTime, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peIntegralTime, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peProportionalBand, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.tabBacnetProps.SuspendLayout()
      CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'ObjectPanel1
      '
      Me.ObjectPanel1.Controls.Add(Me.tabPidLoop)
      Me.ObjectPanel1.Dock = System.Windows.Forms.DockStyle.Fill
      Me.ObjectPanel1.Location = New System.Drawing.Point(0, 0)
      Me.ObjectPanel1.Name = "ObjectPanel1"
      Me.ObjectPanel1.Size = New System.Drawing.Size(424, 329)
      Me.ObjectPanel1.TabIndex = 3
      '
      'tabPidLoop
      '
      Me.tabPidLoop.Controls.Add(Me.tabConfiguration)
      Me.tabPidLoop.Controls.Add(Me.tabBacnetProps)
      Me.tabPidLoop.Dock = System.Windows.Forms.DockStyle.Fill
      Me.tabPidLoop.Location = New System.Drawing.Point(0, 0)
      Me.tabPidLoop.Name = "tabPidLoop"
      Me.tabPidLoop.SelectedIndex = 0
      Me.tabPidLoop.Size = New System.Drawing.Size(424, 329)
      Me.tabPidLoop.TabIndex = 2
      '
      'tabConfiguration
      '
      Me.tabConfiguration.Controls.Add(Me.peAction)
      Me.tabConfiguration.Controls.Add(Me.peSaturationTimeHighLimit)
      Me.tabConfiguration.Controls.Add(Me.peOptionsSaturationTimeLowLimit)
      Me.tabConfiguration.Controls.Add(Me.peSaturationTime)
      Me.tabConfiguration.Controls.Add(Me.peRampTime)
      Me.tabConfiguration.Controls.Add(Me.peBias)
      Me.tabConfiguration.Controls.Add(Me.peDeadBand)
      Me.tabConfiguration.Controls.Add(Me.peDerivativeTime)
      Me.tabConfiguration.Controls.Add(Me.peIntegralTime)
      Me.tabConfiguration.Controls.Add(Me.peProportionalBand)
      Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
      Me.tabConfiguration.Name = "tabConfiguration"
      Me.tabConfiguration.Size = New System.Drawing.Size(416, 303)
      Me.tabConfiguration.TabIndex = 2
      Me.tabConfiguration.Text = "Configuration"
      Me.tabConfiguration.UseVisualStyleBackColor = True
      '
      'peAction
      '
      Me.peAction.AutoResizePropertyNameInContainer = True
      Me.peAction.IgnoreOperationalState = False
      Me.peAction.Location = New System.Drawing.Point(6, 211)
      Me.peAction.Name = "peAction"
      Me.peAction.ObjectQuery = "Options/Value(0)"
      Me.peAction.PropertyName = "Reverse action:"
      Me.peAction.Size = New System.Drawing.Size(322, 25)
      Me.peAction.TabIndex = 7
      '
      'peSaturationTimeHighLimit
      '
      Me.peSaturationTimeHighLimit.AutoResizePropertyNameInContainer = True
      Me.peSaturationTimeHighLimit.IgnoreOperationalState = False
      Me.peSaturationTimeHighLimit.Location = New System.Drawing.Point(6, 267)
      Me.peSaturationTimeHighLimit.Name = "peSaturationTimeHighLimit"
      Me.peSaturationTimeHighLimit.ObjectQuery = "Options/Value(2)"
      Me.peSaturationTimeHighLimit.PropertyName = "Saturation time high limit enabled:"
      Me.peSaturationTimeHighLimit.Size = New System.Drawing.Size(322, 25)
      Me.peSaturationTimeHighLimit.TabIndex = 9
      '
      'peOptionsSaturationTimeLowLimit
      '
      Me.peOptionsSaturationTimeLowLimit.AutoResizePropertyNameInContainer = True
      Me.peOptionsSaturationTimeLowLimit.IgnoreOperationalState = False
      Me.peOptionsSaturationTimeLowLimit.Location = New System.Drawing.Point(6, 239)
      Me.peOptionsSaturationTimeLowLimit.Name = "peOptionsSaturationTimeLowLimit"
      Me.peOptionsSaturationTimeLowLimit.ObjectQuery = "Options/Value(1)"
      Me.peOptionsSaturationTimeLowLimit.PropertyName = "Saturation time low limit enabled:"
      Me.peOptionsSaturationTimeLowLimit.Size = New System.Drawing.Size(322, 25)
      Me.peOptionsSaturationTimeLowLimit.TabIndex = 8
      '
      'peSaturationTime
      '
      Me.peSaturationTime.AutoResizePropertyNameInContainer = True
      Me.peSaturationTime.IgnoreOperationalState = False
      Me.peSaturationTime.Location = New System.Drawing.Point(6, 183)
      Me.peSaturationTime.MaximumValue = 65535
      Me.peSaturationTime.MinimumValue = 0
      Me.peSaturationTime.Name = "peSaturationTime"
      Me.peSaturationTime.ObjectQuery = "SaturationTime"
      Me.peSaturationTime.PropertyName = "Saturation time:"
      Me.peSaturationTime.Size = New System.Drawing.Size(389, 25)
      Me.peSaturationTime.TabIndex = 6
      Me.peSaturationTime.UnitsChangeable = False
      '
      'peRampTime
      '
      Me.peRampTime.AutoResizePropertyNameInContainer = True
      Me.peRampTime.IgnoreOperationalState = False
      Me.peRampTime.Location = New System.Drawing.Point(6, 154)
      Me.peRampTime.MaximumValue = 65535
      Me.peRampTime.MinimumValue = 0
      Me.peRampTime.Name = "peRampTime"
      Me.peRampTime.ObjectQuery = "RampTime"
      Me.peRampTime.PropertyName = "Ramp time:"
      Me.peRampTime.Size = New System.Drawing.Size(389, 25)
      Me.peRampTime.TabIndex = 5
      Me.peRampTime.UnitsChangeable = False
      '
      'peBias
      '
      Me.peBias.AutoResizePropertyNameInContainer = True
      Me.peBias.IgnoreOperationalState = False
      Me.peBias.Location = New System.Drawing.Point(6, 125)
      Me.peBias.MaximumValue = 100
      Me.peBias.MinimumValue = 0
      Me.peBias.Name = "peBias"
      Me.peBias.ObjectQuery = "Bias"
      Me.peBias.PropertyName = "Bias:"
      Me.peBias.Size = New System.Drawing.Size(390, 25)
      Me.peBias.TabIndex = 4
      Me.peBias.UnitsChangeable = False
      '
      'peDeadBand
      '
      Me.peDeadBand.AutoResizePropertyNameInContainer = True
      Me.peDeadBand.IgnoreOperationalState = False
      Me.peDeadBand.Location = New System.Drawing.Point(6, 97)
      Me.peDeadBand.MaximumValue = 3.4028234663852886E+38
      Me.peDeadBand.MinimumValue = 0
      Me.peDeadBand.Name = "peDeadBand"
      Me.peDeadBand.ObjectQuery = "DeadBand"
      Me.peDeadBand.PropertyName = "Deadband:"
      Me.peDeadBand.Size = New System.Drawing.Size(388, 25)
      Me.peDeadBand.TabIndex = 3
      Me.peDeadBand.UnitsChangeable = False
      Me.peDeadBand.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
      '
      'peDerivativeTime
      '
      Me.peDerivativeTime.AutoResizePropertyNameInContainer = True
      Me.peDerivativeTime.IgnoreOperationalState = False
      Me.peDerivativeTime.Location = New System.Drawing.Point(6, 69)
      Me.peDerivativeTime.MaximumValue = 3.4028234663852886E+38
      Me.peDerivativeTime.MinimumValue = 0
      Me.peDerivativeTime.Name = "peDerivativeTime"
      Me.peDerivativeTime.ObjectQuery = "DerivativeTime"
      Me.peDerivativeTime.PropertyName = "Derivative time:"
      Me.peDerivativeTime.Size = New System.Drawing.Size(389, 25)
      Me.peDerivativeTime.TabIndex = 2
      Me.peDerivativeTime.UnitsChangeable = False
      '
      'peIntegralTime
      '
      Me.peIntegralTime.AutoResizePropertyNameInContainer = True
      Me.peIntegralTime.IgnoreOperationalState = False
      Me.peIntegralTime.Location = New System.Drawing.Point(6, 41)
      Me.peIntegralTime.MaximumValue = 3.4028234663852886E+38
      Me.peIntegralTime.MinimumValue = 0
      Me.peIntegralTime.Name = "peIntegralTime"
      Me.peIntegralTime.ObjectQuery = "IntegralTime"
      Me.peIntegralTime.PropertyName = "Integral time:"
      Me.peIntegralTime.Size = New System.Drawing.Size(388, 25)
      Me.peIntegralTime.TabIndex = 1
      Me.peIntegralTime.UnitsChangeable = False
      '
      'peProportionalBand
      '
      Me.peProportionalBand.AutoResizePropertyNameInContainer = True
      Me.peProportionalBand.IgnoreOperationalState = False
      Me.peProportionalBand.Location = New System.Drawing.Point(6, 13)
      Me.peProportionalBand.MaximumValue = 3.4028234663852886E+38
      Me.peProportionalBand.MinimumValue = 0.001
      Me.peProportionalBand.Name = "peProportionalBand"
      Me.peProportionalBand.NumericFormat = "#,0.###"
      Me.peProportionalBand.ObjectQuery = "ProportionalBand"
      Me.peProportionalBand.PropertyName = "Proportional band:"
      Me.peProportionalBand.Size = New System.Drawing.Size(389, 25)
      Me.peProportionalBand.TabIndex = 0
      Me.peProportionalBand.UnitsChangeable = False
      Me.peProportionalBand.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
      '
      'tabBacnetProps
      '
      Me.tabBacnetProps.Controls.Add(Me.peObjectName)
      Me.tabBacnetProps.Controls.Add(Me.peCovIncrement)
      Me.tabBacnetProps.Controls.Add(Me.peCovMinSendTime)
      Me.tabBacnetProps.Controls.Add(Me.peCovPeriod)
      Me.tabBacnetProps.Controls.Add(Me.peUnit)
      Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
      Me.tabBacnetProps.Name = "tabBacnetProps"
      Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3)
      Me.tabBacnetProps.Size = New System.Drawing.Size(416, 303)
      Me.tabBacnetProps.TabIndex = 1
      Me.tabBacnetProps.Text = "BACnet Properties"
      Me.tabBacnetProps.UseVisualStyleBackColor = True
      '
      'peObjectName
      '
      Me.peObjectName.AutoResizePropertyNameInContainer = True
      Me.peObjectName.IgnoreOperationalState = False
      Me.peObjectName.Location = New System.Drawing.Point(6, 13)
      Me.peObjectName.MaxLength = 32767
      Me.peObjectName.Name = "peObjectName"
      Me.peObjectName.ObjectQuery = "ObjectName"
      Me.peObjectName.PropertyName = "Object name:"
      Me.peObjectName.Size = New System.Drawing.Size(408, 25)
      Me.peObjectName.TabIndex = 0
      '
      'peCovIncrement
      '
      Me.peCovIncrement.AutoResizePropertyNameInContainer = True
      Me.peCovIncrement.IgnoreOperationalState = False
      Me.peCovIncrement.Location = New System.Drawing.Point(6, 132)
      Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
      Me.peCovIncrement.MaximumValue = 1000000
      Me.peCovIncrement.MinimumValue = -1000000
      Me.peCovIncrement.Name = "peCovIncrement"
      Me.peCovIncrement.ObjectQuery = "CovIncrement"
      Me.peCovIncrement.PropertyName = "COV increment:"
      Me.peCovIncrement.RangeVisible = False
      Me.peCovIncrement.Size = New System.Drawing.Size(395, 25)
      Me.peCovIncrement.TabIndex = 4
      Me.peCovIncrement.UnitsChangeable = False
      '
      'peCovMinSendTime
      '
      Me.peCovMinSendTime.AutoResizePropertyNameInContainer = True
      Me.peCovMinSendTime.IgnoreOperationalState = False
      Me.peCovMinSendTime.Location = New System.Drawing.Point(6, 72)
      Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
      Me.peCovMinSendTime.MaximumValue = 65535
      Me.peCovMinSendTime.MinimumValue = 0
      Me.peCovMinSendTime.Name = "peCovMinSendTime"
      Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
      Me.peCovMinSendTime.PropertyName = "COV min send time:"
      Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
      Me.peCovMinSendTime.TabIndex = 2
      Me.peCovMinSendTime.UnitsChangeable = False
      '
      'peCovPeriod
      '
      Me.peCovPeriod.AutoResizePropertyNameInContainer = True
      Me.peCovPeriod.IgnoreOperationalState = False
      Me.peCovPeriod.Location = New System.Drawing.Point(6, 101)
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
      'peUnit
      '
      Me.peUnit.AutoResizePropertyNameInContainer = True
      Me.peUnit.IgnoreOperationalState = False
      Me.peUnit.Location = New System.Drawing.Point(6, 43)
      Me.peUnit.Name = "peUnit"
      Me.peUnit.ObjectQuery = "ObjectUnit"
      Me.peUnit.PropertyName = "Object unit:"
      Me.peUnit.Size = New System.Drawing.Size(410, 25)
      Me.peUnit.TabIndex = 1
      Me.peUnit.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
      '
      'PidLoopConfigurator
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Controls.Add(Me.ObjectPanel1)
      Me.Name = "PidLoopConfigurator"
      Me.Size = New System.Drawing.Size(424, 329)
      Me.ObjectPanel1.ResumeLayout(False)
      Me.tabPidLoop.ResumeLayout(False)
      Me.tabConfiguration.ResumeLayout(False)
      CType(Me.peSaturationTime, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peRampTime, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peBias, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peDeadBand, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peDerivativeTime, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peIntegralTime, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peProportionalBand, System.ComponentModel.ISupportInitialize).EndInit()
      Me.tabBacnetProps.ResumeLayout(False)
      CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

    End Sub
    Friend WithEvents peUnit As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peAction As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents peSaturationTimeHighLimit As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents peOptionsSaturationTimeLowLimit As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents peSaturationTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peRampTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peBias As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peDeadBand As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peDerivativeTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peProportionalBand As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents peIntegralTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents tabPidLoop As System.Windows.Forms.TabControl
    Friend WithEvents ObjectPanel1 As Braretix.Network.Win.ObjectPanel

End Class
End Namespace
