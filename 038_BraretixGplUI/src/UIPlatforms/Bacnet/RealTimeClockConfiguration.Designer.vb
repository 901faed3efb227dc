Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RealTimeClockConfiguration
    Inherits BacnetResourceConfiguration

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim CheckBoxlListItem1 As Braretix.Win.CheckBoxlListItem = New Braretix.Win.CheckBoxlListItem()
        Me.grpDstOptions = New System.Windows.Forms.GroupBox()
        Me.npeDstDaylightDateOffset = New Braretix.Network.Win.NumericPropertyEditor()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.npeDstMinuteStop = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeDstHourStop = New Braretix.Network.Win.NumericPropertyEditor()
        Me.EpeDstMonthStop = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EpeDstDayStop = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EpeDstWeekStop = New Braretix.Network.Win.EnumPropertyEditor()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.npeDstMinuteStart = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeDstHourStart = New Braretix.Network.Win.NumericPropertyEditor()
        Me.EpeDstDayStart = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EpeDstMonthStart = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EpeDstWeekStart = New Braretix.Network.Win.EnumPropertyEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.chkDstEnabled = New Braretix.Win.Controls.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnReadDateTime = New System.Windows.Forms.Button()
        Me.epeTimeZone = New Braretix.Network.Win.EnumPropertyEditor()
        Me.btnSynchronize = New System.Windows.Forms.Button()
        Me.txtDateTime = New System.Windows.Forms.TextBox()
        Me.pnlDateTime = New System.Windows.Forms.Panel()
        Me.lnklConfigureTimeSyncService = New System.Windows.Forms.LinkLabel()
        Me.Panel1.SuspendLayout()
        Me.grpDstOptions.SuspendLayout()
        CType(Me.npeDstDaylightDateOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.npeDstMinuteStop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeDstHourStop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.npeDstMinuteStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeDstHourStart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDateTime.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lnklConfigureTimeSyncService)
        Me.Panel1.Location = New System.Drawing.Point(0, 345)
        Me.Panel1.Size = New System.Drawing.Size(572, 38)
        Me.Panel1.Controls.SetChildIndex(Me.lnklConfigureTimeSyncService, 0)
        Me.Panel1.Controls.SetChildIndex(Me.btnOK, 0)
        Me.Panel1.Controls.SetChildIndex(Me.btnCancel, 0)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(485, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(404, 3)
        '
        'grpDstOptions
        '
        Me.grpDstOptions.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.grpDstOptions.Controls.Add(Me.npeDstDaylightDateOffset)
        Me.grpDstOptions.Controls.Add(Me.GroupBox2)
        Me.grpDstOptions.Controls.Add(Me.GroupBox1)
        Me.grpDstOptions.Enabled = False
        Me.grpDstOptions.Location = New System.Drawing.Point(12, 89)
        Me.grpDstOptions.Name = "grpDstOptions"
        Me.grpDstOptions.Size = New System.Drawing.Size(548, 245)
        Me.grpDstOptions.TabIndex = 4
        Me.grpDstOptions.TabStop = False
        '
        'npeDstDaylightDateOffset
        '
        Me.npeDstDaylightDateOffset.Location = New System.Drawing.Point(16, 208)
        Me.npeDstDaylightDateOffset.MaximumValue = 60.0R
        Me.npeDstDaylightDateOffset.MinimumValue = 0R
        Me.npeDstDaylightDateOffset.Name = "npeDstDaylightDateOffset"
        Me.npeDstDaylightDateOffset.NumericFormat = "0"
        Me.npeDstDaylightDateOffset.ObjectQuery = "DstMinuteOffset"
        Me.npeDstDaylightDateOffset.PropertyName = "Offset:"
        Me.npeDstDaylightDateOffset.Size = New System.Drawing.Size(308, 25)
        Me.npeDstDaylightDateOffset.TabIndex = 2
        Me.npeDstDaylightDateOffset.UnitsChangeable = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.npeDstMinuteStop)
        Me.GroupBox2.Controls.Add(Me.npeDstHourStop)
        Me.GroupBox2.Controls.Add(Me.EpeDstMonthStop)
        Me.GroupBox2.Controls.Add(Me.EpeDstDayStop)
        Me.GroupBox2.Controls.Add(Me.EpeDstWeekStop)
        Me.GroupBox2.Location = New System.Drawing.Point(280, 21)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(253, 177)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Stop"
        '
        'npeDstMinuteStop
        '
        Me.npeDstMinuteStop.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.npeDstMinuteStop.EditingControlWidth = 75
        Me.npeDstMinuteStop.Location = New System.Drawing.Point(15, 142)
        Me.npeDstMinuteStop.MaximumValue = 59.0R
        Me.npeDstMinuteStop.MinimumValue = 0R
        Me.npeDstMinuteStop.Name = "npeDstMinuteStop"
        Me.npeDstMinuteStop.ObjectQuery = "DstMinuteStop"
        Me.npeDstMinuteStop.PropertyName = "Minute:"
        Me.npeDstMinuteStop.Size = New System.Drawing.Size(232, 25)
        Me.npeDstMinuteStop.TabIndex = 4
        Me.npeDstMinuteStop.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'npeDstHourStop
        '
        Me.npeDstHourStop.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.npeDstHourStop.EditingControlWidth = 75
        Me.npeDstHourStop.Location = New System.Drawing.Point(15, 112)
        Me.npeDstHourStop.MaximumValue = 23.0R
        Me.npeDstHourStop.MinimumValue = 0R
        Me.npeDstHourStop.Name = "npeDstHourStop"
        Me.npeDstHourStop.NumericFormat = "0"
        Me.npeDstHourStop.ObjectQuery = "DstHourStop"
        Me.npeDstHourStop.PropertyName = "Hour:"
        Me.npeDstHourStop.Size = New System.Drawing.Size(232, 25)
        Me.npeDstHourStop.TabIndex = 3
        Me.npeDstHourStop.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'EpeDstMonthStop
        '
        Me.EpeDstMonthStop.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.EpeDstMonthStop.Location = New System.Drawing.Point(15, 19)
        Me.EpeDstMonthStop.Name = "EpeDstMonthStop"
        Me.EpeDstMonthStop.ObjectQuery = "DstMonthStop"
        Me.EpeDstMonthStop.PropertyName = "Month:"
        Me.EpeDstMonthStop.Size = New System.Drawing.Size(232, 25)
        Me.EpeDstMonthStop.TabIndex = 0
        '
        'EpeDstDayStop
        '
        Me.EpeDstDayStop.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.EpeDstDayStop.Location = New System.Drawing.Point(15, 81)
        Me.EpeDstDayStop.Name = "EpeDstDayStop"
        Me.EpeDstDayStop.ObjectQuery = "DstDayStop"
        Me.EpeDstDayStop.PropertyName = "Day:"
        Me.EpeDstDayStop.Size = New System.Drawing.Size(232, 25)
        Me.EpeDstDayStop.TabIndex = 2
        '
        'EpeDstWeekStop
        '
        Me.EpeDstWeekStop.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.EpeDstWeekStop.Location = New System.Drawing.Point(15, 50)
        Me.EpeDstWeekStop.Name = "EpeDstWeekStop"
        Me.EpeDstWeekStop.ObjectQuery = "DstWeekStop"
        Me.EpeDstWeekStop.PropertyName = "Week:"
        Me.EpeDstWeekStop.Size = New System.Drawing.Size(232, 25)
        Me.EpeDstWeekStop.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.npeDstMinuteStart)
        Me.GroupBox1.Controls.Add(Me.npeDstHourStart)
        Me.GroupBox1.Controls.Add(Me.EpeDstDayStart)
        Me.GroupBox1.Controls.Add(Me.EpeDstMonthStart)
        Me.GroupBox1.Controls.Add(Me.EpeDstWeekStart)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(253, 177)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Start"
        '
        'npeDstMinuteStart
        '
        Me.npeDstMinuteStart.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.npeDstMinuteStart.EditingControlWidth = 75
        Me.npeDstMinuteStart.Location = New System.Drawing.Point(18, 142)
        Me.npeDstMinuteStart.MaximumValue = 59.0R
        Me.npeDstMinuteStart.MinimumValue = 0R
        Me.npeDstMinuteStart.Name = "npeDstMinuteStart"
        Me.npeDstMinuteStart.ObjectQuery = "DstMinuteStart"
        Me.npeDstMinuteStart.PropertyName = "Minute:"
        Me.npeDstMinuteStart.Size = New System.Drawing.Size(229, 25)
        Me.npeDstMinuteStart.TabIndex = 4
        Me.npeDstMinuteStart.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'npeDstHourStart
        '
        Me.npeDstHourStart.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.npeDstHourStart.EditingControlWidth = 75
        Me.npeDstHourStart.Location = New System.Drawing.Point(18, 111)
        Me.npeDstHourStart.MaximumValue = 23.0R
        Me.npeDstHourStart.MinimumValue = 0R
        Me.npeDstHourStart.Name = "npeDstHourStart"
        Me.npeDstHourStart.NumericFormat = "0"
        Me.npeDstHourStart.ObjectQuery = "DstHourStart"
        Me.npeDstHourStart.PropertyName = "Hour:"
        Me.npeDstHourStart.Size = New System.Drawing.Size(229, 25)
        Me.npeDstHourStart.TabIndex = 3
        Me.npeDstHourStart.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'EpeDstDayStart
        '
        Me.EpeDstDayStart.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.EpeDstDayStart.Location = New System.Drawing.Point(18, 81)
        Me.EpeDstDayStart.Name = "EpeDstDayStart"
        Me.EpeDstDayStart.ObjectQuery = "DstDayStart"
        Me.EpeDstDayStart.PropertyName = "Day:"
        Me.EpeDstDayStart.Size = New System.Drawing.Size(229, 25)
        Me.EpeDstDayStart.TabIndex = 2
        '
        'EpeDstMonthStart
        '
        Me.EpeDstMonthStart.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.EpeDstMonthStart.Location = New System.Drawing.Point(18, 19)
        Me.EpeDstMonthStart.Name = "EpeDstMonthStart"
        Me.EpeDstMonthStart.ObjectQuery = "DstMonthStart"
        Me.EpeDstMonthStart.PropertyName = "Month:"
        Me.EpeDstMonthStart.Size = New System.Drawing.Size(229, 25)
        Me.EpeDstMonthStart.TabIndex = 0
        '
        'EpeDstWeekStart
        '
        Me.EpeDstWeekStart.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.EpeDstWeekStart.Location = New System.Drawing.Point(18, 50)
        Me.EpeDstWeekStart.Name = "EpeDstWeekStart"
        Me.EpeDstWeekStart.ObjectQuery = "DstWeekStart"
        Me.EpeDstWeekStart.PropertyName = "Week:"
        Me.EpeDstWeekStart.Size = New System.Drawing.Size(229, 25)
        Me.EpeDstWeekStart.TabIndex = 1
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
        Me.chkDstEnabled.Location = New System.Drawing.Point(28, 87)
        Me.chkDstEnabled.Name = "chkDstEnabled"
        Me.chkDstEnabled.Size = New System.Drawing.Size(162, 17)
        Me.chkDstEnabled.TabIndex = 3
        Me.chkDstEnabled.Text = "Enable Daylight Saving Time"
        Me.chkDstEnabled.UseGroupBoxForeColor = True
        Me.chkDstEnabled.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Date/time:"
        '
        'btnReadDateTime
        '
        Me.btnReadDateTime.Location = New System.Drawing.Point(232, 0)
        Me.btnReadDateTime.Name = "btnReadDateTime"
        Me.btnReadDateTime.Size = New System.Drawing.Size(107, 23)
        Me.btnReadDateTime.TabIndex = 1
        Me.btnReadDateTime.Text = "Read Device Time "
        Me.btnReadDateTime.UseVisualStyleBackColor = True
        '
        'epeTimeZone
        '
        Me.epeTimeZone.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.epeTimeZone.InheritObject = False
        Me.epeTimeZone.Location = New System.Drawing.Point(12, 15)
        Me.epeTimeZone.Name = "epeTimeZone"
        Me.epeTimeZone.PropertyName = "Time zone:"
        Me.epeTimeZone.Size = New System.Drawing.Size(533, 25)
        Me.epeTimeZone.TabIndex = 0
        '
        'btnSynchronize
        '
        Me.btnSynchronize.Location = New System.Drawing.Point(345, 0)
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
        Me.pnlDateTime.Location = New System.Drawing.Point(110, 46)
        Me.pnlDateTime.Name = "pnlDateTime"
        Me.pnlDateTime.Size = New System.Drawing.Size(450, 24)
        Me.pnlDateTime.TabIndex = 2
        '
        'lnklConfigureTimeSyncService
        '
        Me.lnklConfigureTimeSyncService.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnklConfigureTimeSyncService.AutoSize = True
        Me.lnklConfigureTimeSyncService.Font = New System.Drawing.Font("Tahoma", 7.0!)
        Me.lnklConfigureTimeSyncService.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnklConfigureTimeSyncService.Location = New System.Drawing.Point(13, 10)
        Me.lnklConfigureTimeSyncService.Name = "lnklConfigureTimeSyncService"
        Me.lnklConfigureTimeSyncService.Size = New System.Drawing.Size(145, 12)
        Me.lnklConfigureTimeSyncService.TabIndex = 5
        Me.lnklConfigureTimeSyncService.TabStop = True
        Me.lnklConfigureTimeSyncService.Text = "Configure Time Sync Service..."
        '
        'RealTimeClockConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 383)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlDateTime)
        Me.Controls.Add(Me.chkDstEnabled)
        Me.Controls.Add(Me.grpDstOptions)
        Me.Controls.Add(Me.epeTimeZone)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "941")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "RealTimeClockConfiguration"
        Me.Text = "Real Time Clock Configuration"
        Me.Controls.SetChildIndex(Me.epeTimeZone, 0)
        Me.Controls.SetChildIndex(Me.grpDstOptions, 0)
        Me.Controls.SetChildIndex(Me.chkDstEnabled, 0)
        Me.Controls.SetChildIndex(Me.pnlDateTime, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.grpDstOptions.ResumeLayout(False)
        CType(Me.npeDstDaylightDateOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.npeDstMinuteStop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeDstHourStop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.npeDstMinuteStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeDstHourStart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDateTime.ResumeLayout(False)
        Me.pnlDateTime.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents epeTimeZone As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EpeDstMonthStart As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EpeDstWeekStart As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EpeDstDayStart As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EpeDstMonthStop As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EpeDstWeekStop As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EpeDstDayStop As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents grpDstOptions As System.Windows.Forms.GroupBox
    Friend WithEvents npeDstDaylightDateOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents chkDstEnabled As Braretix.Win.Controls.CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnReadDateTime As Button
    Friend WithEvents btnSynchronize As Button
    Friend WithEvents txtDateTime As TextBox
    Friend WithEvents pnlDateTime As Panel
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents npeDstMinuteStop As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeDstHourStop As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeDstMinuteStart As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeDstHourStart As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents lnklConfigureTimeSyncService As System.Windows.Forms.LinkLabel
End Class
End Namespace
