Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NumericValueConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabHwOutput = New System.Windows.Forms.TabControl()
        Me.tabShortStackProps = New System.Windows.Forms.TabPage()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.ogbCommon = New Braretix.Network.Win.ObjectGroupBox()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        Me.ogbCommon.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 170)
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
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 152)
        Me.tabHwOutput.TabIndex = 0
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(416, 126)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.ogbCommon)
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(3)
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(410, 120)
        Me.ObjectFlowLayoutPanel1.TabIndex = 7
        '
        'ogbCommon
        '
        Me.ogbCommon.Controls.Add(Me.peCovMinSendTime)
        Me.ogbCommon.Controls.Add(Me.peCovPeriod)
        Me.ogbCommon.Location = New System.Drawing.Point(6, 6)
        Me.ogbCommon.Name = "ogbCommon"
        Me.ogbCommon.Size = New System.Drawing.Size(401, 79)
        Me.ogbCommon.TabIndex = 1
        Me.ogbCommon.TabStop = False
        Me.ogbCommon.Text = "Common"
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 17)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 6553.5R
        Me.peCovMinSendTime.MinimumValue = 0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "Min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 1
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 45)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 6553.5R
        Me.peCovPeriod.MinimumValue = 0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "Max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 0
        Me.peCovPeriod.UnitsChangeable = False
        '
        'NumericValueConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 208)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "800")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "NumericValueConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        Me.ogbCommon.ResumeLayout(False)
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ObjectFlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents ogbCommon As Braretix.Network.Win.ObjectGroupBox
End Class
End Namespace
