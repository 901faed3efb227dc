Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SunblindOutputConfigurator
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
        Me.tcSunblind = New System.Windows.Forms.TabControl()
        Me.tabSunblindOutput = New System.Windows.Forms.TabPage()
        Me.gbGeneral = New System.Windows.Forms.GroupBox()
        Me.oflpGeneral = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.gbRotation = New System.Windows.Forms.GroupBox()
        Me.oflpRotation = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.gbTranslation = New System.Windows.Forms.GroupBox()
        Me.oflpTranslation = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.tabLonworksProps = New System.Windows.Forms.TabPage()
        Me.ogbInputSblndSet = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeInputSunblindSettingCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbOutputSblndSetFwd = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeOutputSunblindSettingFwdCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOutputSunblindSettingFwdCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbOutputSblndStatus = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeOutputSunblindStatusCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOutputSunblindStatusCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbCommonStatus = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeCommonCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeCommonCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tcSunblind.SuspendLayout()
        Me.tabSunblindOutput.SuspendLayout()
        Me.gbGeneral.SuspendLayout()
        Me.gbRotation.SuspendLayout()
        Me.gbTranslation.SuspendLayout()
        Me.tabLonworksProps.SuspendLayout()
        Me.ogbInputSblndSet.SuspendLayout()
        CType(Me.npeInputSunblindSettingCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbOutputSblndSetFwd.SuspendLayout()
        CType(Me.npeOutputSunblindSettingFwdCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOutputSunblindSettingFwdCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbOutputSblndStatus.SuspendLayout()
        CType(Me.npeOutputSunblindStatusCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOutputSunblindStatusCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbCommonStatus.SuspendLayout()
        CType(Me.npeCommonCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCommonCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcSunblind
        '
        Me.tcSunblind.Controls.Add(Me.tabSunblindOutput)
        Me.tcSunblind.Controls.Add(Me.tabLonworksProps)
        Me.tcSunblind.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcSunblind.Location = New System.Drawing.Point(0, 0)
        Me.tcSunblind.Name = "tcSunblind"
        Me.tcSunblind.SelectedIndex = 0
        Me.tcSunblind.Size = New System.Drawing.Size(456, 356)
        Me.tcSunblind.TabIndex = 3
        '
        'tabSunblindOutput
        '
        Me.tabSunblindOutput.BackColor = System.Drawing.Color.White
        Me.tabSunblindOutput.Controls.Add(Me.gbGeneral)
        Me.tabSunblindOutput.Controls.Add(Me.gbRotation)
        Me.tabSunblindOutput.Controls.Add(Me.gbTranslation)
        Me.tabSunblindOutput.Location = New System.Drawing.Point(4, 22)
        Me.tabSunblindOutput.Name = "tabSunblindOutput"
        Me.tabSunblindOutput.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabSunblindOutput.Size = New System.Drawing.Size(448, 330)
        Me.tabSunblindOutput.TabIndex = 0
        Me.tabSunblindOutput.Text = "Sunblind Output"
        '
        'gbGeneral
        '
        Me.gbGeneral.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbGeneral.AutoSize = True
        Me.gbGeneral.Controls.Add(Me.oflpGeneral)
        Me.gbGeneral.Location = New System.Drawing.Point(6, 81)
        Me.gbGeneral.Name = "gbGeneral"
        Me.gbGeneral.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbGeneral.Size = New System.Drawing.Size(435, 30)
        Me.gbGeneral.TabIndex = 11
        Me.gbGeneral.TabStop = False
        Me.gbGeneral.Text = "General"
        '
        'oflpGeneral
        '
        Me.oflpGeneral.AutoSize = True
        Me.oflpGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.oflpGeneral.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.oflpGeneral.Location = New System.Drawing.Point(3, 16)
        Me.oflpGeneral.Name = "oflpGeneral"
        Me.oflpGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.oflpGeneral.Size = New System.Drawing.Size(429, 6)
        Me.oflpGeneral.TabIndex = 8
        Me.oflpGeneral.WrapContents = False
        '
        'gbRotation
        '
        Me.gbRotation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRotation.AutoSize = True
        Me.gbRotation.Controls.Add(Me.oflpRotation)
        Me.gbRotation.Location = New System.Drawing.Point(6, 45)
        Me.gbRotation.Name = "gbRotation"
        Me.gbRotation.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbRotation.Size = New System.Drawing.Size(435, 30)
        Me.gbRotation.TabIndex = 12
        Me.gbRotation.TabStop = False
        Me.gbRotation.Text = "Rotation"
        '
        'oflpRotation
        '
        Me.oflpRotation.AutoSize = True
        Me.oflpRotation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.oflpRotation.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.oflpRotation.Location = New System.Drawing.Point(3, 16)
        Me.oflpRotation.Name = "oflpRotation"
        Me.oflpRotation.Padding = New System.Windows.Forms.Padding(3)
        Me.oflpRotation.Size = New System.Drawing.Size(429, 6)
        Me.oflpRotation.TabIndex = 7
        Me.oflpRotation.WrapContents = False
        '
        'gbTranslation
        '
        Me.gbTranslation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbTranslation.AutoSize = True
        Me.gbTranslation.Controls.Add(Me.oflpTranslation)
        Me.gbTranslation.Location = New System.Drawing.Point(6, 9)
        Me.gbTranslation.Name = "gbTranslation"
        Me.gbTranslation.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbTranslation.Size = New System.Drawing.Size(435, 30)
        Me.gbTranslation.TabIndex = 10
        Me.gbTranslation.TabStop = False
        Me.gbTranslation.Text = "Translation"
        '
        'oflpTranslation
        '
        Me.oflpTranslation.AutoSize = True
        Me.oflpTranslation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.oflpTranslation.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.oflpTranslation.Location = New System.Drawing.Point(3, 16)
        Me.oflpTranslation.Name = "oflpTranslation"
        Me.oflpTranslation.Padding = New System.Windows.Forms.Padding(3)
        Me.oflpTranslation.Size = New System.Drawing.Size(429, 6)
        Me.oflpTranslation.TabIndex = 8
        Me.oflpTranslation.WrapContents = False
        '
        'tabLonworksProps
        '
        Me.tabLonworksProps.AutoScroll = True
        Me.tabLonworksProps.BackColor = System.Drawing.Color.White
        Me.tabLonworksProps.Controls.Add(Me.ogbInputSblndSet)
        Me.tabLonworksProps.Controls.Add(Me.ogbOutputSblndSetFwd)
        Me.tabLonworksProps.Controls.Add(Me.ogbOutputSblndStatus)
        Me.tabLonworksProps.Controls.Add(Me.ogbCommonStatus)
        Me.tabLonworksProps.Location = New System.Drawing.Point(4, 22)
        Me.tabLonworksProps.Name = "tabLonworksProps"
        Me.tabLonworksProps.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabLonworksProps.Size = New System.Drawing.Size(448, 330)
        Me.tabLonworksProps.TabIndex = 1
        Me.tabLonworksProps.Text = "Lonworks Properties"
        '
        'ogbInputSblndSet
        '
        Me.ogbInputSblndSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbInputSblndSet.Controls.Add(Me.npeInputSunblindSettingCovPeriod)
        Me.ogbInputSblndSet.Location = New System.Drawing.Point(6, 9)
        Me.ogbInputSblndSet.Name = "ogbInputSblndSet"
        Me.ogbInputSblndSet.Size = New System.Drawing.Size(435, 52)
        Me.ogbInputSblndSet.TabIndex = 7
        Me.ogbInputSblndSet.TabStop = False
        Me.ogbInputSblndSet.Text = "nviSblndSet"
        '
        'npeInputSunblindSettingCovPeriod
        '
        Me.npeInputSunblindSettingCovPeriod.Location = New System.Drawing.Point(10, 19)
        Me.npeInputSunblindSettingCovPeriod.MaximumValue = 6553.5R
        Me.npeInputSunblindSettingCovPeriod.MinimumValue = 0.0R
        Me.npeInputSunblindSettingCovPeriod.Name = "npeInputSunblindSettingCovPeriod"
        Me.npeInputSunblindSettingCovPeriod.ObjectQuery = "InputSunblindSettingCovPeriod"
        Me.npeInputSunblindSettingCovPeriod.PropertyName = "Max receive time:"
        Me.npeInputSunblindSettingCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeInputSunblindSettingCovPeriod.TabIndex = 3
        Me.npeInputSunblindSettingCovPeriod.UnitsChangeable = False
        '
        'ogbOutputSblndSetFwd
        '
        Me.ogbOutputSblndSetFwd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbOutputSblndSetFwd.Controls.Add(Me.npeOutputSunblindSettingFwdCovPeriod)
        Me.ogbOutputSblndSetFwd.Controls.Add(Me.npeOutputSunblindSettingFwdCovMinSendTime)
        Me.ogbOutputSblndSetFwd.Location = New System.Drawing.Point(6, 67)
        Me.ogbOutputSblndSetFwd.Name = "ogbOutputSblndSetFwd"
        Me.ogbOutputSblndSetFwd.Size = New System.Drawing.Size(435, 82)
        Me.ogbOutputSblndSetFwd.TabIndex = 5
        Me.ogbOutputSblndSetFwd.TabStop = False
        Me.ogbOutputSblndSetFwd.Text = "nvoSblndSetFwd"
        '
        'npeOutputSunblindSettingFwdCovPeriod
        '
        Me.npeOutputSunblindSettingFwdCovPeriod.Location = New System.Drawing.Point(10, 48)
        Me.npeOutputSunblindSettingFwdCovPeriod.MaximumValue = 6553.5R
        Me.npeOutputSunblindSettingFwdCovPeriod.MinimumValue = 0.0R
        Me.npeOutputSunblindSettingFwdCovPeriod.Name = "npeOutputSunblindSettingFwdCovPeriod"
        Me.npeOutputSunblindSettingFwdCovPeriod.ObjectQuery = "OutputSunblindSettingFwdCovPeriod"
        Me.npeOutputSunblindSettingFwdCovPeriod.PropertyName = "Max send time:"
        Me.npeOutputSunblindSettingFwdCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputSunblindSettingFwdCovPeriod.TabIndex = 4
        Me.npeOutputSunblindSettingFwdCovPeriod.UnitsChangeable = False
        '
        'npeOutputSunblindSettingFwdCovMinSendTime
        '
        Me.npeOutputSunblindSettingFwdCovMinSendTime.Location = New System.Drawing.Point(10, 20)
        Me.npeOutputSunblindSettingFwdCovMinSendTime.MaximumValue = 6553.5R
        Me.npeOutputSunblindSettingFwdCovMinSendTime.MinimumValue = 0.0R
        Me.npeOutputSunblindSettingFwdCovMinSendTime.Name = "npeOutputSunblindSettingFwdCovMinSendTime"
        Me.npeOutputSunblindSettingFwdCovMinSendTime.ObjectQuery = "OutputSunblindSettingFwdCovMinSendTime"
        Me.npeOutputSunblindSettingFwdCovMinSendTime.PropertyName = "Min send time:"
        Me.npeOutputSunblindSettingFwdCovMinSendTime.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputSunblindSettingFwdCovMinSendTime.TabIndex = 3
        Me.npeOutputSunblindSettingFwdCovMinSendTime.UnitsChangeable = False
        '
        'ogbOutputSblndStatus
        '
        Me.ogbOutputSblndStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbOutputSblndStatus.Controls.Add(Me.npeOutputSunblindStatusCovPeriod)
        Me.ogbOutputSblndStatus.Controls.Add(Me.npeOutputSunblindStatusCovMinSendTime)
        Me.ogbOutputSblndStatus.Location = New System.Drawing.Point(6, 155)
        Me.ogbOutputSblndStatus.Name = "ogbOutputSblndStatus"
        Me.ogbOutputSblndStatus.Size = New System.Drawing.Size(435, 82)
        Me.ogbOutputSblndStatus.TabIndex = 6
        Me.ogbOutputSblndStatus.TabStop = False
        Me.ogbOutputSblndStatus.Text = "nvoSblndStatus"
        '
        'npeOutputSunblindStatusCovPeriod
        '
        Me.npeOutputSunblindStatusCovPeriod.Location = New System.Drawing.Point(10, 48)
        Me.npeOutputSunblindStatusCovPeriod.MaximumValue = 6553.5R
        Me.npeOutputSunblindStatusCovPeriod.MinimumValue = 0.0R
        Me.npeOutputSunblindStatusCovPeriod.Name = "npeOutputSunblindStatusCovPeriod"
        Me.npeOutputSunblindStatusCovPeriod.ObjectQuery = "OutputSunblindStatusCovPeriod"
        Me.npeOutputSunblindStatusCovPeriod.PropertyName = "Max send time:"
        Me.npeOutputSunblindStatusCovPeriod.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputSunblindStatusCovPeriod.TabIndex = 4
        Me.npeOutputSunblindStatusCovPeriod.UnitsChangeable = False
        '
        'npeOutputSunblindStatusCovMinSendTime
        '
        Me.npeOutputSunblindStatusCovMinSendTime.Location = New System.Drawing.Point(10, 20)
        Me.npeOutputSunblindStatusCovMinSendTime.MaximumValue = 6553.5R
        Me.npeOutputSunblindStatusCovMinSendTime.MinimumValue = 0.0R
        Me.npeOutputSunblindStatusCovMinSendTime.Name = "npeOutputSunblindStatusCovMinSendTime"
        Me.npeOutputSunblindStatusCovMinSendTime.ObjectQuery = "OutputSunblindStatusCovMinSendTime"
        Me.npeOutputSunblindStatusCovMinSendTime.PropertyName = "Min send time:"
        Me.npeOutputSunblindStatusCovMinSendTime.Size = New System.Drawing.Size(344, 25)
        Me.npeOutputSunblindStatusCovMinSendTime.TabIndex = 3
        Me.npeOutputSunblindStatusCovMinSendTime.UnitsChangeable = False
        '
        'ogbCommonStatus
        '
        Me.ogbCommonStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbCommonStatus.Controls.Add(Me.npeCommonCovPeriod)
        Me.ogbCommonStatus.Controls.Add(Me.npeCommonCovMinSendTime)
        Me.ogbCommonStatus.Location = New System.Drawing.Point(6, 243)
        Me.ogbCommonStatus.Name = "ogbCommonStatus"
        Me.ogbCommonStatus.Size = New System.Drawing.Size(435, 82)
        Me.ogbCommonStatus.TabIndex = 8
        Me.ogbCommonStatus.TabStop = False
        Me.ogbCommonStatus.Text = "nvoStatus"
        '
        'npeCommonCovPeriod
        '
        Me.npeCommonCovPeriod.Location = New System.Drawing.Point(10, 48)
        Me.npeCommonCovPeriod.MaximumValue = 6553.5R
        Me.npeCommonCovPeriod.MinimumValue = 0.0R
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
        Me.npeCommonCovMinSendTime.MinimumValue = 0.0R
        Me.npeCommonCovMinSendTime.Name = "npeCommonCovMinSendTime"
        Me.npeCommonCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.npeCommonCovMinSendTime.PropertyName = "Min send time:"
        Me.npeCommonCovMinSendTime.Size = New System.Drawing.Size(344, 25)
        Me.npeCommonCovMinSendTime.TabIndex = 3
        Me.npeCommonCovMinSendTime.UnitsChangeable = False
        '
        'SunblindOutputConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tcSunblind)
        Me.Name = "SunblindOutputConfigurator"
        Me.Size = New System.Drawing.Size(456, 356)
        Me.tcSunblind.ResumeLayout(False)
        Me.tabSunblindOutput.ResumeLayout(False)
        Me.tabSunblindOutput.PerformLayout()
        Me.gbGeneral.ResumeLayout(False)
        Me.gbGeneral.PerformLayout()
        Me.gbRotation.ResumeLayout(False)
        Me.gbRotation.PerformLayout()
        Me.gbTranslation.ResumeLayout(False)
        Me.gbTranslation.PerformLayout()
        Me.tabLonworksProps.ResumeLayout(False)
        Me.ogbInputSblndSet.ResumeLayout(False)
        CType(Me.npeInputSunblindSettingCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbOutputSblndSetFwd.ResumeLayout(False)
        CType(Me.npeOutputSunblindSettingFwdCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOutputSunblindSettingFwdCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbOutputSblndStatus.ResumeLayout(False)
        CType(Me.npeOutputSunblindStatusCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOutputSunblindStatusCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbCommonStatus.ResumeLayout(False)
        CType(Me.npeCommonCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCommonCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcSunblind As System.Windows.Forms.TabControl
    Friend WithEvents tabSunblindOutput As System.Windows.Forms.TabPage
    Friend WithEvents tabLonworksProps As System.Windows.Forms.TabPage
    Friend WithEvents ogbInputSblndSet As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeInputSunblindSettingCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOutputSblndSetFwd As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeOutputSunblindSettingFwdCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeOutputSunblindSettingFwdCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOutputSblndStatus As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeOutputSunblindStatusCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeOutputSunblindStatusCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbCommonStatus As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeCommonCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCommonCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents gbGeneral As System.Windows.Forms.GroupBox
    Friend WithEvents oflpGeneral As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents gbRotation As System.Windows.Forms.GroupBox
    Friend WithEvents oflpRotation As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents gbTranslation As System.Windows.Forms.GroupBox
    Friend WithEvents oflpTranslation As Braretix.Network.Win.ObjectFlowLayoutPanel
End Class
End Namespace
