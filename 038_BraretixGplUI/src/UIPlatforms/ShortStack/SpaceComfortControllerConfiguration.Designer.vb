Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpaceComfortControllerConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabHwOutput = New System.Windows.Forms.TabControl()
        Me.tabShortStackProps = New System.Windows.Forms.TabPage()
        Me.ogbUnitStatus = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeMinSentTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbNvoSpaceTemp = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeCovIncrement = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeMaxSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbNviSpaceTemp = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeMaxReceiveTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.ogbUnitStatus.SuspendLayout()
        CType(Me.npeCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeMinSentTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbNvoSpaceTemp.SuspendLayout()
        CType(Me.npeCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbNviSpaceTemp.SuspendLayout()
        CType(Me.npeMaxReceiveTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 319)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(360, 3)
        Me.btnCancel.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(279, 3)
        Me.btnOK.TabIndex = 0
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
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 301)
        Me.tabHwOutput.TabIndex = 0
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ogbUnitStatus)
        Me.tabShortStackProps.Controls.Add(Me.ogbNvoSpaceTemp)
        Me.tabShortStackProps.Controls.Add(Me.ogbNviSpaceTemp)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(416, 275)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ogbUnitStatus
        '
        Me.ogbUnitStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbUnitStatus.Controls.Add(Me.npeCovPeriod)
        Me.ogbUnitStatus.Controls.Add(Me.npeMinSentTime)
        Me.ogbUnitStatus.Location = New System.Drawing.Point(7, 183)
        Me.ogbUnitStatus.Name = "ogbUnitStatus"
        Me.ogbUnitStatus.Size = New System.Drawing.Size(401, 82)
        Me.ogbUnitStatus.TabIndex = 2
        Me.ogbUnitStatus.TabStop = False
        Me.ogbUnitStatus.Text = "nvoUnitStatus"
        '
        'npeCovPeriod
        '
        Me.npeCovPeriod.CustomUnits = "s"
        Me.npeCovPeriod.Location = New System.Drawing.Point(9, 44)
        Me.npeCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovPeriod.MaximumValue = 6553.5R
        Me.npeCovPeriod.MinimumValue = 0.0R
        Me.npeCovPeriod.Name = "npeCovPeriod"
        Me.npeCovPeriod.ObjectQuery = "UnitStatusOutputCovPeriod"
        Me.npeCovPeriod.PropertyName = "Max send time:"
        Me.npeCovPeriod.Size = New System.Drawing.Size(386, 25)
        Me.npeCovPeriod.TabIndex = 1
        Me.npeCovPeriod.UnitsChangeable = False
        '
        'npeMinSentTime
        '
        Me.npeMinSentTime.CustomUnits = "s"
        Me.npeMinSentTime.Location = New System.Drawing.Point(9, 17)
        Me.npeMinSentTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeMinSentTime.MaximumValue = 6553.5R
        Me.npeMinSentTime.MinimumValue = 0.0R
        Me.npeMinSentTime.Name = "npeMinSentTime"
        Me.npeMinSentTime.ObjectQuery = "UnitStatusOutputCovMinSendTime"
        Me.npeMinSentTime.PropertyName = "Min send time:"
        Me.npeMinSentTime.Size = New System.Drawing.Size(386, 25)
        Me.npeMinSentTime.TabIndex = 0
        Me.npeMinSentTime.UnitsChangeable = False
        '
        'ogbNvoSpaceTemp
        '
        Me.ogbNvoSpaceTemp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbNvoSpaceTemp.Controls.Add(Me.npeCovIncrement)
        Me.ogbNvoSpaceTemp.Controls.Add(Me.npeMaxSendTime)
        Me.ogbNvoSpaceTemp.Controls.Add(Me.npeMinSendTime)
        Me.ogbNvoSpaceTemp.Location = New System.Drawing.Point(7, 66)
        Me.ogbNvoSpaceTemp.Name = "ogbNvoSpaceTemp"
        Me.ogbNvoSpaceTemp.Size = New System.Drawing.Size(401, 111)
        Me.ogbNvoSpaceTemp.TabIndex = 1
        Me.ogbNvoSpaceTemp.TabStop = False
        Me.ogbNvoSpaceTemp.Text = "nvoSpaceTemp"
        '
        'npeCovIncrement
        '
        Me.npeCovIncrement.Location = New System.Drawing.Point(9, 71)
        Me.npeCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovIncrement.MaximumValue = 6553.5R
        Me.npeCovIncrement.MinimumValue = 0.0R
        Me.npeCovIncrement.Name = "npeCovIncrement"
        Me.npeCovIncrement.ObjectQuery = "SpaceTempOutputCovIncrement"
        Me.npeCovIncrement.PropertyName = "COV increment:"
        Me.npeCovIncrement.Size = New System.Drawing.Size(386, 25)
        Me.npeCovIncrement.TabIndex = 2
        Me.npeCovIncrement.UnitsChangeable = False
        '
        'npeMaxSendTime
        '
        Me.npeMaxSendTime.CustomUnits = "s"
        Me.npeMaxSendTime.Location = New System.Drawing.Point(9, 44)
        Me.npeMaxSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeMaxSendTime.MaximumValue = 6553.5R
        Me.npeMaxSendTime.MinimumValue = 0.0R
        Me.npeMaxSendTime.Name = "npeMaxSendTime"
        Me.npeMaxSendTime.ObjectQuery = "SpaceTempOutputCovPeriod"
        Me.npeMaxSendTime.PropertyName = "Max send time:"
        Me.npeMaxSendTime.Size = New System.Drawing.Size(386, 25)
        Me.npeMaxSendTime.TabIndex = 1
        Me.npeMaxSendTime.UnitsChangeable = False
        '
        'npeMinSendTime
        '
        Me.npeMinSendTime.CustomUnits = "s"
        Me.npeMinSendTime.Location = New System.Drawing.Point(9, 17)
        Me.npeMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeMinSendTime.MaximumValue = 6553.5R
        Me.npeMinSendTime.MinimumValue = 0.0R
        Me.npeMinSendTime.Name = "npeMinSendTime"
        Me.npeMinSendTime.ObjectQuery = "SpaceTempOutputCovMinSendTime"
        Me.npeMinSendTime.PropertyName = "Min send time:"
        Me.npeMinSendTime.Size = New System.Drawing.Size(386, 25)
        Me.npeMinSendTime.TabIndex = 0
        Me.npeMinSendTime.UnitsChangeable = False
        '
        'ogbNviSpaceTemp
        '
        Me.ogbNviSpaceTemp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbNviSpaceTemp.Controls.Add(Me.npeMaxReceiveTime)
        Me.ogbNviSpaceTemp.Location = New System.Drawing.Point(6, 6)
        Me.ogbNviSpaceTemp.Name = "ogbNviSpaceTemp"
        Me.ogbNviSpaceTemp.Size = New System.Drawing.Size(404, 54)
        Me.ogbNviSpaceTemp.TabIndex = 0
        Me.ogbNviSpaceTemp.TabStop = False
        Me.ogbNviSpaceTemp.Text = "nviSpaceTemp"
        '
        'npeMaxReceiveTime
        '
        Me.npeMaxReceiveTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.npeMaxReceiveTime.CustomUnits = "s"
        Me.npeMaxReceiveTime.Location = New System.Drawing.Point(9, 17)
        Me.npeMaxReceiveTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeMaxReceiveTime.MaximumValue = 6553.5R
        Me.npeMaxReceiveTime.MinimumValue = 0.0R
        Me.npeMaxReceiveTime.Name = "npeMaxReceiveTime"
        Me.npeMaxReceiveTime.ObjectQuery = "SpaceTempInputCovPeriod"
        Me.npeMaxReceiveTime.PropertyName = "Max receive time:"
        Me.npeMaxReceiveTime.Size = New System.Drawing.Size(386, 25)
        Me.npeMaxReceiveTime.TabIndex = 0
        Me.npeMaxReceiveTime.UnitsChangeable = False
        '
        'SpaceComfortControllerConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 357)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1112")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "SpaceComfortControllerConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ogbUnitStatus.ResumeLayout(False)
        CType(Me.npeCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeMinSentTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbNvoSpaceTemp.ResumeLayout(False)
        CType(Me.npeCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbNviSpaceTemp.ResumeLayout(False)
        CType(Me.npeMaxReceiveTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents ogbNviSpaceTemp As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeMaxReceiveTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbNvoSpaceTemp As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeMaxSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCovIncrement As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbUnitStatus As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeMinSentTime As Braretix.Network.Win.NumericPropertyEditor
End Class
End Namespace
