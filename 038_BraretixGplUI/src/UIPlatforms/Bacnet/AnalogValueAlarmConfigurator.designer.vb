Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AnalogValueAlarmConfigurator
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
        Me.opAnalogAlarms = New Braretix.Network.Win.ObjectPanel()
        Me.npeLowLimit = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeTimeDelay = New Braretix.Network.Win.NumericPropertyEditor()
        Me.lnkConfigure = New System.Windows.Forms.LinkLabel()
        Me.npeDeadband = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeNotificationClass = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeHighLimit = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeNotifyType = New Braretix.Network.Win.EnumPropertyEditor()
        Me.pnlEventEnable = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.pnlLimitEnable = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor4 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor6 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.bpeEnableAlarms = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.opAnalogAlarms.SuspendLayout()
        CType(Me.npeLowLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeTimeDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeDeadband, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeHighLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEventEnable.SuspendLayout()
        Me.pnlLimitEnable.SuspendLayout()
        Me.SuspendLayout()
        '
        'opAnalogAlarms
        '
        Me.opAnalogAlarms.Controls.Add(Me.npeLowLimit)
        Me.opAnalogAlarms.Controls.Add(Me.npeTimeDelay)
        Me.opAnalogAlarms.Controls.Add(Me.lnkConfigure)
        Me.opAnalogAlarms.Controls.Add(Me.npeDeadband)
        Me.opAnalogAlarms.Controls.Add(Me.epeNotificationClass)
        Me.opAnalogAlarms.Controls.Add(Me.npeHighLimit)
        Me.opAnalogAlarms.Controls.Add(Me.epeNotifyType)
        Me.opAnalogAlarms.Controls.Add(Me.pnlEventEnable)
        Me.opAnalogAlarms.Controls.Add(Me.pnlLimitEnable)
        Me.opAnalogAlarms.Location = New System.Drawing.Point(0, 33)
        Me.opAnalogAlarms.Name = "opAnalogAlarms"
        Me.opAnalogAlarms.ObjectQuery = "AlarmParameters"
        Me.opAnalogAlarms.Size = New System.Drawing.Size(424, 229)
        Me.opAnalogAlarms.TabIndex = 19
        '
        'npeLowLimit
        '
        Me.npeLowLimit.CustomUnits = " "
        Me.npeLowLimit.EditingControlWidth = 85
        Me.npeLowLimit.Location = New System.Drawing.Point(12, 53)
        Me.npeLowLimit.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeLowLimit.MaximumValue = 3.4028234663852886E+38R
        Me.npeLowLimit.MinimumValue = -3.4028234663852886E+38R
        Me.npeLowLimit.Name = "npeLowLimit"
        Me.npeLowLimit.ObjectQuery = "LowLimit"
        Me.npeLowLimit.PropertyName = "Low limit:"
        Me.npeLowLimit.RangeVisible = False
        Me.npeLowLimit.Size = New System.Drawing.Size(379, 25)
        Me.npeLowLimit.TabIndex = 8
        Me.npeLowLimit.UnitsChangeable = False
        '
        'npeTimeDelay
        '
        Me.npeTimeDelay.EditingControlWidth = 85
        Me.npeTimeDelay.Location = New System.Drawing.Point(12, 105)
        Me.npeTimeDelay.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeTimeDelay.MaximumValue = 65535.0R
        Me.npeTimeDelay.MinimumValue = 0R
        Me.npeTimeDelay.Name = "npeTimeDelay"
        Me.npeTimeDelay.ObjectQuery = "TimeDelay"
        Me.npeTimeDelay.PropertyName = "Time delay:"
        Me.npeTimeDelay.Size = New System.Drawing.Size(379, 25)
        Me.npeTimeDelay.TabIndex = 11
        Me.npeTimeDelay.UnitsChangeable = False
        '
        'lnkConfigure
        '
        Me.lnkConfigure.AutoSize = True
        Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkConfigure.Location = New System.Drawing.Point(240, 213)
        Me.lnkConfigure.Name = "lnkConfigure"
        Me.lnkConfigure.Size = New System.Drawing.Size(134, 12)
        Me.lnkConfigure.TabIndex = 17
        Me.lnkConfigure.TabStop = True
        Me.lnkConfigure.Text = "Configure notification class..."
        '
        'npeDeadband
        '
        Me.npeDeadband.EditingControlWidth = 85
        Me.npeDeadband.Location = New System.Drawing.Point(12, 79)
        Me.npeDeadband.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeDeadband.MaximumValue = 3.4028234663852886E+38R
        Me.npeDeadband.MinimumValue = -3.4028234663852886E+38R
        Me.npeDeadband.Name = "npeDeadband"
        Me.npeDeadband.ObjectQuery = "DeadBand"
        Me.npeDeadband.PropertyName = "Deadband:"
        Me.npeDeadband.RangeVisible = False
        Me.npeDeadband.Size = New System.Drawing.Size(379, 25)
        Me.npeDeadband.TabIndex = 10
        Me.npeDeadband.UnitsChangeable = False
        Me.npeDeadband.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
        '
        'epeNotificationClass
        '
        Me.epeNotificationClass.AutoSizeEditingControl = False
        Me.epeNotificationClass.EditingControlWidth = 248
        Me.epeNotificationClass.Location = New System.Drawing.Point(13, 185)
        Me.epeNotificationClass.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.epeNotificationClass.Name = "epeNotificationClass"
        Me.epeNotificationClass.ObjectQuery = "NotificationClassInstance"
        Me.epeNotificationClass.PropertyName = "Notification class:"
        Me.epeNotificationClass.Size = New System.Drawing.Size(395, 25)
        Me.epeNotificationClass.TabIndex = 16
        '
        'npeHighLimit
        '
        Me.npeHighLimit.CustomUnits = " "
        Me.npeHighLimit.EditingControlWidth = 85
        Me.npeHighLimit.Location = New System.Drawing.Point(12, 27)
        Me.npeHighLimit.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeHighLimit.MaximumValue = 3.4028234663852886E+38R
        Me.npeHighLimit.MinimumValue = -3.4028234663852886E+38R
        Me.npeHighLimit.Name = "npeHighLimit"
        Me.npeHighLimit.ObjectQuery = "HighLimit"
        Me.npeHighLimit.PropertyName = "High limit:"
        Me.npeHighLimit.RangeVisible = False
        Me.npeHighLimit.Size = New System.Drawing.Size(379, 25)
        Me.npeHighLimit.TabIndex = 9
        Me.npeHighLimit.UnitsChangeable = False
        '
        'epeNotifyType
        '
        Me.epeNotifyType.AutoSizeEditingControl = False
        Me.epeNotifyType.EditingControlWidth = 85
        Me.epeNotifyType.Location = New System.Drawing.Point(12, 132)
        Me.epeNotifyType.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.epeNotifyType.Name = "epeNotifyType"
        Me.epeNotifyType.ObjectQuery = "NotifyType"
        Me.epeNotifyType.PropertyName = "Notify type:"
        Me.epeNotifyType.Size = New System.Drawing.Size(379, 25)
        Me.epeNotifyType.TabIndex = 15
        '
        'pnlEventEnable
        '
        Me.pnlEventEnable.Controls.Add(Me.Label3)
        Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor1)
        Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor3)
        Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor2)
        Me.pnlEventEnable.Location = New System.Drawing.Point(14, 161)
        Me.pnlEventEnable.Name = "pnlEventEnable"
        Me.pnlEventEnable.Size = New System.Drawing.Size(398, 24)
        Me.pnlEventEnable.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(-1, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Event enable:"
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.AutoSizePropertyName = False
        Me.BooleanPropertyEditor1.DesignEditingControlsLeftOffset = 75
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(104, -3)
        Me.BooleanPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "EventEnable/Bits(3)"
        Me.BooleanPropertyEditor1.PropertyName = "To offnormal"
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(94, 25)
        Me.BooleanPropertyEditor1.TabIndex = 1
        '
        'BooleanPropertyEditor3
        '
        Me.BooleanPropertyEditor3.AutoSizePropertyName = False
        Me.BooleanPropertyEditor3.DesignEditingControlsLeftOffset = 60
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(282, -3)
        Me.BooleanPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "EventEnable/Bits(1)"
        Me.BooleanPropertyEditor3.PropertyName = "To normal "
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(95, 25)
        Me.BooleanPropertyEditor3.TabIndex = 3
        '
        'BooleanPropertyEditor2
        '
        Me.BooleanPropertyEditor2.AutoSizePropertyName = False
        Me.BooleanPropertyEditor2.DesignEditingControlsLeftOffset = 50
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(205, -3)
        Me.BooleanPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "EventEnable/Bits(2)"
        Me.BooleanPropertyEditor2.PropertyName = "To fault"
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(74, 25)
        Me.BooleanPropertyEditor2.TabIndex = 2
        '
        'pnlLimitEnable
        '
        Me.pnlLimitEnable.Controls.Add(Me.Label5)
        Me.pnlLimitEnable.Controls.Add(Me.BooleanPropertyEditor4)
        Me.pnlLimitEnable.Controls.Add(Me.BooleanPropertyEditor6)
        Me.pnlLimitEnable.Location = New System.Drawing.Point(13, 4)
        Me.pnlLimitEnable.Name = "pnlLimitEnable"
        Me.pnlLimitEnable.Size = New System.Drawing.Size(398, 24)
        Me.pnlLimitEnable.TabIndex = 14
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(-2, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Limit enable:"
        '
        'BooleanPropertyEditor4
        '
        Me.BooleanPropertyEditor4.AutoSizePropertyName = False
        Me.BooleanPropertyEditor4.DesignEditingControlsLeftOffset = 35
        Me.BooleanPropertyEditor4.Location = New System.Drawing.Point(170, -3)
        Me.BooleanPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor4.Name = "BooleanPropertyEditor4"
        Me.BooleanPropertyEditor4.ObjectQuery = "LimitEnable/Bits(2)"
        Me.BooleanPropertyEditor4.PropertyName = "Low"
        Me.BooleanPropertyEditor4.Size = New System.Drawing.Size(66, 25)
        Me.BooleanPropertyEditor4.TabIndex = 1
        '
        'BooleanPropertyEditor6
        '
        Me.BooleanPropertyEditor6.AutoSizePropertyName = False
        Me.BooleanPropertyEditor6.DesignEditingControlsLeftOffset = 36
        Me.BooleanPropertyEditor6.Location = New System.Drawing.Point(104, -3)
        Me.BooleanPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor6.Name = "BooleanPropertyEditor6"
        Me.BooleanPropertyEditor6.ObjectQuery = "LimitEnable/Bits(1)"
        Me.BooleanPropertyEditor6.PropertyName = "High"
        Me.BooleanPropertyEditor6.Size = New System.Drawing.Size(68, 25)
        Me.BooleanPropertyEditor6.TabIndex = 2
        '
        'bpeEnableAlarms
        '
        Me.bpeEnableAlarms.DesignEditingControlsLeftOffset = 90
        Me.bpeEnableAlarms.Location = New System.Drawing.Point(5, 9)
        Me.bpeEnableAlarms.Name = "bpeEnableAlarms"
        Me.bpeEnableAlarms.ObjectQuery = "AlarmEnable"
        Me.bpeEnableAlarms.PropertyName = "Enable alarms:"
        Me.bpeEnableAlarms.Size = New System.Drawing.Size(320, 23)
        Me.bpeEnableAlarms.TabIndex = 18
        '
        'AnalogValueAlarmConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.opAnalogAlarms)
        Me.Controls.Add(Me.bpeEnableAlarms)
        Me.Name = "AnalogValueAlarmConfigurator"
        Me.Size = New System.Drawing.Size(424, 262)
        Me.opAnalogAlarms.ResumeLayout(False)
        Me.opAnalogAlarms.PerformLayout()
        CType(Me.npeLowLimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeTimeDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeDeadband, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeHighLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEventEnable.ResumeLayout(False)
        Me.pnlEventEnable.PerformLayout()
        Me.pnlLimitEnable.ResumeLayout(False)
        Me.pnlLimitEnable.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents epeNotifyType As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents pnlLimitEnable As Panel
    Friend WithEvents Label5 As Label
    Friend WithEvents BooleanPropertyEditor4 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor6 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents npeLowLimit As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents pnlEventEnable As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor3 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor2 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents npeHighLimit As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeDeadband As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeTimeDelay As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents lnkConfigure As LinkLabel
    Friend WithEvents epeNotificationClass As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents bpeEnableAlarms As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents opAnalogAlarms As Braretix.Network.Win.ObjectPanel
End Class
End Namespace
