Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SunblindOutputConfigurator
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
        Me.tcSunblind = New System.Windows.Forms.TabControl()
        Me.tabSunblindOutput = New System.Windows.Forms.TabPage()
        Me.gbGeneral = New System.Windows.Forms.GroupBox()
        Me.oflpGeneral = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.gbRotation = New System.Windows.Forms.GroupBox()
        Me.oflpRotation = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.gbTranslation = New System.Windows.Forms.GroupBox()
        Me.oflpTranslation = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.gbTranslationProps = New System.Windows.Forms.GroupBox()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.peObjectUnit = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.gbRotationProps = New System.Windows.Forms.GroupBox()
        Me.TextPropertyEditor1 = New Braretix.Network.Win.TextPropertyEditor()
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.BacnetUnitPropertyEditor1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor1 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tcSunblind.SuspendLayout()
        Me.tabSunblindOutput.SuspendLayout()
        Me.gbGeneral.SuspendLayout()
        Me.gbRotation.SuspendLayout()
        Me.gbTranslation.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        Me.gbTranslationProps.SuspendLayout()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRotationProps.SuspendLayout()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcSunblind
        '
        Me.tcSunblind.Controls.Add(Me.tabSunblindOutput)
        Me.tcSunblind.Controls.Add(Me.tabBacnetProps)
        Me.tcSunblind.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcSunblind.Location = New System.Drawing.Point(0, 0)
        Me.tcSunblind.Name = "tcSunblind"
        Me.tcSunblind.SelectedIndex = 0
        Me.tcSunblind.Size = New System.Drawing.Size(454, 382)
        Me.tcSunblind.TabIndex = 3
        '
        'tabSunblindOutput
        '
        Me.tabSunblindOutput.AutoScroll = True
        Me.tabSunblindOutput.BackColor = System.Drawing.Color.White
        Me.tabSunblindOutput.Controls.Add(Me.gbGeneral)
        Me.tabSunblindOutput.Controls.Add(Me.gbRotation)
        Me.tabSunblindOutput.Controls.Add(Me.gbTranslation)
        Me.tabSunblindOutput.Location = New System.Drawing.Point(4, 22)
        Me.tabSunblindOutput.Name = "tabSunblindOutput"
        Me.tabSunblindOutput.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabSunblindOutput.Size = New System.Drawing.Size(446, 356)
        Me.tabSunblindOutput.TabIndex = 0
        Me.tabSunblindOutput.Text = "Sunblind Output"
        '
        'gbGeneral
        '
        Me.gbGeneral.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbGeneral.AutoSize = True
        Me.gbGeneral.Controls.Add(Me.oflpGeneral)
        Me.gbGeneral.Location = New System.Drawing.Point(6, 101)
        Me.gbGeneral.Name = "gbGeneral"
        Me.gbGeneral.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbGeneral.Size = New System.Drawing.Size(433, 40)
        Me.gbGeneral.TabIndex = 9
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
        Me.oflpGeneral.Size = New System.Drawing.Size(427, 16)
        Me.oflpGeneral.TabIndex = 8
        Me.oflpGeneral.WrapContents = False
        '
        'gbRotation
        '
        Me.gbRotation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRotation.AutoSize = True
        Me.gbRotation.Controls.Add(Me.oflpRotation)
        Me.gbRotation.Location = New System.Drawing.Point(6, 55)
        Me.gbRotation.Name = "gbRotation"
        Me.gbRotation.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbRotation.Size = New System.Drawing.Size(433, 40)
        Me.gbRotation.TabIndex = 9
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
        Me.oflpRotation.Size = New System.Drawing.Size(427, 16)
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
        Me.gbTranslation.Size = New System.Drawing.Size(433, 40)
        Me.gbTranslation.TabIndex = 8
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
        Me.oflpTranslation.Size = New System.Drawing.Size(427, 16)
        Me.oflpTranslation.TabIndex = 8
        Me.oflpTranslation.WrapContents = False
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.AutoScroll = True
        Me.tabBacnetProps.BackColor = System.Drawing.Color.White
        Me.tabBacnetProps.Controls.Add(Me.gbTranslationProps)
        Me.tabBacnetProps.Controls.Add(Me.gbRotationProps)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabBacnetProps.Size = New System.Drawing.Size(446, 356)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        '
        'gbTranslationProps
        '
        Me.gbTranslationProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbTranslationProps.Controls.Add(Me.peObjectName)
        Me.gbTranslationProps.Controls.Add(Me.peObjectUnit)
        Me.gbTranslationProps.Controls.Add(Me.peCovIncrement)
        Me.gbTranslationProps.Controls.Add(Me.peCovMinSendTime)
        Me.gbTranslationProps.Controls.Add(Me.peCovPeriod)
        Me.gbTranslationProps.Location = New System.Drawing.Point(6, 9)
        Me.gbTranslationProps.Name = "gbTranslationProps"
        Me.gbTranslationProps.Size = New System.Drawing.Size(433, 165)
        Me.gbTranslationProps.TabIndex = 10
        Me.gbTranslationProps.TabStop = False
        Me.gbTranslationProps.Text = "Translation"
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(8, 21)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(2)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "GetTranslationObjectResource()/ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(380, 23)
        Me.peObjectName.TabIndex = 0
        '
        'peObjectUnit
        '
        Me.peObjectUnit.Location = New System.Drawing.Point(8, 48)
        Me.peObjectUnit.Margin = New System.Windows.Forms.Padding(2)
        Me.peObjectUnit.Name = "peObjectUnit"
        Me.peObjectUnit.ObjectQuery = "GetTranslationObjectResource()/ObjectUnit"
        Me.peObjectUnit.PropertyName = "Object unit:"
        Me.peObjectUnit.Size = New System.Drawing.Size(380, 23)
        Me.peObjectUnit.TabIndex = 1
        Me.peObjectUnit.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(8, 129)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovIncrement.MaximumValue = 3.4028234663852886E+38R
        Me.peCovIncrement.MinimumValue = -3.4028234663852886E+38R
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.ObjectQuery = "GetTranslationObjectResource()/CovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.RangeVisible = False
        Me.peCovIncrement.Size = New System.Drawing.Size(380, 23)
        Me.peCovIncrement.TabIndex = 4
        Me.peCovIncrement.UnitsChangeable = False
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(8, 75)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "GetTranslationObjectResource()/CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(380, 23)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(8, 102)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "GetTranslationObjectResource()/CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(380, 23)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'gbRotationProps
        '
        Me.gbRotationProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRotationProps.Controls.Add(Me.TextPropertyEditor1)
        Me.gbRotationProps.Controls.Add(Me.NumericPropertyEditor3)
        Me.gbRotationProps.Controls.Add(Me.BacnetUnitPropertyEditor1)
        Me.gbRotationProps.Controls.Add(Me.NumericPropertyEditor2)
        Me.gbRotationProps.Controls.Add(Me.NumericPropertyEditor1)
        Me.gbRotationProps.Location = New System.Drawing.Point(6, 180)
        Me.gbRotationProps.Name = "gbRotationProps"
        Me.gbRotationProps.Size = New System.Drawing.Size(433, 168)
        Me.gbRotationProps.TabIndex = 11
        Me.gbRotationProps.TabStop = False
        Me.gbRotationProps.Text = "Rotation"
        '
        'TextPropertyEditor1
        '
        Me.TextPropertyEditor1.Location = New System.Drawing.Point(8, 21)
        Me.TextPropertyEditor1.Margin = New System.Windows.Forms.Padding(2)
        Me.TextPropertyEditor1.MaxLength = 32
        Me.TextPropertyEditor1.Name = "TextPropertyEditor1"
        Me.TextPropertyEditor1.ObjectQuery = "GetRotationObjectResource()/ObjectName"
        Me.TextPropertyEditor1.PropertyName = "Object name:"
        Me.TextPropertyEditor1.Size = New System.Drawing.Size(380, 23)
        Me.TextPropertyEditor1.TabIndex = 5
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(8, 129)
        Me.NumericPropertyEditor3.Margin = New System.Windows.Forms.Padding(2)
        Me.NumericPropertyEditor3.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor3.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "GetRotationObjectResource()/CovIncrement"
        Me.NumericPropertyEditor3.PropertyName = "COV increment:"
        Me.NumericPropertyEditor3.RangeVisible = False
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(380, 23)
        Me.NumericPropertyEditor3.TabIndex = 9
        Me.NumericPropertyEditor3.UnitsChangeable = False
        '
        'BacnetUnitPropertyEditor1
        '
        Me.BacnetUnitPropertyEditor1.Location = New System.Drawing.Point(8, 48)
        Me.BacnetUnitPropertyEditor1.Margin = New System.Windows.Forms.Padding(2)
        Me.BacnetUnitPropertyEditor1.Name = "BacnetUnitPropertyEditor1"
        Me.BacnetUnitPropertyEditor1.ObjectQuery = "GetRotationObjectResource()/ObjectUnit"
        Me.BacnetUnitPropertyEditor1.PropertyName = "Object unit:"
        Me.BacnetUnitPropertyEditor1.Size = New System.Drawing.Size(380, 23)
        Me.BacnetUnitPropertyEditor1.TabIndex = 6
        Me.BacnetUnitPropertyEditor1.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(8, 102)
        Me.NumericPropertyEditor2.Margin = New System.Windows.Forms.Padding(2)
        Me.NumericPropertyEditor2.MaximumValue = 65535.0R
        Me.NumericPropertyEditor2.MinimumValue = 0.0R
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.ObjectQuery = "GetRotationObjectResource()/CovPeriod"
        Me.NumericPropertyEditor2.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(380, 23)
        Me.NumericPropertyEditor2.TabIndex = 8
        Me.NumericPropertyEditor2.UnitsChangeable = False
        '
        'NumericPropertyEditor1
        '
        Me.NumericPropertyEditor1.Location = New System.Drawing.Point(8, 75)
        Me.NumericPropertyEditor1.Margin = New System.Windows.Forms.Padding(2)
        Me.NumericPropertyEditor1.MaximumValue = 65535.0R
        Me.NumericPropertyEditor1.MinimumValue = 0.0R
        Me.NumericPropertyEditor1.Name = "NumericPropertyEditor1"
        Me.NumericPropertyEditor1.ObjectQuery = "GetRotationObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor1.PropertyName = "COV min send time"
        Me.NumericPropertyEditor1.Size = New System.Drawing.Size(380, 23)
        Me.NumericPropertyEditor1.TabIndex = 7
        Me.NumericPropertyEditor1.UnitsChangeable = False
        '
        'SunblindOutputConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tcSunblind)
        Me.Name = "SunblindOutputConfigurator"
        Me.Size = New System.Drawing.Size(454, 382)
        Me.tcSunblind.ResumeLayout(False)
        Me.tabSunblindOutput.ResumeLayout(False)
        Me.tabSunblindOutput.PerformLayout()
        Me.gbGeneral.ResumeLayout(False)
        Me.gbGeneral.PerformLayout()
        Me.gbRotation.ResumeLayout(False)
        Me.gbRotation.PerformLayout()
        Me.gbTranslation.ResumeLayout(False)
        Me.gbTranslation.PerformLayout()
        Me.tabBacnetProps.ResumeLayout(False)
        Me.gbTranslationProps.ResumeLayout(False)
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRotationProps.ResumeLayout(False)
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcSunblind As TabControl
    Friend WithEvents tabSunblindOutput As TabPage
    Friend WithEvents tabBacnetProps As TabPage
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents peObjectUnit As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents oflpRotation As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents TextPropertyEditor1 As Network.Win.TextPropertyEditor
    Friend WithEvents BacnetUnitPropertyEditor1 As Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor1 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Network.Win.NumericPropertyEditor
    Friend WithEvents gbGeneral As GroupBox
    Friend WithEvents gbRotation As GroupBox
    Friend WithEvents gbTranslation As GroupBox
    Friend WithEvents oflpTranslation As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents oflpGeneral As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents gbTranslationProps As GroupBox
    Friend WithEvents gbRotationProps As GroupBox
End Class
End Namespace
