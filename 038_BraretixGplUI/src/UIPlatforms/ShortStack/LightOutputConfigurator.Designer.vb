Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LightOutputConfigurator
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tcLight = New System.Windows.Forms.TabControl()
        Me.tabLightOutput = New System.Windows.Forms.TabPage()
        Me.tabLonworksProps = New System.Windows.Forms.TabPage()
        Me.ogbInputLampValue = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeInputLampValueCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbInputRunHours = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeInputRunHoursCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbOutputLampValueFeedback = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeOutputLampValueFeedbackCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOutputLampValueFeedbackCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbOutputRunHours = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeOutputRunHoursCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOutputRunHoursCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbOutputLampValue = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeOutputLampValueCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOutputLampValueCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbCommonStatus = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeCommonCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeCommonCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.gbLight = New System.Windows.Forms.GroupBox()
        Me.oflpLightOutput = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.tcLight.SuspendLayout()
        Me.tabLightOutput.SuspendLayout()
        Me.tabLonworksProps.SuspendLayout()
        Me.ogbInputLampValue.SuspendLayout()
        CType(Me.npeInputLampValueCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbInputRunHours.SuspendLayout()
        CType(Me.npeInputRunHoursCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbOutputLampValueFeedback.SuspendLayout()
        CType(Me.npeOutputLampValueFeedbackCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOutputLampValueFeedbackCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbOutputRunHours.SuspendLayout()
        CType(Me.npeOutputRunHoursCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOutputRunHoursCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbOutputLampValue.SuspendLayout()
        CType(Me.npeOutputLampValueCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOutputLampValueCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbCommonStatus.SuspendLayout()
        CType(Me.npeCommonCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCommonCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbLight.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcLight
        '
        Me.tcLight.Controls.Add(Me.tabLightOutput)
        Me.tcLight.Controls.Add(Me.tabLonworksProps)
        Me.tcLight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcLight.Location = New System.Drawing.Point(0, 0)
        Me.tcLight.Name = "tcLight"
        Me.tcLight.SelectedIndex = 0
        Me.tcLight.Size = New System.Drawing.Size(446, 505)
        Me.tcLight.TabIndex = 3
        '
        'tabLightOutput
        '
        Me.tabLightOutput.AutoScroll = True
        Me.tabLightOutput.BackColor = System.Drawing.Color.White
        Me.tabLightOutput.Controls.Add(Me.gbLight)
        Me.tabLightOutput.Location = New System.Drawing.Point(4, 22)
        Me.tabLightOutput.Name = "tabLightOutput"
        Me.tabLightOutput.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabLightOutput.Size = New System.Drawing.Size(438, 479)
        Me.tabLightOutput.TabIndex = 0
        Me.tabLightOutput.Text = "Light Output"
        '
        'tabLonworksProps
        '
        Me.tabLonworksProps.AutoScroll = True
        Me.tabLonworksProps.BackColor = System.Drawing.Color.White
        Me.tabLonworksProps.Controls.Add(Me.ogbInputLampValue)
        Me.tabLonworksProps.Controls.Add(Me.ogbInputRunHours)
        Me.tabLonworksProps.Controls.Add(Me.ogbOutputLampValueFeedback)
        Me.tabLonworksProps.Controls.Add(Me.ogbCommonStatus)
        Me.tabLonworksProps.Controls.Add(Me.ogbOutputRunHours)
        Me.tabLonworksProps.Controls.Add(Me.ogbOutputLampValue)
        Me.tabLonworksProps.Location = New System.Drawing.Point(4, 22)
        Me.tabLonworksProps.Name = "tabLonworksProps"
        Me.tabLonworksProps.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabLonworksProps.Size = New System.Drawing.Size(438, 479)
        Me.tabLonworksProps.TabIndex = 1
        Me.tabLonworksProps.Text = "Lonworks Properties"
        '
        'ogbInputLampValue
        '
        Me.ogbInputLampValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbInputLampValue.Controls.Add(Me.npeInputLampValueCovPeriod)
        Me.ogbInputLampValue.Location = New System.Drawing.Point(6, 9)
        Me.ogbInputLampValue.Name = "ogbInputLampValue"
        Me.ogbInputLampValue.Size = New System.Drawing.Size(425, 52)
        Me.ogbInputLampValue.TabIndex = 1
        Me.ogbInputLampValue.TabStop = False
        Me.ogbInputLampValue.Text = "nviLampValue"
        '
        'npeInputLampValueCovPeriod
        '
        Me.npeInputLampValueCovPeriod.Location = New System.Drawing.Point(10, 19)
        Me.npeInputLampValueCovPeriod.MaximumValue = 6553.5R
        Me.npeInputLampValueCovPeriod.MinimumValue = 0R
        Me.npeInputLampValueCovPeriod.Name = "npeInputLampValueCovPeriod"
        Me.npeInputLampValueCovPeriod.ObjectQuery = "InputLampValueCovPeriod"
        Me.npeInputLampValueCovPeriod.PropertyName = "Max receive time:"
        Me.npeInputLampValueCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeInputLampValueCovPeriod.TabIndex = 3
        Me.npeInputLampValueCovPeriod.UnitsChangeable = False
        '
        'ogbInputRunHours
        '
        Me.ogbInputRunHours.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbInputRunHours.Controls.Add(Me.npeInputRunHoursCovPeriod)
        Me.ogbInputRunHours.Location = New System.Drawing.Point(6, 67)
        Me.ogbInputRunHours.Name = "ogbInputRunHours"
        Me.ogbInputRunHours.Size = New System.Drawing.Size(425, 52)
        Me.ogbInputRunHours.TabIndex = 4
        Me.ogbInputRunHours.TabStop = False
        Me.ogbInputRunHours.Text = "nviRunHours"
        '
        'npeInputRunHoursCovPeriod
        '
        Me.npeInputRunHoursCovPeriod.Location = New System.Drawing.Point(10, 19)
        Me.npeInputRunHoursCovPeriod.MaximumValue = 6553.5R
        Me.npeInputRunHoursCovPeriod.MinimumValue = 0R
        Me.npeInputRunHoursCovPeriod.Name = "npeInputRunHoursCovPeriod"
        Me.npeInputRunHoursCovPeriod.ObjectQuery = "InputRunHoursCovPeriod"
        Me.npeInputRunHoursCovPeriod.PropertyName = "Max receive time:"
        Me.npeInputRunHoursCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeInputRunHoursCovPeriod.TabIndex = 3
        Me.npeInputRunHoursCovPeriod.UnitsChangeable = False
        '
        'ogbOutputLampValueFeedback
        '
        Me.ogbOutputLampValueFeedback.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbOutputLampValueFeedback.Controls.Add(Me.npeOutputLampValueFeedbackCovPeriod)
        Me.ogbOutputLampValueFeedback.Controls.Add(Me.npeOutputLampValueFeedbackCovMinSendTime)
        Me.ogbOutputLampValueFeedback.Location = New System.Drawing.Point(6, 125)
        Me.ogbOutputLampValueFeedback.Name = "ogbOutputLampValueFeedback"
        Me.ogbOutputLampValueFeedback.Size = New System.Drawing.Size(425, 82)
        Me.ogbOutputLampValueFeedback.TabIndex = 2
        Me.ogbOutputLampValueFeedback.TabStop = False
        Me.ogbOutputLampValueFeedback.Text = "nvoLampValueFeedback"
        '
        'npeOutputLampValueFeedbackCovPeriod
        '
        Me.npeOutputLampValueFeedbackCovPeriod.Location = New System.Drawing.Point(10, 48)
        Me.npeOutputLampValueFeedbackCovPeriod.MaximumValue = 6553.5R
        Me.npeOutputLampValueFeedbackCovPeriod.MinimumValue = 0R
        Me.npeOutputLampValueFeedbackCovPeriod.Name = "npeOutputLampValueFeedbackCovPeriod"
        Me.npeOutputLampValueFeedbackCovPeriod.ObjectQuery = "OutputLampValueFeedbackCovPeriod"
        Me.npeOutputLampValueFeedbackCovPeriod.PropertyName = "Max send time:"
        Me.npeOutputLampValueFeedbackCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputLampValueFeedbackCovPeriod.TabIndex = 4
        Me.npeOutputLampValueFeedbackCovPeriod.UnitsChangeable = False
        '
        'npeOutputLampValueFeedbackCovMinSendTime
        '
        Me.npeOutputLampValueFeedbackCovMinSendTime.Location = New System.Drawing.Point(10, 20)
        Me.npeOutputLampValueFeedbackCovMinSendTime.MaximumValue = 6553.5R
        Me.npeOutputLampValueFeedbackCovMinSendTime.MinimumValue = 0R
        Me.npeOutputLampValueFeedbackCovMinSendTime.Name = "npeOutputLampValueFeedbackCovMinSendTime"
        Me.npeOutputLampValueFeedbackCovMinSendTime.ObjectQuery = "OutputLampValueFeedbackCovMinSendTime"
        Me.npeOutputLampValueFeedbackCovMinSendTime.PropertyName = "Min send time:"
        Me.npeOutputLampValueFeedbackCovMinSendTime.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputLampValueFeedbackCovMinSendTime.TabIndex = 3
        Me.npeOutputLampValueFeedbackCovMinSendTime.UnitsChangeable = False
        '
        'ogbOutputRunHours
        '
        Me.ogbOutputRunHours.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbOutputRunHours.Controls.Add(Me.npeOutputRunHoursCovPeriod)
        Me.ogbOutputRunHours.Controls.Add(Me.npeOutputRunHoursCovMinSendTime)
        Me.ogbOutputRunHours.Location = New System.Drawing.Point(6, 213)
        Me.ogbOutputRunHours.Name = "ogbOutputRunHours"
        Me.ogbOutputRunHours.Size = New System.Drawing.Size(425, 82)
        Me.ogbOutputRunHours.TabIndex = 3
        Me.ogbOutputRunHours.TabStop = False
        Me.ogbOutputRunHours.Text = "nvoRunHours"
        '
        'npeOutputRunHoursCovPeriod
        '
        Me.npeOutputRunHoursCovPeriod.Location = New System.Drawing.Point(10, 48)
        Me.npeOutputRunHoursCovPeriod.MaximumValue = 6553.5R
        Me.npeOutputRunHoursCovPeriod.MinimumValue = 0R
        Me.npeOutputRunHoursCovPeriod.Name = "npeOutputRunHoursCovPeriod"
        Me.npeOutputRunHoursCovPeriod.ObjectQuery = "OutputRunHoursCovPeriod"
        Me.npeOutputRunHoursCovPeriod.PropertyName = "Max send time:"
        Me.npeOutputRunHoursCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputRunHoursCovPeriod.TabIndex = 4
        Me.npeOutputRunHoursCovPeriod.UnitsChangeable = False
        '
        'npeOutputRunHoursCovMinSendTime
        '
        Me.npeOutputRunHoursCovMinSendTime.Location = New System.Drawing.Point(10, 20)
        Me.npeOutputRunHoursCovMinSendTime.MaximumValue = 6553.5R
        Me.npeOutputRunHoursCovMinSendTime.MinimumValue = 0R
        Me.npeOutputRunHoursCovMinSendTime.Name = "npeOutputRunHoursCovMinSendTime"
        Me.npeOutputRunHoursCovMinSendTime.ObjectQuery = "OutputRunHoursCovMinSendTime"
        Me.npeOutputRunHoursCovMinSendTime.PropertyName = "Min send time:"
        Me.npeOutputRunHoursCovMinSendTime.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputRunHoursCovMinSendTime.TabIndex = 3
        Me.npeOutputRunHoursCovMinSendTime.UnitsChangeable = False
        '
        'ogbOutputLampValue
        '
        Me.ogbOutputLampValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbOutputLampValue.Controls.Add(Me.npeOutputLampValueCovPeriod)
        Me.ogbOutputLampValue.Controls.Add(Me.npeOutputLampValueCovMinSendTime)
        Me.ogbOutputLampValue.Location = New System.Drawing.Point(6, 301)
        Me.ogbOutputLampValue.Name = "ogbOutputLampValue"
        Me.ogbOutputLampValue.Size = New System.Drawing.Size(425, 82)
        Me.ogbOutputLampValue.TabIndex = 5
        Me.ogbOutputLampValue.TabStop = False
        Me.ogbOutputLampValue.Text = "nvoLampValue"
        '
        'npeOutputLampValueCovPeriod
        '
        Me.npeOutputLampValueCovPeriod.Location = New System.Drawing.Point(10, 48)
        Me.npeOutputLampValueCovPeriod.MaximumValue = 6553.5R
        Me.npeOutputLampValueCovPeriod.MinimumValue = 0R
        Me.npeOutputLampValueCovPeriod.Name = "npeOutputLampValueCovPeriod"
        Me.npeOutputLampValueCovPeriod.ObjectQuery = "OutputLampValueCovPeriod"
        Me.npeOutputLampValueCovPeriod.PropertyName = "Max send time:"
        Me.npeOutputLampValueCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputLampValueCovPeriod.TabIndex = 4
        Me.npeOutputLampValueCovPeriod.UnitsChangeable = False
        '
        'npeOutputLampValueCovMinSendTime
        '
        Me.npeOutputLampValueCovMinSendTime.Location = New System.Drawing.Point(10, 20)
        Me.npeOutputLampValueCovMinSendTime.MaximumValue = 6553.5R
        Me.npeOutputLampValueCovMinSendTime.MinimumValue = 0R
        Me.npeOutputLampValueCovMinSendTime.Name = "npeOutputLampValueCovMinSendTime"
        Me.npeOutputLampValueCovMinSendTime.ObjectQuery = "OutputLampValueCovMinSendTime"
        Me.npeOutputLampValueCovMinSendTime.PropertyName = "Min send time:"
        Me.npeOutputLampValueCovMinSendTime.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputLampValueCovMinSendTime.TabIndex = 3
        Me.npeOutputLampValueCovMinSendTime.UnitsChangeable = False
        '
        'ogbCommonStatus
        '
        Me.ogbCommonStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbCommonStatus.Controls.Add(Me.npeCommonCovPeriod)
        Me.ogbCommonStatus.Controls.Add(Me.npeCommonCovMinSendTime)
        Me.ogbCommonStatus.Location = New System.Drawing.Point(6, 389)
        Me.ogbCommonStatus.Name = "ogbCommonStatus"
        Me.ogbCommonStatus.Size = New System.Drawing.Size(425, 82)
        Me.ogbCommonStatus.TabIndex = 6
        Me.ogbCommonStatus.TabStop = False
        Me.ogbCommonStatus.Text = "nvoStatus"
        '
        'npeCommonCovPeriod
        '
        Me.npeCommonCovPeriod.Location = New System.Drawing.Point(10, 48)
        Me.npeCommonCovPeriod.MaximumValue = 6553.5R
        Me.npeCommonCovPeriod.MinimumValue = 0R
        Me.npeCommonCovPeriod.Name = "npeCommonCovPeriod"
        Me.npeCommonCovPeriod.ObjectQuery = "CovPeriod"
        Me.npeCommonCovPeriod.PropertyName = "Max send time:"
        Me.npeCommonCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeCommonCovPeriod.TabIndex = 4
        Me.npeCommonCovPeriod.UnitsChangeable = False
        '
        'npeCommonCovMinSendTime
        '
        Me.npeCommonCovMinSendTime.Location = New System.Drawing.Point(10, 20)
        Me.npeCommonCovMinSendTime.MaximumValue = 6553.5R
        Me.npeCommonCovMinSendTime.MinimumValue = 0R
        Me.npeCommonCovMinSendTime.Name = "npeCommonCovMinSendTime"
        Me.npeCommonCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.npeCommonCovMinSendTime.PropertyName = "Min send time:"
        Me.npeCommonCovMinSendTime.Size = New System.Drawing.Size(344, 25)
        Me.npeCommonCovMinSendTime.TabIndex = 3
        Me.npeCommonCovMinSendTime.UnitsChangeable = False
        '
        'gbLight
        '
        Me.gbLight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbLight.AutoSize = True
        Me.gbLight.Controls.Add(Me.oflpLightOutput)
        Me.gbLight.Location = New System.Drawing.Point(6, 9)
        Me.gbLight.Name = "gbLight"
        Me.gbLight.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbLight.Size = New System.Drawing.Size(425, 36)
        Me.gbLight.TabIndex = 9
        Me.gbLight.TabStop = False
        Me.gbLight.Text = "Light"
        '
        'oflpLightOutput
        '
        Me.oflpLightOutput.AutoSize = True
        Me.oflpLightOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.oflpLightOutput.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.oflpLightOutput.Location = New System.Drawing.Point(3, 16)
        Me.oflpLightOutput.Name = "oflpLightOutput"
        Me.oflpLightOutput.Padding = New System.Windows.Forms.Padding(3)
        Me.oflpLightOutput.Size = New System.Drawing.Size(419, 12)
        Me.oflpLightOutput.TabIndex = 7
        '
        'LightOutputConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tcLight)
        Me.Name = "LightOutputConfigurator"
        Me.Size = New System.Drawing.Size(446, 505)
        Me.tcLight.ResumeLayout(False)
        Me.tabLightOutput.ResumeLayout(False)
        Me.tabLightOutput.PerformLayout()
        Me.tabLonworksProps.ResumeLayout(False)
        Me.ogbInputLampValue.ResumeLayout(False)
        CType(Me.npeInputLampValueCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbInputRunHours.ResumeLayout(False)
        CType(Me.npeInputRunHoursCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbOutputLampValueFeedback.ResumeLayout(False)
        CType(Me.npeOutputLampValueFeedbackCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOutputLampValueFeedbackCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbOutputRunHours.ResumeLayout(False)
        CType(Me.npeOutputRunHoursCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOutputRunHoursCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbOutputLampValue.ResumeLayout(False)
        CType(Me.npeOutputLampValueCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOutputLampValueCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbCommonStatus.ResumeLayout(False)
        CType(Me.npeCommonCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCommonCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbLight.ResumeLayout(False)
        Me.gbLight.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcLight As TabControl
    Friend WithEvents tabLightOutput As TabPage
    Friend WithEvents tabLonworksProps As TabPage
    Friend WithEvents ogbInputLampValue As Network.Win.ObjectGroupBox
    Friend WithEvents npeInputLampValueCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOutputLampValueFeedback As Network.Win.ObjectGroupBox
    Friend WithEvents npeOutputLampValueFeedbackCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents npeOutputLampValueFeedbackCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOutputRunHours As Network.Win.ObjectGroupBox
    Friend WithEvents npeOutputRunHoursCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents npeOutputRunHoursCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbInputRunHours As Network.Win.ObjectGroupBox
    Friend WithEvents npeInputRunHoursCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOutputLampValue As Network.Win.ObjectGroupBox
    Friend WithEvents npeOutputLampValueCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents npeOutputLampValueCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbCommonStatus As Network.Win.ObjectGroupBox
    Friend WithEvents npeCommonCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents npeCommonCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents gbLight As GroupBox
    Friend WithEvents oflpLightOutput As Network.Win.ObjectFlowLayoutPanel
End Class
End Namespace
