Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RealTimeClockConfiguration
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
        Dim CheckBoxlListItem1 As Braretix.Win.CheckBoxlListItem = New Braretix.Win.CheckBoxlListItem()
        Me.grpDstOptions = New System.Windows.Forms.GroupBox()
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.NumericPropertyEditor5 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.EnumPropertyEditor5 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor7 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor6 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.NumericPropertyEditor4 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor1 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.EnumPropertyEditor4 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor2 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor3 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.chkDstEnabled = New Braretix.Win.Controls.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnReadDateTime = New System.Windows.Forms.Button()
        Me.btnSynchronize = New System.Windows.Forms.Button()
        Me.txtDateTime = New System.Windows.Forms.TextBox()
        Me.pnlDateTime = New System.Windows.Forms.Panel()
        Me.ogbTimingConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel1.SuspendLayout()
        Me.grpDstOptions.SuspendLayout()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDateTime.SuspendLayout()
        Me.ogbTimingConfiguration.SuspendLayout()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 338)
        Me.Panel1.Size = New System.Drawing.Size(619, 38)
        Me.Panel1.TabIndex = 5
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(532, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(451, 3)
        '
        'grpDstOptions
        '
        Me.grpDstOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDstOptions.Controls.Add(Me.NumericPropertyEditor3)
        Me.grpDstOptions.Controls.Add(Me.GroupBox2)
        Me.grpDstOptions.Controls.Add(Me.GroupBox1)
        Me.grpDstOptions.Enabled = False
        Me.grpDstOptions.Location = New System.Drawing.Point(16, 16)
        Me.grpDstOptions.Name = "grpDstOptions"
        Me.grpDstOptions.Size = New System.Drawing.Size(550, 242)
        Me.grpDstOptions.TabIndex = 3
        Me.grpDstOptions.TabStop = False
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(16, 208)
        Me.NumericPropertyEditor3.MaximumValue = 60R
        Me.NumericPropertyEditor3.MinimumValue = 0R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.NumericFormat = "0"
        Me.NumericPropertyEditor3.ObjectQuery = "DstMinuteOffset"
        Me.NumericPropertyEditor3.PropertyName = "Offset:"
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(308, 25)
        Me.NumericPropertyEditor3.TabIndex = 2
        Me.NumericPropertyEditor3.UnitsChangeable = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.NumericPropertyEditor5)
        Me.GroupBox2.Controls.Add(Me.NumericPropertyEditor2)
        Me.GroupBox2.Controls.Add(Me.EnumPropertyEditor5)
        Me.GroupBox2.Controls.Add(Me.EnumPropertyEditor7)
        Me.GroupBox2.Controls.Add(Me.EnumPropertyEditor6)
        Me.GroupBox2.Location = New System.Drawing.Point(280, 21)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(253, 177)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Stop"
        '
        'NumericPropertyEditor5
        '
        Me.NumericPropertyEditor5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericPropertyEditor5.EditingControlWidth = 75
        Me.NumericPropertyEditor5.Location = New System.Drawing.Point(15, 142)
        Me.NumericPropertyEditor5.MaximumValue = 59R
        Me.NumericPropertyEditor5.MinimumValue = 0R
        Me.NumericPropertyEditor5.Name = "NumericPropertyEditor5"
        Me.NumericPropertyEditor5.ObjectQuery = "DstMinuteStop"
        Me.NumericPropertyEditor5.PropertyName = "Minute:"
        Me.NumericPropertyEditor5.Size = New System.Drawing.Size(232, 25)
        Me.NumericPropertyEditor5.TabIndex = 4
        Me.NumericPropertyEditor5.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericPropertyEditor2.EditingControlWidth = 75
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(15, 112)
        Me.NumericPropertyEditor2.MaximumValue = 23R
        Me.NumericPropertyEditor2.MinimumValue = 0R
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.NumericFormat = "0"
        Me.NumericPropertyEditor2.ObjectQuery = "DstHourStop"
        Me.NumericPropertyEditor2.PropertyName = "Hour:"
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(232, 25)
        Me.NumericPropertyEditor2.TabIndex = 3
        Me.NumericPropertyEditor2.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'EnumPropertyEditor5
        '
        Me.EnumPropertyEditor5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnumPropertyEditor5.Location = New System.Drawing.Point(15, 19)
        Me.EnumPropertyEditor5.Name = "EnumPropertyEditor5"
        Me.EnumPropertyEditor5.ObjectQuery = "DstMonthStop"
        Me.EnumPropertyEditor5.PropertyName = "Month:"
        Me.EnumPropertyEditor5.Size = New System.Drawing.Size(232, 25)
        Me.EnumPropertyEditor5.TabIndex = 0
        '
        'EnumPropertyEditor7
        '
        Me.EnumPropertyEditor7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnumPropertyEditor7.Location = New System.Drawing.Point(15, 81)
        Me.EnumPropertyEditor7.Name = "EnumPropertyEditor7"
        Me.EnumPropertyEditor7.ObjectQuery = "DstDayStop"
        Me.EnumPropertyEditor7.PropertyName = "Day:"
        Me.EnumPropertyEditor7.Size = New System.Drawing.Size(232, 25)
        Me.EnumPropertyEditor7.TabIndex = 2
        '
        'EnumPropertyEditor6
        '
        Me.EnumPropertyEditor6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnumPropertyEditor6.Location = New System.Drawing.Point(15, 50)
        Me.EnumPropertyEditor6.Name = "EnumPropertyEditor6"
        Me.EnumPropertyEditor6.ObjectQuery = "DstWeekStop"
        Me.EnumPropertyEditor6.PropertyName = "Week:"
        Me.EnumPropertyEditor6.Size = New System.Drawing.Size(232, 25)
        Me.EnumPropertyEditor6.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.NumericPropertyEditor4)
        Me.GroupBox1.Controls.Add(Me.NumericPropertyEditor1)
        Me.GroupBox1.Controls.Add(Me.EnumPropertyEditor4)
        Me.GroupBox1.Controls.Add(Me.EnumPropertyEditor2)
        Me.GroupBox1.Controls.Add(Me.EnumPropertyEditor3)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(253, 177)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Start"
        '
        'NumericPropertyEditor4
        '
        Me.NumericPropertyEditor4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericPropertyEditor4.EditingControlWidth = 75
        Me.NumericPropertyEditor4.Location = New System.Drawing.Point(18, 142)
        Me.NumericPropertyEditor4.MaximumValue = 59R
        Me.NumericPropertyEditor4.MinimumValue = 0R
        Me.NumericPropertyEditor4.Name = "NumericPropertyEditor4"
        Me.NumericPropertyEditor4.ObjectQuery = "DstMinuteStart"
        Me.NumericPropertyEditor4.PropertyName = "Minute:"
        Me.NumericPropertyEditor4.Size = New System.Drawing.Size(229, 25)
        Me.NumericPropertyEditor4.TabIndex = 4
        Me.NumericPropertyEditor4.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'NumericPropertyEditor1
        '
        Me.NumericPropertyEditor1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericPropertyEditor1.EditingControlWidth = 75
        Me.NumericPropertyEditor1.Location = New System.Drawing.Point(18, 111)
        Me.NumericPropertyEditor1.MaximumValue = 23R
        Me.NumericPropertyEditor1.MinimumValue = 0R
        Me.NumericPropertyEditor1.Name = "NumericPropertyEditor1"
        Me.NumericPropertyEditor1.NumericFormat = "0"
        Me.NumericPropertyEditor1.ObjectQuery = "DstHourStart"
        Me.NumericPropertyEditor1.PropertyName = "Hour:"
        Me.NumericPropertyEditor1.Size = New System.Drawing.Size(229, 25)
        Me.NumericPropertyEditor1.TabIndex = 3
        Me.NumericPropertyEditor1.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'EnumPropertyEditor4
        '
        Me.EnumPropertyEditor4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnumPropertyEditor4.Location = New System.Drawing.Point(18, 81)
        Me.EnumPropertyEditor4.Name = "EnumPropertyEditor4"
        Me.EnumPropertyEditor4.ObjectQuery = "DstDayStart"
        Me.EnumPropertyEditor4.PropertyName = "Day:"
        Me.EnumPropertyEditor4.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor4.TabIndex = 2
        '
        'EnumPropertyEditor2
        '
        Me.EnumPropertyEditor2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnumPropertyEditor2.Location = New System.Drawing.Point(18, 19)
        Me.EnumPropertyEditor2.Name = "EnumPropertyEditor2"
        Me.EnumPropertyEditor2.ObjectQuery = "DstMonthStart"
        Me.EnumPropertyEditor2.PropertyName = "Month:"
        Me.EnumPropertyEditor2.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor2.TabIndex = 0
        '
        'EnumPropertyEditor3
        '
        Me.EnumPropertyEditor3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnumPropertyEditor3.Location = New System.Drawing.Point(18, 50)
        Me.EnumPropertyEditor3.Name = "EnumPropertyEditor3"
        Me.EnumPropertyEditor3.ObjectQuery = "DstWeekStart"
        Me.EnumPropertyEditor3.PropertyName = "Week:"
        Me.EnumPropertyEditor3.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor3.TabIndex = 1
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'chkDstEnabled
        '
        Me.chkDstEnabled.AutoSize = True
        CheckBoxlListItem1.ControlAction = Braretix.Win.CheckBoxControlAction.EnabledWhenChecked
        CheckBoxlListItem1.ControlItem = Me.grpDstOptions
        Me.chkDstEnabled.ControlList.Add(CheckBoxlListItem1)
        Me.chkDstEnabled.ForeColor = System.Drawing.Color.Black
        Me.chkDstEnabled.Location = New System.Drawing.Point(32, 16)
        Me.chkDstEnabled.Name = "chkDstEnabled"
        Me.chkDstEnabled.Size = New System.Drawing.Size(162, 17)
        Me.chkDstEnabled.TabIndex = 2
        Me.chkDstEnabled.Text = "Enable Daylight Saving Time"
        Me.chkDstEnabled.UseGroupBoxForeColor = True
        Me.chkDstEnabled.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Date/time:"
        '
        'btnReadDateTime
        '
        Me.btnReadDateTime.Location = New System.Drawing.Point(232, 0)
        Me.btnReadDateTime.Name = "btnReadDateTime"
        Me.btnReadDateTime.Size = New System.Drawing.Size(145, 23)
        Me.btnReadDateTime.TabIndex = 1
        Me.btnReadDateTime.Text = "Read Device Time"
        Me.btnReadDateTime.UseVisualStyleBackColor = True
        '
        'btnSynchronize
        '
        Me.btnSynchronize.Location = New System.Drawing.Point(383, 0)
        Me.btnSynchronize.Name = "btnSynchronize"
        Me.btnSynchronize.Size = New System.Drawing.Size(75, 23)
        Me.btnSynchronize.TabIndex = 2
        Me.btnSynchronize.Text = "Synchronize"
        Me.btnSynchronize.UseVisualStyleBackColor = True
        '
        'txtDateTime
        '
        Me.txtDateTime.Location = New System.Drawing.Point(0, 1)
        Me.txtDateTime.Name = "txtDateTime"
        Me.txtDateTime.ReadOnly = True
        Me.txtDateTime.Size = New System.Drawing.Size(226, 20)
        Me.txtDateTime.TabIndex = 0
        '
        'pnlDateTime
        '
        Me.pnlDateTime.Controls.Add(Me.btnSynchronize)
        Me.pnlDateTime.Controls.Add(Me.btnReadDateTime)
        Me.pnlDateTime.Controls.Add(Me.txtDateTime)
        Me.pnlDateTime.Location = New System.Drawing.Point(110, 10)
        Me.pnlDateTime.Name = "pnlDateTime"
        Me.pnlDateTime.Size = New System.Drawing.Size(492, 24)
        Me.pnlDateTime.TabIndex = 1
        '
        'ogbTimingConfiguration
        '
        Me.ogbTimingConfiguration.Controls.Add(Me.peCovPeriod)
        Me.ogbTimingConfiguration.Controls.Add(Me.peCovMinSendTime)
        Me.ogbTimingConfiguration.Location = New System.Drawing.Point(16, 16)
        Me.ogbTimingConfiguration.Name = "ogbTimingConfiguration"
        Me.ogbTimingConfiguration.Size = New System.Drawing.Size(548, 79)
        Me.ogbTimingConfiguration.TabIndex = 4
        Me.ogbTimingConfiguration.TabStop = False
        Me.ogbTimingConfiguration.Text = "RTC - nvoTimeDate"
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
        Me.peCovMinSendTime.MinimumValue = 0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "Min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(15, 40)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(591, 291)
        Me.TabControl1.TabIndex = 6
        Me.TabControl1.TabStop = False
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.chkDstEnabled)
        Me.TabPage1.Controls.Add(Me.grpDstOptions)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(583, 265)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Configuration"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ogbTimingConfiguration)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(583, 265)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "LonWorks Properties"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'RealTimeClockConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(619, 376)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlDateTime)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "605")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "RealTimeClockConfiguration"
        Me.Text = "Real Time Clock Configuration"
        Me.Controls.SetChildIndex(Me.pnlDateTime, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.grpDstOptions.ResumeLayout(False)
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDateTime.ResumeLayout(False)
        Me.pnlDateTime.PerformLayout()
        Me.ogbTimingConfiguration.ResumeLayout(False)
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents EnumPropertyEditor2 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor3 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor4 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor5 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor6 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor7 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents grpDstOptions As System.Windows.Forms.GroupBox
    Friend WithEvents NumericPropertyEditor3 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents chkDstEnabled As Braretix.Win.Controls.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnReadDateTime As System.Windows.Forms.Button
    Friend WithEvents btnSynchronize As System.Windows.Forms.Button
    Friend WithEvents txtDateTime As System.Windows.Forms.TextBox
    Friend WithEvents pnlDateTime As System.Windows.Forms.Panel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents NumericPropertyEditor5 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor4 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor1 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbTimingConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
End Class
End Namespace
