Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalendarConfiguration
  Inherits ShortStackResourceConfiguration

  'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

  'Requise par le Concepteur Windows Form
  Private components As System.ComponentModel.IContainer

  'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
  'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
  'Ne la modifiez pas à l'aide de l'éditeur de code.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
    Me.tabHwOutput = New System.Windows.Forms.TabControl
    Me.tabShortStackProps = New System.Windows.Forms.TabPage
    Me.ogbStatus = New Braretix.Network.Win.ObjectGroupBox
    Me.ogbDefaultOutput = New Braretix.Network.Win.ObjectGroupBox
    Me.MultiplePropertyEditor1 = New Braretix.Network.Win.MultiplePropertyEditor
    Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor
    Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor
    Me.Panel1.SuspendLayout()
    Me.tabHwOutput.SuspendLayout()
    Me.tabShortStackProps.SuspendLayout()
    Me.ogbStatus.SuspendLayout()
    Me.ogbDefaultOutput.SuspendLayout()
    CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.Location = New System.Drawing.Point(0, 239)
    Me.Panel1.Size = New System.Drawing.Size(445, 38)
    Me.Panel1.TabIndex = 6
    '
    'btnCancel
    '
    Me.btnCancel.Location = New System.Drawing.Point(354, 3)
    '
    'btnOK
    '
    Me.btnOK.Location = New System.Drawing.Point(273, 3)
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
    Me.tabHwOutput.Size = New System.Drawing.Size(421, 221)
    Me.tabHwOutput.TabIndex = 7
    '
    'tabShortStackProps
    '
    Me.tabShortStackProps.Controls.Add(Me.ogbStatus)
    Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
    Me.tabShortStackProps.Name = "tabShortStackProps"
    Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
    Me.tabShortStackProps.Size = New System.Drawing.Size(413, 195)
    Me.tabShortStackProps.TabIndex = 1
    Me.tabShortStackProps.Text = "LonWorks Properties"
    Me.tabShortStackProps.UseVisualStyleBackColor = True
    '
    'ogbStatus
    '
    Me.ogbStatus.Controls.Add(Me.ogbDefaultOutput)
    Me.ogbStatus.Controls.Add(Me.peCovPeriod)
    Me.ogbStatus.Controls.Add(Me.peCovMinSendTime)
    Me.ogbStatus.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ogbStatus.Location = New System.Drawing.Point(3, 3)
    Me.ogbStatus.Name = "ogbStatus"
    Me.ogbStatus.Size = New System.Drawing.Size(407, 189)
    Me.ogbStatus.TabIndex = 29
    Me.ogbStatus.TabStop = False
    Me.ogbStatus.Text = "Status"
    '
    'ogbDefaultOutput
    '
    Me.ogbDefaultOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.ogbDefaultOutput.Controls.Add(Me.MultiplePropertyEditor1)
    Me.ogbDefaultOutput.Location = New System.Drawing.Point(6, 71)
    Me.ogbDefaultOutput.Name = "ogbDefaultOutput"
    Me.ogbDefaultOutput.Size = New System.Drawing.Size(395, 112)
    Me.ogbDefaultOutput.TabIndex = 28
    Me.ogbDefaultOutput.TabStop = False
    Me.ogbDefaultOutput.Text = "Default Output"
    '
    'MultiplePropertyEditor1
    '
    Me.MultiplePropertyEditor1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.MultiplePropertyEditor1.Location = New System.Drawing.Point(3, 16)
    Me.MultiplePropertyEditor1.Name = "MultiplePropertyEditor1"
    Me.MultiplePropertyEditor1.ObjectQuery = "DefaultOutput/ValueNode"
    Me.MultiplePropertyEditor1.PropertyNameVisible = False
    Me.MultiplePropertyEditor1.SinglePropertyPropertyNameOverride = "Value:"
    Me.MultiplePropertyEditor1.Size = New System.Drawing.Size(389, 93)
    Me.MultiplePropertyEditor1.TabIndex = 4
    '
    'peCovPeriod
    '
    Me.peCovPeriod.CustomUnits = "s"
    Me.peCovPeriod.Location = New System.Drawing.Point(14, 42)
    Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
    Me.peCovPeriod.MaximumValue = 6553.5
    Me.peCovPeriod.MinimumValue = 0
    Me.peCovPeriod.Name = "peCovPeriod"
    Me.peCovPeriod.ObjectQuery = "CovPeriod"
    Me.peCovPeriod.PropertyName = "Max send time:"
    Me.peCovPeriod.Size = New System.Drawing.Size(390, 25)
    Me.peCovPeriod.TabIndex = 23
    Me.peCovPeriod.UnitsChangeable = False
    '
    'peCovMinSendTime
    '
    Me.peCovMinSendTime.CustomUnits = "s"
    Me.peCovMinSendTime.Location = New System.Drawing.Point(14, 16)
    Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
    Me.peCovMinSendTime.MaximumValue = 6553.5
    Me.peCovMinSendTime.MinimumValue = 0
    Me.peCovMinSendTime.Name = "peCovMinSendTime"
    Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
    Me.peCovMinSendTime.PropertyName = "Min send time:"
    Me.peCovMinSendTime.Size = New System.Drawing.Size(390, 25)
    Me.peCovMinSendTime.TabIndex = 22
    Me.peCovMinSendTime.UnitsChangeable = False
    '
    'CalendarConfiguration
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(445, 277)
    Me.Controls.Add(Me.tabHwOutput)
    Me.HelpButton = True
    Me.HelpProvider1.SetHelpKeyword(Me, "1124")
    Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
    Me.Name = "CalendarConfiguration"
    Me.Controls.SetChildIndex(Me.Panel1, 0)
    Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    Me.tabHwOutput.ResumeLayout(False)
    Me.tabShortStackProps.ResumeLayout(False)
    Me.ogbStatus.ResumeLayout(False)
    Me.ogbDefaultOutput.ResumeLayout(False)
    CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbDefaultOutput As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents MultiplePropertyEditor1 As Braretix.Network.Win.MultiplePropertyEditor
    Friend WithEvents ogbStatus As Braretix.Network.Win.ObjectGroupBox

End Class
End Namespace
