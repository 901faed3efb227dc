Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LightOutputConfigurator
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
        Me.tcLight = New System.Windows.Forms.TabControl()
        Me.tabLightOutput = New System.Windows.Forms.TabPage()
        Me.gbLight = New System.Windows.Forms.GroupBox()
        Me.oflpLightOutput = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.gbLightProps = New System.Windows.Forms.GroupBox()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.peObjectUnit = New BacnetUnitPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tcLight.SuspendLayout()
        Me.tabLightOutput.SuspendLayout()
        Me.gbLight.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        Me.gbLightProps.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcLight
        '
        Me.tcLight.Controls.Add(Me.tabLightOutput)
        Me.tcLight.Controls.Add(Me.tabBacnetProps)
        Me.tcLight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcLight.Location = New System.Drawing.Point(0, 0)
        Me.tcLight.Name = "tcLight"
        Me.tcLight.SelectedIndex = 0
        Me.tcLight.Size = New System.Drawing.Size(420, 378)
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
        Me.tabLightOutput.Size = New System.Drawing.Size(412, 352)
        Me.tabLightOutput.TabIndex = 0
        Me.tabLightOutput.Text = "Light Output"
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
        Me.gbLight.Size = New System.Drawing.Size(399, 36)
        Me.gbLight.TabIndex = 8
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
        Me.oflpLightOutput.Size = New System.Drawing.Size(393, 12)
        Me.oflpLightOutput.TabIndex = 7
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.AutoScroll = True
        Me.tabBacnetProps.BackColor = System.Drawing.Color.White
        Me.tabBacnetProps.Controls.Add(Me.gbLightProps)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabBacnetProps.Size = New System.Drawing.Size(412, 352)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        '
        'gbLightProps
        '
        Me.gbLightProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbLightProps.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.gbLightProps.Location = New System.Drawing.Point(6, 9)
        Me.gbLightProps.Name = "gbLightProps"
        Me.gbLightProps.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbLightProps.Size = New System.Drawing.Size(399, 171)
        Me.gbLightProps.TabIndex = 7
        Me.gbLightProps.TabStop = False
        Me.gbLightProps.Text = "Light"
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peObjectName)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peObjectUnit)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovMinSendTime)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovPeriod)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovIncrement)
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 16)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(3)
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(393, 147)
        Me.ObjectFlowLayoutPanel1.TabIndex = 6
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(5, 5)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(2)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "GetObjectResource()/ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(375, 23)
        Me.peObjectName.TabIndex = 0
        '
        'peObjectUnit
        '
        Me.peObjectUnit.Location = New System.Drawing.Point(5, 32)
        Me.peObjectUnit.Margin = New System.Windows.Forms.Padding(2)
        Me.peObjectUnit.Name = "peObjectUnit"
        Me.peObjectUnit.ObjectQuery = "GetObjectResource()/ObjectUnit"
        Me.peObjectUnit.PropertyName = "Object unit:"
        Me.peObjectUnit.Size = New System.Drawing.Size(375, 23)
        Me.peObjectUnit.TabIndex = 1
        Me.peObjectUnit.UnitsDisplayMode = UnitNameModeDisplay.ShortName
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(5, 59)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "GetObjectResource()/CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(375, 23)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(5, 86)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "GetObjectResource()/CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(375, 23)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(5, 113)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovIncrement.MaximumValue = 3.4028234663852886E+38R
        Me.peCovIncrement.MinimumValue = -3.4028234663852886E+38R
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.ObjectQuery = "GetObjectResource()/CovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.RangeVisible = False
        Me.peCovIncrement.Size = New System.Drawing.Size(375, 23)
        Me.peCovIncrement.TabIndex = 4
        Me.peCovIncrement.UnitsChangeable = False
        '
        'LightOutputConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tcLight)
        Me.Name = "LightOutputConfigurator"
        Me.Size = New System.Drawing.Size(420, 378)
        Me.tcLight.ResumeLayout(False)
        Me.tabLightOutput.ResumeLayout(False)
        Me.tabLightOutput.PerformLayout()
        Me.gbLight.ResumeLayout(False)
        Me.gbLight.PerformLayout()
        Me.tabBacnetProps.ResumeLayout(False)
        Me.gbLightProps.ResumeLayout(False)
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcLight As System.Windows.Forms.TabControl
    Friend WithEvents tabLightOutput As System.Windows.Forms.TabPage
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents peObjectUnit As BacnetUnitPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents oflpLightOutput As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents ObjectFlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents gbLight As System.Windows.Forms.GroupBox
    Friend WithEvents gbLightProps As System.Windows.Forms.GroupBox
End Class
End Namespace
