Namespace UIPlatforms.ShortStack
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
        Me.tabPidLoop = New System.Windows.Forms.TabControl()
        Me.tabConfiguration = New System.Windows.Forms.TabPage()
        Me.peAction = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peSaturationTimeHighLimit = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peOptionsSaturationTimeLowLimit = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peSaturationTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peRampTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peBias = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDeadBand = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDerivativeTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peIntegralTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peProportionalBand = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tabPidLoop.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        CType(Me.peSaturationTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peRampTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peBias, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peDeadBand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peDerivativeTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peIntegralTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peProportionalBand, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabPidLoop
        '
        Me.tabPidLoop.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabPidLoop.Controls.Add(Me.tabConfiguration)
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
        Me.peAction.ObjectQuery = "ReverseAction"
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
        Me.peSaturationTimeHighLimit.ObjectQuery = "SaturationTimeHighLimitEnable"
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
        Me.peOptionsSaturationTimeLowLimit.ObjectQuery = "SaturationTimeLowLimitEnable"
        Me.peOptionsSaturationTimeLowLimit.PropertyName = "Saturation time low limit enabled:"
        Me.peOptionsSaturationTimeLowLimit.Size = New System.Drawing.Size(322, 25)
        Me.peOptionsSaturationTimeLowLimit.TabIndex = 8
        '
        'peSaturationTime
        '
        Me.peSaturationTime.AutoResizePropertyNameInContainer = True
        Me.peSaturationTime.IgnoreOperationalState = False
        Me.peSaturationTime.Location = New System.Drawing.Point(6, 183)
        Me.peSaturationTime.MaximumValue = 65535.0R
        Me.peSaturationTime.MinimumValue = 0.0R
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
        Me.peRampTime.MaximumValue = 65535.0R
        Me.peRampTime.MinimumValue = 0.0R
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
        Me.peBias.MaximumValue = 100.0R
        Me.peBias.MinimumValue = 0.0R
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
        Me.peDeadBand.MaximumValue = 3.4028234663852886E+38R
        Me.peDeadBand.MinimumValue = 0.0R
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
        Me.peDerivativeTime.MaximumValue = 3.4028234663852886E+38R
        Me.peDerivativeTime.MinimumValue = 0.0R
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
        Me.peIntegralTime.MaximumValue = 3.4028234663852886E+38R
        Me.peIntegralTime.MinimumValue = 0.0R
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
        Me.peProportionalBand.MaximumValue = 3.4028234663852886E+38R
        Me.peProportionalBand.MinimumValue = 0.001R
        Me.peProportionalBand.Name = "peProportionalBand"
        Me.peProportionalBand.NumericFormat = "#,0.###"
        Me.peProportionalBand.ObjectQuery = "ProportionalBand"
        Me.peProportionalBand.PropertyName = "Proportional band:"
        Me.peProportionalBand.Size = New System.Drawing.Size(389, 25)
        Me.peProportionalBand.TabIndex = 0
        Me.peProportionalBand.UnitsChangeable = False
        Me.peProportionalBand.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
        '
        'PidLoopConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabPidLoop)
        Me.Name = "PidLoopConfigurator"
        Me.Size = New System.Drawing.Size(424, 329)
        Me.tabPidLoop.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        CType(Me.peSaturationTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peRampTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peBias, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peDeadBand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peDerivativeTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peIntegralTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peProportionalBand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabPidLoop As System.Windows.Forms.TabControl
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents peAction As Network.Win.BooleanPropertyEditor
    Friend WithEvents peSaturationTimeHighLimit As Network.Win.BooleanPropertyEditor
    Friend WithEvents peOptionsSaturationTimeLowLimit As Network.Win.BooleanPropertyEditor
    Friend WithEvents peSaturationTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peRampTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peBias As Network.Win.NumericPropertyEditor
    Friend WithEvents peDeadBand As Network.Win.NumericPropertyEditor
    Friend WithEvents peDerivativeTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peIntegralTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peProportionalBand As Network.Win.NumericPropertyEditor
End Class
End Namespace
