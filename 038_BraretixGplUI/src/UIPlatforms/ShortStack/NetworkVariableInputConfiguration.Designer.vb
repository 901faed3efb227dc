Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetworkVariableInputConfiguration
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
        Me.ogbDefaultOutput = New Braretix.Network.Win.ObjectGroupBox()
        Me.MultiplePropertyEditor1 = New Braretix.Network.Win.MultiplePropertyEditor()
        Me.ogbTimingConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.epeMode = New Braretix.Network.Win.EnumPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.ogbDefaultOutput.SuspendLayout()
        Me.ogbTimingConfiguration.SuspendLayout()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 289)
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
        Me.tabHwOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabHwOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 271)
        Me.tabHwOutput.TabIndex = 1
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ogbDefaultOutput)
        Me.tabShortStackProps.Controls.Add(Me.ogbTimingConfiguration)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(8)
        Me.tabShortStackProps.Size = New System.Drawing.Size(416, 245)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ogbDefaultOutput
        '
        Me.ogbDefaultOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbDefaultOutput.Controls.Add(Me.MultiplePropertyEditor1)
        Me.ogbDefaultOutput.Location = New System.Drawing.Point(8, 92)
        Me.ogbDefaultOutput.Name = "ogbDefaultOutput"
        Me.ogbDefaultOutput.Padding = New System.Windows.Forms.Padding(8)
        Me.ogbDefaultOutput.Size = New System.Drawing.Size(400, 145)
        Me.ogbDefaultOutput.TabIndex = 5
        Me.ogbDefaultOutput.TabStop = False
        Me.ogbDefaultOutput.Text = "Default Value"
        '
        'MultiplePropertyEditor1
        '
        Me.MultiplePropertyEditor1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MultiplePropertyEditor1.Location = New System.Drawing.Point(11, 24)
        Me.MultiplePropertyEditor1.Name = "MultiplePropertyEditor1"
        Me.MultiplePropertyEditor1.ObjectQuery = "DefaultOutput/ValueNode"
        Me.MultiplePropertyEditor1.PropertyNameVisible = False
        Me.MultiplePropertyEditor1.SinglePropertyPropertyNameOverride = "Value:"
        Me.MultiplePropertyEditor1.Size = New System.Drawing.Size(375, 110)
        Me.MultiplePropertyEditor1.TabIndex = 4
        '
        'ogbTimingConfiguration
        '
        Me.ogbTimingConfiguration.Controls.Add(Me.epeMode)
        Me.ogbTimingConfiguration.Controls.Add(Me.peCovPeriod)
        Me.ogbTimingConfiguration.Dock = System.Windows.Forms.DockStyle.Top
        Me.ogbTimingConfiguration.Location = New System.Drawing.Point(8, 8)
        Me.ogbTimingConfiguration.Name = "ogbTimingConfiguration"
        Me.ogbTimingConfiguration.Size = New System.Drawing.Size(400, 78)
        Me.ogbTimingConfiguration.TabIndex = 6
        Me.ogbTimingConfiguration.TabStop = False
        Me.ogbTimingConfiguration.Text = "Timing Configuration"
        '
        'epeMode
        '
        Me.epeMode.Location = New System.Drawing.Point(9, 19)
        Me.epeMode.Name = "epeMode"
        Me.epeMode.ObjectQuery = "Mode"
        Me.epeMode.PropertyName = "Mode:"
        Me.epeMode.Size = New System.Drawing.Size(385, 23)
        Me.epeMode.TabIndex = 4
        '
        'peCovPeriod
        '
        Me.peCovPeriod.CustomUnits = "s"
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 46)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 6553.5R
        Me.peCovPeriod.MinimumValue = 0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "Max receive time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(388, 25)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'NetworkVariableInputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 327)
        Me.Controls.Add(Me.tabHwOutput)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "805")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MinimumSize = New System.Drawing.Size(464, 246)
        Me.Name = "NetworkVariableInputConfiguration"
        Me.ShowIcon = False
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ogbDefaultOutput.ResumeLayout(False)
        Me.ogbTimingConfiguration.ResumeLayout(False)
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
	Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents MultiplePropertyEditor1 As Braretix.Network.Win.MultiplePropertyEditor
    Friend WithEvents ogbDefaultOutput As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents ogbTimingConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents epeMode As Braretix.Network.Win.EnumPropertyEditor
End Class
End Namespace
