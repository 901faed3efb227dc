Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VavActuatorConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabHwOutput = New System.Windows.Forms.TabControl
        Me.tabBacnetProps = New System.Windows.Forms.TabPage
        Me.peObjectUnit = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.BacnetUnitPropertyEditor1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor
        Me.NumericPropertyEditor4 = New Braretix.Network.Win.NumericPropertyEditor
        Me.NumericPropertyEditor5 = New Braretix.Network.Win.NumericPropertyEditor
        Me.TextPropertyEditor1 = New Braretix.Network.Win.TextPropertyEditor
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 209)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(360, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(279, 3)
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
        Me.tabHwOutput.Controls.Add(Me.tabBacnetProps)
        Me.tabHwOutput.Controls.Add(Me.TabPage1)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 191)
        Me.tabHwOutput.TabIndex = 1
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.Controls.Add(Me.peObjectUnit)
        Me.tabBacnetProps.Controls.Add(Me.peCovIncrement)
        Me.tabBacnetProps.Controls.Add(Me.peCovMinSendTime)
        Me.tabBacnetProps.Controls.Add(Me.peCovPeriod)
        Me.tabBacnetProps.Controls.Add(Me.peObjectName)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBacnetProps.Size = New System.Drawing.Size(416, 165)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "Actuator Position"
        Me.tabBacnetProps.UseVisualStyleBackColor = True
        '
        'peObjectUnit
        '
        Me.peObjectUnit.Location = New System.Drawing.Point(9, 41)
        Me.peObjectUnit.Name = "peObjectUnit"
        Me.peObjectUnit.ObjectQuery = "ActuatorPosition/ObjectUnit"
        Me.peObjectUnit.PropertyName = "Object unit:"
        Me.peObjectUnit.Size = New System.Drawing.Size(401, 25)
        Me.peObjectUnit.TabIndex = 1
        Me.peObjectUnit.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(9, 126)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovIncrement.MaximumValue = 1000000.0R
        Me.peCovIncrement.MinimumValue = -1000000.0R
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.ObjectQuery = "ActuatorPosition/CovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.RangeVisible = False
        Me.peCovIncrement.Size = New System.Drawing.Size(395, 25)
        Me.peCovIncrement.TabIndex = 4
        Me.peCovIncrement.UnitsChangeable = False
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 70)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "ActuatorPosition/CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        Me.peCovMinSendTime.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 98)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "ActuatorPosition/CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        Me.peCovPeriod.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(9, 13)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "ActuatorPosition/ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(395, 25)
        Me.peObjectName.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.BacnetUnitPropertyEditor1)
        Me.TabPage1.Controls.Add(Me.NumericPropertyEditor3)
        Me.TabPage1.Controls.Add(Me.NumericPropertyEditor4)
        Me.TabPage1.Controls.Add(Me.NumericPropertyEditor5)
        Me.TabPage1.Controls.Add(Me.TextPropertyEditor1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(416, 165)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "Actuator Setpoint"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'BacnetUnitPropertyEditor1
        '
        Me.BacnetUnitPropertyEditor1.Location = New System.Drawing.Point(9, 41)
        Me.BacnetUnitPropertyEditor1.Name = "BacnetUnitPropertyEditor1"
        Me.BacnetUnitPropertyEditor1.ObjectQuery = "ActuatorSetpoint/ObjectUnit"
        Me.BacnetUnitPropertyEditor1.PropertyName = "Object unit:"
        Me.BacnetUnitPropertyEditor1.Size = New System.Drawing.Size(401, 25)
        Me.BacnetUnitPropertyEditor1.TabIndex = 7
        Me.BacnetUnitPropertyEditor1.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(9, 126)
        Me.NumericPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor3.MaximumValue = 1000000.0R
        Me.NumericPropertyEditor3.MinimumValue = -1000000.0R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "ActuatorSetpoint/CovIncrement"
        Me.NumericPropertyEditor3.PropertyName = "COV increment:"
        Me.NumericPropertyEditor3.RangeVisible = False
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor3.TabIndex = 10
        Me.NumericPropertyEditor3.UnitsChangeable = False
        '
        'NumericPropertyEditor4
        '
        Me.NumericPropertyEditor4.Location = New System.Drawing.Point(9, 70)
        Me.NumericPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor4.MaximumValue = 65535.0R
        Me.NumericPropertyEditor4.MinimumValue = 0.0R
        Me.NumericPropertyEditor4.Name = "NumericPropertyEditor4"
        Me.NumericPropertyEditor4.ObjectQuery = "ActuatorSetpoint/CovMinSendTime"
        Me.NumericPropertyEditor4.PropertyName = "COV min send time:"
        Me.NumericPropertyEditor4.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor4.TabIndex = 8
        Me.NumericPropertyEditor4.UnitsChangeable = False
        Me.NumericPropertyEditor4.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'NumericPropertyEditor5
        '
        Me.NumericPropertyEditor5.Location = New System.Drawing.Point(9, 98)
        Me.NumericPropertyEditor5.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor5.MaximumValue = 65535.0R
        Me.NumericPropertyEditor5.MinimumValue = 0.0R
        Me.NumericPropertyEditor5.Name = "NumericPropertyEditor5"
        Me.NumericPropertyEditor5.ObjectQuery = "ActuatorSetpoint/CovPeriod"
        Me.NumericPropertyEditor5.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor5.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor5.TabIndex = 9
        Me.NumericPropertyEditor5.UnitsChangeable = False
        Me.NumericPropertyEditor5.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'TextPropertyEditor1
        '
        Me.TextPropertyEditor1.Location = New System.Drawing.Point(9, 13)
        Me.TextPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor1.MaxLength = 32
        Me.TextPropertyEditor1.Name = "TextPropertyEditor1"
        Me.TextPropertyEditor1.ObjectQuery = "ActuatorSetpoint/ObjectName"
        Me.TextPropertyEditor1.PropertyName = "Object name:"
        Me.TextPropertyEditor1.Size = New System.Drawing.Size(395, 25)
        Me.TextPropertyEditor1.TabIndex = 6
        '
        'VavActuatorConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 247)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "698")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "VavActuatorConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabBacnetProps.ResumeLayout(False)
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents peObjectUnit As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents BacnetUnitPropertyEditor1 As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor4 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor5 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor1 As Braretix.Network.Win.TextPropertyEditor
End Class
End Namespace
