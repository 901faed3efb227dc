Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InternalActuatorConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackResourceConfiguration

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
        Me.ogbDamperCmdControl = New Braretix.Network.Win.ObjectGroupBox
        Me.npeDamperCmdPeriod = New Braretix.Network.Win.NumericPropertyEditor
        Me.ogbDamperCmdStatus = New Braretix.Network.Win.ObjectGroupBox
        Me.npeCovIncrementCommand = New Braretix.Network.Win.NumericPropertyEditor
        Me.npeCovMinSendTimeCommand = New Braretix.Network.Win.NumericPropertyEditor
        Me.npeCovPeriodCommand = New Braretix.Network.Win.NumericPropertyEditor
        Me.ogbDamperPos = New Braretix.Network.Win.ObjectGroupBox
        Me.npeCovIncrementPosition = New Braretix.Network.Win.NumericPropertyEditor
        Me.npeCovMinSendTimePosition = New Braretix.Network.Win.NumericPropertyEditor
        Me.npeCovPeriodPosition = New Braretix.Network.Win.NumericPropertyEditor
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.ogbDamperCmdControl.SuspendLayout()
        CType(Me.npeDamperCmdPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbDamperCmdStatus.SuspendLayout()
        CType(Me.npeCovIncrementCommand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCovMinSendTimeCommand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCovPeriodCommand, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbDamperPos.SuspendLayout()
        CType(Me.npeCovIncrementPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCovMinSendTimePosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCovPeriodPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 339)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        Me.Panel1.TabIndex = 1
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
        Me.tabHwOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 321)
        Me.tabHwOutput.TabIndex = 0
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ogbDamperCmdControl)
        Me.tabShortStackProps.Controls.Add(Me.ogbDamperCmdStatus)
        Me.tabShortStackProps.Controls.Add(Me.ogbDamperPos)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(416, 295)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ogbDamperCmdControl
        '
        Me.ogbDamperCmdControl.Controls.Add(Me.npeDamperCmdPeriod)
        Me.ogbDamperCmdControl.Location = New System.Drawing.Point(3, 231)
        Me.ogbDamperCmdControl.Name = "ogbDamperCmdControl"
        Me.ogbDamperCmdControl.Size = New System.Drawing.Size(410, 57)
        Me.ogbDamperCmdControl.TabIndex = 2
        Me.ogbDamperCmdControl.TabStop = False
        Me.ogbDamperCmdControl.Text = "ogbDamperCmdControl"
        '
        'npeDamperCmdPeriod
        '
        Me.npeDamperCmdPeriod.CustomUnits = "s"
        Me.npeDamperCmdPeriod.Location = New System.Drawing.Point(6, 17)
        Me.npeDamperCmdPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeDamperCmdPeriod.MaximumValue = 6553.5
        Me.npeDamperCmdPeriod.MinimumValue = 0.0R
        Me.npeDamperCmdPeriod.Name = "npeDamperCmdPeriod"
        Me.npeDamperCmdPeriod.ObjectQuery = "CovPeriodNetworkControl"
        Me.npeDamperCmdPeriod.PropertyName = "Max receive time:"
        Me.npeDamperCmdPeriod.Size = New System.Drawing.Size(395, 25)
        Me.npeDamperCmdPeriod.TabIndex = 0
        Me.npeDamperCmdPeriod.UnitsChangeable = False
        '
        'ogbDamperCmdStatus
        '
        Me.ogbDamperCmdStatus.Controls.Add(Me.npeCovIncrementCommand)
        Me.ogbDamperCmdStatus.Controls.Add(Me.npeCovMinSendTimeCommand)
        Me.ogbDamperCmdStatus.Controls.Add(Me.npeCovPeriodCommand)
        Me.ogbDamperCmdStatus.Location = New System.Drawing.Point(3, 117)
        Me.ogbDamperCmdStatus.Name = "ogbDamperCmdStatus"
        Me.ogbDamperCmdStatus.Size = New System.Drawing.Size(410, 111)
        Me.ogbDamperCmdStatus.TabIndex = 1
        Me.ogbDamperCmdStatus.TabStop = False
        Me.ogbDamperCmdStatus.Text = "ogbDamperCmdStatus"
        '
        'npeCovIncrementCommand
        '
        Me.npeCovIncrementCommand.CustomUnits = "s"
        Me.npeCovIncrementCommand.Location = New System.Drawing.Point(5, 76)
        Me.npeCovIncrementCommand.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovIncrementCommand.MaximumValue = 6553.5
        Me.npeCovIncrementCommand.MinimumValue = 0.0R
        Me.npeCovIncrementCommand.Name = "npeCovIncrementCommand"
        Me.npeCovIncrementCommand.ObjectQuery = "CovIncrementCommand"
        Me.npeCovIncrementCommand.PropertyName = "COV Increment:"
        Me.npeCovIncrementCommand.Size = New System.Drawing.Size(395, 25)
        Me.npeCovIncrementCommand.TabIndex = 2
        Me.npeCovIncrementCommand.UnitsChangeable = False
        '
        'npeCovMinSendTimeCommand
        '
        Me.npeCovMinSendTimeCommand.CustomUnits = "s"
        Me.npeCovMinSendTimeCommand.Location = New System.Drawing.Point(5, 22)
        Me.npeCovMinSendTimeCommand.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMinSendTimeCommand.MaximumValue = 6553.5
        Me.npeCovMinSendTimeCommand.MinimumValue = 0.0R
        Me.npeCovMinSendTimeCommand.Name = "npeCovMinSendTimeCommand"
        Me.npeCovMinSendTimeCommand.ObjectQuery = "CovMinSendTimeCommand"
        Me.npeCovMinSendTimeCommand.PropertyName = "Min send time:"
        Me.npeCovMinSendTimeCommand.Size = New System.Drawing.Size(395, 25)
        Me.npeCovMinSendTimeCommand.TabIndex = 0
        Me.npeCovMinSendTimeCommand.UnitsChangeable = False
        '
        'npeCovPeriodCommand
        '
        Me.npeCovPeriodCommand.CustomUnits = "s"
        Me.npeCovPeriodCommand.Location = New System.Drawing.Point(5, 49)
        Me.npeCovPeriodCommand.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovPeriodCommand.MaximumValue = 6553.5
        Me.npeCovPeriodCommand.MinimumValue = 0.0R
        Me.npeCovPeriodCommand.Name = "npeCovPeriodCommand"
        Me.npeCovPeriodCommand.ObjectQuery = "CovPeriodCommand"
        Me.npeCovPeriodCommand.PropertyName = "Max send time:"
        Me.npeCovPeriodCommand.Size = New System.Drawing.Size(395, 25)
        Me.npeCovPeriodCommand.TabIndex = 1
        Me.npeCovPeriodCommand.UnitsChangeable = False
        '
        'ogbDamperPos
        '
        Me.ogbDamperPos.Controls.Add(Me.npeCovIncrementPosition)
        Me.ogbDamperPos.Controls.Add(Me.npeCovMinSendTimePosition)
        Me.ogbDamperPos.Controls.Add(Me.npeCovPeriodPosition)
        Me.ogbDamperPos.Location = New System.Drawing.Point(3, 3)
        Me.ogbDamperPos.Name = "ogbDamperPos"
        Me.ogbDamperPos.Size = New System.Drawing.Size(410, 111)
        Me.ogbDamperPos.TabIndex = 0
        Me.ogbDamperPos.TabStop = False
        Me.ogbDamperPos.Text = "ogbDamperPos"
        '
        'npeCovIncrementPosition
        '
        Me.npeCovIncrementPosition.CustomUnits = "s"
        Me.npeCovIncrementPosition.Location = New System.Drawing.Point(5, 76)
        Me.npeCovIncrementPosition.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovIncrementPosition.MaximumValue = 6553.5
        Me.npeCovIncrementPosition.MinimumValue = 0.0R
        Me.npeCovIncrementPosition.Name = "npeCovIncrementPosition"
        Me.npeCovIncrementPosition.ObjectQuery = "CovIncrementPosition"
        Me.npeCovIncrementPosition.PropertyName = "COV Increment:"
        Me.npeCovIncrementPosition.Size = New System.Drawing.Size(395, 25)
        Me.npeCovIncrementPosition.TabIndex = 2
        Me.npeCovIncrementPosition.UnitsChangeable = False
        '
        'npeCovMinSendTimePosition
        '
        Me.npeCovMinSendTimePosition.CustomUnits = "s"
        Me.npeCovMinSendTimePosition.Location = New System.Drawing.Point(5, 22)
        Me.npeCovMinSendTimePosition.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMinSendTimePosition.MaximumValue = 6553.5
        Me.npeCovMinSendTimePosition.MinimumValue = 0.0R
        Me.npeCovMinSendTimePosition.Name = "npeCovMinSendTimePosition"
        Me.npeCovMinSendTimePosition.ObjectQuery = "CovMinSendTimePosition"
        Me.npeCovMinSendTimePosition.PropertyName = "Min send time:"
        Me.npeCovMinSendTimePosition.Size = New System.Drawing.Size(395, 25)
        Me.npeCovMinSendTimePosition.TabIndex = 0
        Me.npeCovMinSendTimePosition.UnitsChangeable = False
        '
        'npeCovPeriodPosition
        '
        Me.npeCovPeriodPosition.CustomUnits = "s"
        Me.npeCovPeriodPosition.Location = New System.Drawing.Point(5, 49)
        Me.npeCovPeriodPosition.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovPeriodPosition.MaximumValue = 6553.5
        Me.npeCovPeriodPosition.MinimumValue = 0.0R
        Me.npeCovPeriodPosition.Name = "npeCovPeriodPosition"
        Me.npeCovPeriodPosition.ObjectQuery = "CovPeriodPosition"
        Me.npeCovPeriodPosition.PropertyName = "Max send time:"
        Me.npeCovPeriodPosition.Size = New System.Drawing.Size(395, 25)
        Me.npeCovPeriodPosition.TabIndex = 1
        Me.npeCovPeriodPosition.UnitsChangeable = False
        '
        'InternalActuatorConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 377)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1179")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "InternalActuatorConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ogbDamperCmdControl.ResumeLayout(False)
        CType(Me.npeDamperCmdPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbDamperCmdStatus.ResumeLayout(False)
        CType(Me.npeCovIncrementCommand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCovMinSendTimeCommand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCovPeriodCommand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbDamperPos.ResumeLayout(False)
        CType(Me.npeCovIncrementPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCovMinSendTimePosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCovPeriodPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents npeCovMinSendTimePosition As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCovPeriodPosition As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbDamperPos As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeCovIncrementPosition As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbDamperCmdControl As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeDamperCmdPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbDamperCmdStatus As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeCovIncrementCommand As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCovMinSendTimeCommand As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCovPeriodCommand As Braretix.Network.Win.NumericPropertyEditor
End Class
End Namespace
