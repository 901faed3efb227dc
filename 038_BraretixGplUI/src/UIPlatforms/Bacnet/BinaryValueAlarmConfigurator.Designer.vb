Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BinaryValueAlarmConfigurator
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
        Me.epeNotifyType = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeTimeDelay = New Braretix.Network.Win.NumericPropertyEditor()
        Me.lnkConfigure = New System.Windows.Forms.LinkLabel()
        Me.epeNotificationClass = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor4 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor5 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor6 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.opNotificationClass = New Braretix.Network.Win.ObjectPanel()
        Me.bpeEnableAlarms = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.oflpBinaryAlarms = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.bpeAlarmValue = New Braretix.Network.Win.BooleanPropertyEditor()
        CType(Me.npeTimeDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.opNotificationClass.SuspendLayout()
        Me.oflpBinaryAlarms.SuspendLayout()
        Me.SuspendLayout()
        '
        'epeNotifyType
        '
        Me.epeNotifyType.AutoResizePropertyNameInContainer = True
        Me.epeNotifyType.AutoSizeEditingControl = False
        Me.epeNotifyType.EditingControlWidth = 80
        Me.epeNotifyType.IgnoreOperationalState = False
        Me.epeNotifyType.Location = New System.Drawing.Point(3, 61)
        Me.epeNotifyType.Name = "epeNotifyType"
        Me.epeNotifyType.ObjectQuery = "NotifyType"
        Me.epeNotifyType.PropertyName = "Notify type:"
        Me.epeNotifyType.Size = New System.Drawing.Size(322, 25)
        Me.epeNotifyType.TabIndex = 16
        '
        'npeTimeDelay
        '
        Me.npeTimeDelay.AutoResizePropertyNameInContainer = True
        Me.npeTimeDelay.AutoSizePropertyName = False
        Me.npeTimeDelay.DesignEditingControlsLeftOffset = 109
        Me.npeTimeDelay.EditingControlWidth = 80
        Me.npeTimeDelay.IgnoreOperationalState = False
        Me.npeTimeDelay.Location = New System.Drawing.Point(3, 31)
        Me.npeTimeDelay.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.npeTimeDelay.MaximumValue = 65535.0R
        Me.npeTimeDelay.MinimumValue = 0.0R
        Me.npeTimeDelay.Name = "npeTimeDelay"
        Me.npeTimeDelay.ObjectQuery = "TimeDelay"
        Me.npeTimeDelay.PropertyName = "Time delay:"
        Me.npeTimeDelay.Size = New System.Drawing.Size(378, 25)
        Me.npeTimeDelay.TabIndex = 12
        Me.npeTimeDelay.UnitsChangeable = False
        '
        'lnkConfigure
        '
        Me.lnkConfigure.AutoSize = True
        Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkConfigure.Location = New System.Drawing.Point(228, 29)
        Me.lnkConfigure.Name = "lnkConfigure"
        Me.lnkConfigure.Size = New System.Drawing.Size(134, 12)
        Me.lnkConfigure.TabIndex = 19
        Me.lnkConfigure.TabStop = True
        Me.lnkConfigure.Text = "Configure notification class..."
        '
        'epeNotificationClass
        '
        Me.epeNotificationClass.AutoResizePropertyNameInContainer = True
        Me.epeNotificationClass.AutoSizeEditingControl = False
        Me.epeNotificationClass.ControlContainerAutoAlign = Me.oflpBinaryAlarms
        Me.epeNotificationClass.EditingControlWidth = 250
        Me.epeNotificationClass.IgnoreOperationalState = False
        Me.epeNotificationClass.Location = New System.Drawing.Point(0, 0)
        Me.epeNotificationClass.Name = "epeNotificationClass"
        Me.epeNotificationClass.ObjectQuery = "NotificationClassInstance"
        Me.epeNotificationClass.PropertyName = "Notification class:"
        Me.epeNotificationClass.Size = New System.Drawing.Size(392, 25)
        Me.epeNotificationClass.TabIndex = 18
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.BooleanPropertyEditor4)
        Me.Panel1.Controls.Add(Me.BooleanPropertyEditor5)
        Me.Panel1.Controls.Add(Me.BooleanPropertyEditor6)
        Me.Panel1.Location = New System.Drawing.Point(3, 92)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 24)
        Me.Panel1.TabIndex = 21
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Event enable:"
        '
        'BooleanPropertyEditor4
        '
        Me.BooleanPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor4.AutoSizePropertyName = False
        Me.BooleanPropertyEditor4.DesignEditingControlsLeftOffset = 75
        Me.BooleanPropertyEditor4.IgnoreOperationalState = False
        Me.BooleanPropertyEditor4.Location = New System.Drawing.Point(107, -1)
        Me.BooleanPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor4.Name = "BooleanPropertyEditor4"
        Me.BooleanPropertyEditor4.ObjectQuery = "EventEnable/Bits(3)"
        Me.BooleanPropertyEditor4.PropertyName = "To offnormal"
        Me.BooleanPropertyEditor4.Size = New System.Drawing.Size(93, 25)
        Me.BooleanPropertyEditor4.TabIndex = 1
        '
        'BooleanPropertyEditor5
        '
        Me.BooleanPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor5.AutoSizePropertyName = False
        Me.BooleanPropertyEditor5.DesignEditingControlsLeftOffset = 62
        Me.BooleanPropertyEditor5.IgnoreOperationalState = False
        Me.BooleanPropertyEditor5.Location = New System.Drawing.Point(283, -1)
        Me.BooleanPropertyEditor5.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor5.Name = "BooleanPropertyEditor5"
        Me.BooleanPropertyEditor5.ObjectQuery = "EventEnable/Bits(1)"
        Me.BooleanPropertyEditor5.PropertyName = "To normal "
        Me.BooleanPropertyEditor5.Size = New System.Drawing.Size(95, 25)
        Me.BooleanPropertyEditor5.TabIndex = 3
        '
        'BooleanPropertyEditor6
        '
        Me.BooleanPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor6.AutoSizePropertyName = False
        Me.BooleanPropertyEditor6.DesignEditingControlsLeftOffset = 50
        Me.BooleanPropertyEditor6.IgnoreOperationalState = False
        Me.BooleanPropertyEditor6.Location = New System.Drawing.Point(207, -1)
        Me.BooleanPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor6.Name = "BooleanPropertyEditor6"
        Me.BooleanPropertyEditor6.ObjectQuery = "EventEnable/Bits(2)"
        Me.BooleanPropertyEditor6.PropertyName = "To fault"
        Me.BooleanPropertyEditor6.Size = New System.Drawing.Size(74, 25)
        Me.BooleanPropertyEditor6.TabIndex = 2
        '
        'opNotificationClass
        '
        Me.opNotificationClass.Controls.Add(Me.epeNotificationClass)
        Me.opNotificationClass.Controls.Add(Me.lnkConfigure)
        Me.opNotificationClass.Location = New System.Drawing.Point(3, 120)
        Me.opNotificationClass.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.opNotificationClass.Name = "opNotificationClass"
        Me.opNotificationClass.Size = New System.Drawing.Size(413, 50)
        Me.opNotificationClass.TabIndex = 22
        '
        'bpeEnableAlarms
        '
        Me.bpeEnableAlarms.AutoResizePropertyNameInContainer = True
        Me.bpeEnableAlarms.DesignEditingControlsLeftOffset = 90
        Me.bpeEnableAlarms.IgnoreOperationalState = False
        Me.bpeEnableAlarms.Location = New System.Drawing.Point(5, 9)
        Me.bpeEnableAlarms.Name = "bpeEnableAlarms"
        Me.bpeEnableAlarms.ObjectQuery = "AlarmEnable"
        Me.bpeEnableAlarms.PropertyName = "Enable alarms:"
        Me.bpeEnableAlarms.Size = New System.Drawing.Size(320, 23)
        Me.bpeEnableAlarms.TabIndex = 23
        '
        'oflpBinaryAlarms
        '
        Me.oflpBinaryAlarms.Controls.Add(Me.bpeAlarmValue)
        Me.oflpBinaryAlarms.Controls.Add(Me.npeTimeDelay)
        Me.oflpBinaryAlarms.Controls.Add(Me.epeNotifyType)
        Me.oflpBinaryAlarms.Controls.Add(Me.Panel1)
        Me.oflpBinaryAlarms.Controls.Add(Me.opNotificationClass)
        Me.oflpBinaryAlarms.Location = New System.Drawing.Point(8, 33)
        Me.oflpBinaryAlarms.Name = "oflpBinaryAlarms"
        Me.oflpBinaryAlarms.ObjectQuery = "AlarmParameters"
        Me.oflpBinaryAlarms.Size = New System.Drawing.Size(416, 169)
        Me.oflpBinaryAlarms.TabIndex = 24
        '
        'bpeAlarmValue
        '
        Me.bpeAlarmValue.AutoResizePropertyNameInContainer = True
        Me.bpeAlarmValue.AutoSizePropertyName = False
        Me.bpeAlarmValue.DesignEditingControlsLeftOffset = 109
        Me.bpeAlarmValue.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.bpeAlarmValue.IgnoreOperationalState = False
        Me.bpeAlarmValue.Location = New System.Drawing.Point(3, 3)
        Me.bpeAlarmValue.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.bpeAlarmValue.Name = "bpeAlarmValue"
        Me.bpeAlarmValue.ObjectQuery = "HighLimit"
        Me.bpeAlarmValue.OnValueCustom = 0
        Me.bpeAlarmValue.PropertyName = "Alarm value:"
        Me.bpeAlarmValue.Size = New System.Drawing.Size(319, 25)
        Me.bpeAlarmValue.TabIndex = 20
        '
        'BinaryValueAlarmConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.oflpBinaryAlarms)
        Me.Controls.Add(Me.bpeEnableAlarms)
        Me.Name = "BinaryValueAlarmConfigurator"
        Me.Size = New System.Drawing.Size(424, 204)
        CType(Me.npeTimeDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.opNotificationClass.ResumeLayout(False)
        Me.opNotificationClass.PerformLayout()
        Me.oflpBinaryAlarms.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents epeNotifyType As Network.Win.EnumPropertyEditor
    Friend WithEvents npeTimeDelay As Network.Win.NumericPropertyEditor
    Friend WithEvents lnkConfigure As LinkLabel
    Friend WithEvents epeNotificationClass As Network.Win.EnumPropertyEditor
    Friend WithEvents bpeAlarmValue As Network.Win.BooleanPropertyEditor
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents BooleanPropertyEditor4 As Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor5 As Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor6 As Network.Win.BooleanPropertyEditor
    Friend WithEvents opNotificationClass As Network.Win.ObjectPanel
    Friend WithEvents bpeEnableAlarms As Network.Win.BooleanPropertyEditor
    Friend WithEvents oflpBinaryAlarms As Network.Win.ObjectFlowLayoutPanel
End Class
End Namespace
