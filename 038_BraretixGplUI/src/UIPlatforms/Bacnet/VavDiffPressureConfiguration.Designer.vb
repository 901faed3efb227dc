Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VavDiffPressureConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetResourceConfiguration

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
        Me.tabHwOutput = New System.Windows.Forms.TabControl()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.peObjectUnit = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.tabHwOutput.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 207)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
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
        Me.tabHwOutput.Controls.Add(Me.tabBacnetProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 189)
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
        Me.tabBacnetProps.Size = New System.Drawing.Size(416, 163)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        Me.tabBacnetProps.UseVisualStyleBackColor = True
        '
        'peObjectUnit
        '
        Me.peObjectUnit.Location = New System.Drawing.Point(9, 41)
        Me.peObjectUnit.Name = "peObjectUnit"
        Me.peObjectUnit.ObjectQuery = "ObjectUnit"
        Me.peObjectUnit.PropertyName = "Object unit:"
        Me.peObjectUnit.RestrictedGroups = "Pressure"
        Me.peObjectUnit.Size = New System.Drawing.Size(401, 25)
        Me.peObjectUnit.TabIndex = 1
        Me.peObjectUnit.UnitsDisplayMode = UnitNameModeDisplay.ShortName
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
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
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
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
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
        Me.peObjectName.ObjectQuery = "ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(395, 25)
        Me.peObjectName.TabIndex = 0
        '
        'VavDiffPressureConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 245)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "924")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "VavDiffPressureConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabBacnetProps.ResumeLayout(False)
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovIncrement As Network.Win.NumericPropertyEditor
    Friend WithEvents peCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Network.Win.TextPropertyEditor
    Friend WithEvents peObjectUnit As BacnetUnitPropertyEditor
End Class
End Namespace
