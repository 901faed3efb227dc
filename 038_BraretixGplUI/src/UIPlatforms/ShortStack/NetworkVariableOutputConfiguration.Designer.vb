Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetworkVariableOutputConfiguration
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
        Me.tabHwOutput = New System.Windows.Forms.TabControl
        Me.tabShortStackProps = New System.Windows.Forms.TabPage
        Me.ogbTimingConfiguration = New Braretix.Network.Win.ObjectGroupBox
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.ogbTimingConfiguration.SuspendLayout()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 172)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(341, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(260, 3)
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
        Me.tabHwOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 154)
        Me.tabHwOutput.TabIndex = 1
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ogbTimingConfiguration)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(416, 128)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ogbTimingConfiguration
        '
        Me.ogbTimingConfiguration.Controls.Add(Me.peCovPeriod)
        Me.ogbTimingConfiguration.Controls.Add(Me.peCovMinSendTime)
        Me.ogbTimingConfiguration.Controls.Add(Me.peCovIncrement)
        Me.ogbTimingConfiguration.Location = New System.Drawing.Point(6, 6)
        Me.ogbTimingConfiguration.Name = "ogbTimingConfiguration"
        Me.ogbTimingConfiguration.Size = New System.Drawing.Size(404, 111)
        Me.ogbTimingConfiguration.TabIndex = 5
        Me.ogbTimingConfiguration.TabStop = False
        Me.ogbTimingConfiguration.Text = "Timing Configuration"
        '
        'peCovPeriod
        '
        Me.peCovPeriod.CustomUnits = "s"
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 46)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 6553.5R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "Max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.CustomUnits = "s"
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 18)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 6553.5R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "Min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(9, 73)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovIncrement.MaximumValue = 3.4028234663852886E+38R
        Me.peCovIncrement.MinimumValue = -3.4028234663852886E+38R
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.ObjectQuery = "CovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.Size = New System.Drawing.Size(395, 25)
        Me.peCovIncrement.TabIndex = 4
        Me.peCovIncrement.UnitsChangeable = False
        '
        'NetworkVariableOutputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 210)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "808")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "NetworkVariableOutputConfiguration"
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ogbTimingConfiguration.ResumeLayout(False)
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbTimingConfiguration As Braretix.Network.Win.ObjectGroupBox
End Class
End Namespace
