<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppointmentEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim DateTimeIncrement1 As Infragistics.Shared.DateTimeIncrement = New Infragistics.Shared.DateTimeIncrement
        Dim DateTimeIncrement2 As Infragistics.Shared.DateTimeIncrement = New Infragistics.Shared.DateTimeIncrement
        Me.PanelPaddingBase = New System.Windows.Forms.Panel
        Me.PanelBorderBase = New Infragistics.Win.Misc.UltraPanel
        Me.PanelPaddingScheduleValue = New System.Windows.Forms.Panel
        Me.ScheduleDefaultValue1 = New Braretix.Scheduler.UI.Controls.ScheduleDefaultValue
        Me.PanelPaddingGroupBox = New System.Windows.Forms.Panel
        Me.GroupBoxTimeValue = New Infragistics.Win.Misc.UltraGroupBox
        Me.PanelBorderInGroupProperties = New Infragistics.Win.Misc.UltraPanel
        Me.PanelEndTime = New System.Windows.Forms.Panel
        Me.DateTimeEditorEndTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel
        Me.PanelStartTime = New System.Windows.Forms.Panel
        Me.DateTimeEditorStartTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel
        Me.PanelEnum = New System.Windows.Forms.Panel
        Me.ComboBoxEnum = New System.Windows.Forms.ComboBox
        Me.LabelEnum = New Infragistics.Win.Misc.UltraLabel
        Me.PanelPaddingBase.SuspendLayout()
        Me.PanelBorderBase.ClientArea.SuspendLayout()
        Me.PanelBorderBase.SuspendLayout()
        Me.PanelPaddingScheduleValue.SuspendLayout()
        Me.PanelPaddingGroupBox.SuspendLayout()
        CType(Me.GroupBoxTimeValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxTimeValue.SuspendLayout()
        Me.PanelBorderInGroupProperties.ClientArea.SuspendLayout()
        Me.PanelBorderInGroupProperties.SuspendLayout()
        Me.PanelEndTime.SuspendLayout()
        CType(Me.DateTimeEditorEndTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelStartTime.SuspendLayout()
        CType(Me.DateTimeEditorStartTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEnum.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelPaddingBase
        '
        Me.PanelPaddingBase.Controls.Add(Me.PanelBorderBase)
        Me.PanelPaddingBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingBase.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingBase.Name = "PanelPaddingBase"
        Me.PanelPaddingBase.Size = New System.Drawing.Size(200, 226)
        Me.PanelPaddingBase.TabIndex = 0
        '
        'PanelBorderBase
        '
        Me.PanelBorderBase.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'PanelBorderBase.ClientArea
        '
        Me.PanelBorderBase.ClientArea.Controls.Add(Me.PanelPaddingScheduleValue)
        Me.PanelBorderBase.ClientArea.Controls.Add(Me.PanelPaddingGroupBox)
        Me.PanelBorderBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderBase.Location = New System.Drawing.Point(0, 0)
        Me.PanelBorderBase.Name = "PanelBorderBase"
        Me.PanelBorderBase.Size = New System.Drawing.Size(200, 226)
        Me.PanelBorderBase.TabIndex = 0
        '
        'PanelPaddingScheduleValue
        '
        Me.PanelPaddingScheduleValue.Controls.Add(Me.ScheduleDefaultValue1)
        Me.PanelPaddingScheduleValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPaddingScheduleValue.Location = New System.Drawing.Point(0, 116)
        Me.PanelPaddingScheduleValue.Name = "PanelPaddingScheduleValue"
        Me.PanelPaddingScheduleValue.Size = New System.Drawing.Size(198, 106)
        Me.PanelPaddingScheduleValue.TabIndex = 3
        '
        'ScheduleDefaultValue1
        '
        Me.ScheduleDefaultValue1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ScheduleDefaultValue1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScheduleDefaultValue1.Location = New System.Drawing.Point(0, 0)
        Me.ScheduleDefaultValue1.MaximumSize = New System.Drawing.Size(2000, 104)
        Me.ScheduleDefaultValue1.MinimumSize = New System.Drawing.Size(0, 104)
        Me.ScheduleDefaultValue1.Name = "ScheduleDefaultValue1"
        Me.ScheduleDefaultValue1.Padding = New System.Windows.Forms.Padding(3)
        Me.ScheduleDefaultValue1.Size = New System.Drawing.Size(198, 104)
        Me.ScheduleDefaultValue1.TabIndex = 0
        Me.ScheduleDefaultValue1.Visible = False
        '
        'PanelPaddingGroupBox
        '
        Me.PanelPaddingGroupBox.Controls.Add(Me.GroupBoxTimeValue)
        Me.PanelPaddingGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPaddingGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingGroupBox.Name = "PanelPaddingGroupBox"
        Me.PanelPaddingGroupBox.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelPaddingGroupBox.Size = New System.Drawing.Size(198, 116)
        Me.PanelPaddingGroupBox.TabIndex = 1
        '
        'GroupBoxTimeValue
        '
        Me.GroupBoxTimeValue.ContentPadding.Bottom = 3
        Me.GroupBoxTimeValue.ContentPadding.Left = 4
        Me.GroupBoxTimeValue.ContentPadding.Right = 3
        Me.GroupBoxTimeValue.ContentPadding.Top = 6
        Me.GroupBoxTimeValue.Controls.Add(Me.PanelBorderInGroupProperties)
        Me.GroupBoxTimeValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxTimeValue.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxTimeValue.Name = "GroupBoxTimeValue"
        Me.GroupBoxTimeValue.Size = New System.Drawing.Size(192, 110)
        Me.GroupBoxTimeValue.TabIndex = 0
        Me.GroupBoxTimeValue.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
        '
        'PanelBorderInGroupProperties
        '
        '
        'PanelBorderInGroupProperties.ClientArea
        '
        Me.PanelBorderInGroupProperties.ClientArea.Controls.Add(Me.PanelEndTime)
        Me.PanelBorderInGroupProperties.ClientArea.Controls.Add(Me.PanelStartTime)
        Me.PanelBorderInGroupProperties.ClientArea.Controls.Add(Me.PanelEnum)
        Me.PanelBorderInGroupProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderInGroupProperties.Location = New System.Drawing.Point(7, 6)
        Me.PanelBorderInGroupProperties.Name = "PanelBorderInGroupProperties"
        Me.PanelBorderInGroupProperties.Size = New System.Drawing.Size(179, 98)
        Me.PanelBorderInGroupProperties.TabIndex = 4
        '
        'PanelEndTime
        '
        Me.PanelEndTime.Controls.Add(Me.DateTimeEditorEndTime)
        Me.PanelEndTime.Controls.Add(Me.UltraLabel3)
        Me.PanelEndTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEndTime.Location = New System.Drawing.Point(0, 68)
        Me.PanelEndTime.Name = "PanelEndTime"
        Me.PanelEndTime.Padding = New System.Windows.Forms.Padding(3, 3, 6, 3)
        Me.PanelEndTime.Size = New System.Drawing.Size(179, 28)
        Me.PanelEndTime.TabIndex = 5
        '
        'DateTimeEditorEndTime
        '
        Me.DateTimeEditorEndTime.DateTime = New Date(2013, 8, 8, 16, 8, 28, 984)
        Me.DateTimeEditorEndTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DateTimeEditorEndTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.DateTimeEditorEndTime.FormatString = "hh:mm tt"
        Me.DateTimeEditorEndTime.Location = New System.Drawing.Point(61, 3)
        Me.DateTimeEditorEndTime.MaskInput = "{LOC}hh:mm tt"
        Me.DateTimeEditorEndTime.Name = "DateTimeEditorEndTime"
        Me.DateTimeEditorEndTime.NullText = "<Select One>"
        Me.DateTimeEditorEndTime.ShowInkButton = Infragistics.Win.ShowInkButton.OnFocus
        Me.DateTimeEditorEndTime.Size = New System.Drawing.Size(112, 21)
        Me.DateTimeEditorEndTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        DateTimeIncrement1.Minutes = 1
        Me.DateTimeEditorEndTime.SpinIncrement = DateTimeIncrement1
        Me.DateTimeEditorEndTime.SpinWrap = True
        Me.DateTimeEditorEndTime.TabIndex = 3
        Me.DateTimeEditorEndTime.Value = New Date(2013, 8, 8, 16, 8, 28, 984)
        '
        'UltraLabel3
        '
        Me.UltraLabel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.UltraLabel3.Location = New System.Drawing.Point(3, 3)
        Me.UltraLabel3.Name = "UltraLabel3"
        Me.UltraLabel3.Padding = New System.Drawing.Size(0, 4)
        Me.UltraLabel3.Size = New System.Drawing.Size(58, 22)
        Me.UltraLabel3.TabIndex = 0
        Me.UltraLabel3.Text = "End Time"
        '
        'PanelStartTime
        '
        Me.PanelStartTime.Controls.Add(Me.DateTimeEditorStartTime)
        Me.PanelStartTime.Controls.Add(Me.UltraLabel2)
        Me.PanelStartTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelStartTime.Location = New System.Drawing.Point(0, 34)
        Me.PanelStartTime.Name = "PanelStartTime"
        Me.PanelStartTime.Padding = New System.Windows.Forms.Padding(3, 3, 6, 3)
        Me.PanelStartTime.Size = New System.Drawing.Size(179, 34)
        Me.PanelStartTime.TabIndex = 4
        '
        'DateTimeEditorStartTime
        '
        Me.DateTimeEditorStartTime.DateTime = New Date(2013, 8, 8, 16, 8, 29, 0)
        Me.DateTimeEditorStartTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DateTimeEditorStartTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.DateTimeEditorStartTime.FormatString = ""
        Me.DateTimeEditorStartTime.Location = New System.Drawing.Point(61, 3)
        Me.DateTimeEditorStartTime.MaskInput = "{LOC}hh:mm"
        Me.DateTimeEditorStartTime.Name = "DateTimeEditorStartTime"
        Me.DateTimeEditorStartTime.NullText = "<Select One>"
        Me.DateTimeEditorStartTime.ShowInkButton = Infragistics.Win.ShowInkButton.OnFocus
        Me.DateTimeEditorStartTime.Size = New System.Drawing.Size(112, 21)
        Me.DateTimeEditorStartTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        DateTimeIncrement2.Minutes = 1
        Me.DateTimeEditorStartTime.SpinIncrement = DateTimeIncrement2
        Me.DateTimeEditorStartTime.SpinWrap = True
        Me.DateTimeEditorStartTime.TabIndex = 2
        Me.DateTimeEditorStartTime.Value = New Date(2013, 8, 8, 16, 8, 29, 0)
        '
        'UltraLabel2
        '
        Me.UltraLabel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.UltraLabel2.Location = New System.Drawing.Point(3, 3)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Padding = New System.Drawing.Size(0, 4)
        Me.UltraLabel2.Size = New System.Drawing.Size(58, 28)
        Me.UltraLabel2.TabIndex = 0
        Me.UltraLabel2.Text = "Start Time"
        '
        'PanelEnum
        '
        Me.PanelEnum.Controls.Add(Me.ComboBoxEnum)
        Me.PanelEnum.Controls.Add(Me.LabelEnum)
        Me.PanelEnum.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEnum.Location = New System.Drawing.Point(0, 0)
        Me.PanelEnum.Name = "PanelEnum"
        Me.PanelEnum.Padding = New System.Windows.Forms.Padding(3, 3, 6, 3)
        Me.PanelEnum.Size = New System.Drawing.Size(179, 34)
        Me.PanelEnum.TabIndex = 6
        '
        'ComboBoxEnum
        '
        Me.ComboBoxEnum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxEnum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEnum.FormattingEnabled = True
        Me.ComboBoxEnum.Location = New System.Drawing.Point(61, 3)
        Me.ComboBoxEnum.Name = "ComboBoxEnum"
        Me.ComboBoxEnum.Size = New System.Drawing.Size(112, 21)
        Me.ComboBoxEnum.TabIndex = 0
        '
        'LabelEnum
        '
        Me.LabelEnum.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelEnum.Location = New System.Drawing.Point(3, 3)
        Me.LabelEnum.Name = "LabelEnum"
        Me.LabelEnum.Padding = New System.Drawing.Size(0, 4)
        Me.LabelEnum.Size = New System.Drawing.Size(58, 28)
        Me.LabelEnum.TabIndex = 0
        Me.LabelEnum.Text = "Value"
        '
        'AppointmentEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelPaddingBase)
        Me.Name = "AppointmentEditor"
        Me.Size = New System.Drawing.Size(200, 226)
        Me.PanelPaddingBase.ResumeLayout(False)
        Me.PanelBorderBase.ClientArea.ResumeLayout(False)
        Me.PanelBorderBase.ResumeLayout(False)
        Me.PanelPaddingScheduleValue.ResumeLayout(False)
        Me.PanelPaddingGroupBox.ResumeLayout(False)
        CType(Me.GroupBoxTimeValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxTimeValue.ResumeLayout(False)
        Me.PanelBorderInGroupProperties.ClientArea.ResumeLayout(False)
        Me.PanelBorderInGroupProperties.ResumeLayout(False)
        Me.PanelEndTime.ResumeLayout(False)
        Me.PanelEndTime.PerformLayout()
        CType(Me.DateTimeEditorEndTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelStartTime.ResumeLayout(False)
        Me.PanelStartTime.PerformLayout()
        CType(Me.DateTimeEditorStartTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEnum.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelPaddingBase As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderBase As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents GroupBoxTimeValue As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents PanelBorderInGroupProperties As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanelEndTime As System.Windows.Forms.Panel
    Friend WithEvents UltraLabel3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents PanelStartTime As System.Windows.Forms.Panel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents DateTimeEditorStartTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents DateTimeEditorEndTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents PanelPaddingGroupBox As System.Windows.Forms.Panel
    Friend WithEvents PanelEnum As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxEnum As System.Windows.Forms.ComboBox
    Friend WithEvents LabelEnum As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents PanelPaddingScheduleValue As System.Windows.Forms.Panel
    Friend WithEvents ScheduleDefaultValue1 As Braretix.Scheduler.UI.Controls.ScheduleDefaultValue

End Class
