Namespace UIPlatforms.Bacnet
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class MultiStateValueAlarmConfigurator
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

        'Required by the Control Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.epeNotifyType = New Braretix.Network.Win.EnumPropertyEditor
            Me.pnlEventEnable = New System.Windows.Forms.Panel
            Me.Label3 = New System.Windows.Forms.Label
            Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor
            Me.BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor
            Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor
            Me.npeTimeDelay = New Braretix.Network.Win.NumericPropertyEditor
            Me.llblFaultAndAlarmValues = New System.Windows.Forms.LinkLabel
            Me.lnkConfigure = New System.Windows.Forms.LinkLabel
            Me.epeNotificationClass = New Braretix.Network.Win.EnumPropertyEditor
            Me.opMultiStateAlarms = New Braretix.Network.Win.ObjectPanel
            Me.tpeFaultValues = New Braretix.Network.Win.TextPropertyEditor
            Me.tpeAlarmValues = New Braretix.Network.Win.TextPropertyEditor
            Me.bpeEnableAlarms = New Braretix.Network.Win.BooleanPropertyEditor
            Me.pnlEventEnable.SuspendLayout()
            CType(Me.npeTimeDelay, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.opMultiStateAlarms.SuspendLayout()
            Me.SuspendLayout()
            '
            'epeNotifyType
            '
            Me.epeNotifyType.AutoSizeEditingControl = False
            Me.epeNotifyType.EditingControlWidth = 80
            Me.epeNotifyType.Location = New System.Drawing.Point(13, 108)
            Me.epeNotifyType.Name = "epeNotifyType"
            Me.epeNotifyType.ObjectQuery = "NotifyType"
            Me.epeNotifyType.PropertyName = "Notify type:"
            Me.epeNotifyType.Size = New System.Drawing.Size(322, 25)
            Me.epeNotifyType.TabIndex = 16
            '
            'pnlEventEnable
            '
            Me.pnlEventEnable.Controls.Add(Me.Label3)
            Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor1)
            Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor3)
            Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor2)
            Me.pnlEventEnable.Location = New System.Drawing.Point(15, 138)
            Me.pnlEventEnable.Name = "pnlEventEnable"
            Me.pnlEventEnable.Size = New System.Drawing.Size(379, 24)
            Me.pnlEventEnable.TabIndex = 14
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(-2, 3)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(73, 13)
            Me.Label3.TabIndex = 0
            Me.Label3.Text = "Event enable:"
            '
            'BooleanPropertyEditor1
            '
            Me.BooleanPropertyEditor1.AutoSizePropertyName = False
            Me.BooleanPropertyEditor1.DesignEditingControlsLeftOffset = 75
            Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(103, -3)
            Me.BooleanPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
            Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
            Me.BooleanPropertyEditor1.ObjectQuery = "EventEnable/Bits(3)"
            Me.BooleanPropertyEditor1.PropertyName = "To offnormal"
            Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(91, 25)
            Me.BooleanPropertyEditor1.TabIndex = 1
            '
            'BooleanPropertyEditor3
            '
            Me.BooleanPropertyEditor3.AutoSizePropertyName = False
            Me.BooleanPropertyEditor3.DesignEditingControlsLeftOffset = 62
            Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(275, -3)
            Me.BooleanPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
            Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
            Me.BooleanPropertyEditor3.ObjectQuery = "EventEnable/Bits(1)"
            Me.BooleanPropertyEditor3.PropertyName = "To normal"
            Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(87, 25)
            Me.BooleanPropertyEditor3.TabIndex = 3
            '
            'BooleanPropertyEditor2
            '
            Me.BooleanPropertyEditor2.AutoSizePropertyName = False
            Me.BooleanPropertyEditor2.DesignEditingControlsLeftOffset = 50
            Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(201, -3)
            Me.BooleanPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
            Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
            Me.BooleanPropertyEditor2.ObjectQuery = "EventEnable/Bits(2)"
            Me.BooleanPropertyEditor2.PropertyName = "To fault"
            Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(74, 25)
            Me.BooleanPropertyEditor2.TabIndex = 2
            '
            'npeTimeDelay
            '
            Me.npeTimeDelay.EditingControlWidth = 81
            Me.npeTimeDelay.Location = New System.Drawing.Point(12, 79)
            Me.npeTimeDelay.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
            Me.npeTimeDelay.MaximumValue = 65535
            Me.npeTimeDelay.MinimumValue = 0
            Me.npeTimeDelay.Name = "npeTimeDelay"
            Me.npeTimeDelay.ObjectQuery = "TimeDelay"
            Me.npeTimeDelay.PropertyName = "Time delay:"
            Me.npeTimeDelay.Size = New System.Drawing.Size(379, 25)
            Me.npeTimeDelay.TabIndex = 12
            Me.npeTimeDelay.UnitsChangeable = False
            '
            'llblFaultAndAlarmValues
            '
            Me.llblFaultAndAlarmValues.AutoSize = True
            Me.llblFaultAndAlarmValues.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.llblFaultAndAlarmValues.LinkColor = System.Drawing.Color.CornflowerBlue
            Me.llblFaultAndAlarmValues.Location = New System.Drawing.Point(206, 59)
            Me.llblFaultAndAlarmValues.Name = "llblFaultAndAlarmValues"
            Me.llblFaultAndAlarmValues.Size = New System.Drawing.Size(159, 12)
            Me.llblFaultAndAlarmValues.TabIndex = 70
            Me.llblFaultAndAlarmValues.TabStop = True
            Me.llblFaultAndAlarmValues.Text = "Configure fault and alarm values..."
            '
            'lnkConfigure
            '
            Me.lnkConfigure.AutoSize = True
            Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
            Me.lnkConfigure.Location = New System.Drawing.Point(234, 192)
            Me.lnkConfigure.Name = "lnkConfigure"
            Me.lnkConfigure.Size = New System.Drawing.Size(134, 12)
            Me.lnkConfigure.TabIndex = 73
            Me.lnkConfigure.TabStop = True
            Me.lnkConfigure.Text = "Configure notification class..."
            '
            'epeNotificationClass
            '
            Me.epeNotificationClass.AutoSizeEditingControl = False
            Me.epeNotificationClass.EditingControlWidth = 242
            Me.epeNotificationClass.Location = New System.Drawing.Point(13, 164)
            Me.epeNotificationClass.Name = "epeNotificationClass"
            Me.epeNotificationClass.ObjectQuery = "NotificationClassInstance"
            Me.epeNotificationClass.PropertyName = "Notification class:"
            Me.epeNotificationClass.Size = New System.Drawing.Size(376, 25)
            Me.epeNotificationClass.TabIndex = 72
            '
            'tpeFaultValues
            '
            Me.tpeFaultValues.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Standard
            Me.tpeFaultValues.DesignEditingControlsLeftOffset = 88
            Me.tpeFaultValues.EditingControlWidth = 240
            Me.tpeFaultValues.InheritObject = False
            Me.tpeFaultValues.Location = New System.Drawing.Point(12, 3)
            Me.tpeFaultValues.Margin = New System.Windows.Forms.Padding(0)
            Me.tpeFaultValues.MaxLength = 32767
            Me.tpeFaultValues.Name = "tpeFaultValues"
            Me.tpeFaultValues.ObjectQuery = "FaultValueNames"
            Me.tpeFaultValues.PropertyName = "Fault values:"
            Me.tpeFaultValues.Size = New System.Drawing.Size(379, 25)
            Me.tpeFaultValues.TabIndex = 64
            '
            'tpeAlarmValues
            '
            Me.tpeAlarmValues.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Standard
            Me.tpeAlarmValues.DesignEditingControlsLeftOffset = 88
            Me.tpeAlarmValues.EditingControlWidth = 240
            Me.tpeAlarmValues.InheritObject = False
            Me.tpeAlarmValues.Location = New System.Drawing.Point(12, 30)
            Me.tpeAlarmValues.Margin = New System.Windows.Forms.Padding(0)
            Me.tpeAlarmValues.MaxLength = 32767
            Me.tpeAlarmValues.Name = "tpeAlarmValues"
            Me.tpeAlarmValues.ObjectQuery = "AlarmValueNames"
            Me.tpeAlarmValues.PropertyName = "Alarm values:"
            Me.tpeAlarmValues.Size = New System.Drawing.Size(379, 25)
            Me.tpeAlarmValues.TabIndex = 68
            '
            'opMultiStateAlarms
            '
            Me.opMultiStateAlarms.Controls.Add(Me.tpeFaultValues)
            Me.opMultiStateAlarms.Controls.Add(Me.lnkConfigure)
            Me.opMultiStateAlarms.Controls.Add(Me.npeTimeDelay)
            Me.opMultiStateAlarms.Controls.Add(Me.epeNotificationClass)
            Me.opMultiStateAlarms.Controls.Add(Me.pnlEventEnable)
            Me.opMultiStateAlarms.Controls.Add(Me.epeNotifyType)
            Me.opMultiStateAlarms.Controls.Add(Me.llblFaultAndAlarmValues)
            Me.opMultiStateAlarms.Controls.Add(Me.tpeAlarmValues)
            Me.opMultiStateAlarms.Location = New System.Drawing.Point(0, 33)
            Me.opMultiStateAlarms.Name = "opMultiStateAlarms"
            Me.opMultiStateAlarms.ObjectQuery = "AlarmParameters"
            Me.opMultiStateAlarms.Size = New System.Drawing.Size(424, 213)
            Me.opMultiStateAlarms.TabIndex = 74
            '
            'bpeEnableAlarms
            '
            Me.bpeEnableAlarms.DesignEditingControlsLeftOffset = 90
            Me.bpeEnableAlarms.Location = New System.Drawing.Point(5, 9)
            Me.bpeEnableAlarms.Name = "bpeEnableAlarms"
            Me.bpeEnableAlarms.ObjectQuery = "AlarmEnable"
            Me.bpeEnableAlarms.PropertyName = "Enable alarms:"
            Me.bpeEnableAlarms.Size = New System.Drawing.Size(320, 23)
            Me.bpeEnableAlarms.TabIndex = 75
            '
            'MultiStateValueAlarmConfigurator
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.bpeEnableAlarms)
            Me.Controls.Add(Me.opMultiStateAlarms)
            Me.Name = "MultiStateValueAlarmConfigurator"
            Me.Size = New System.Drawing.Size(424, 249)
            Me.pnlEventEnable.ResumeLayout(False)
            Me.pnlEventEnable.PerformLayout()
            CType(Me.npeTimeDelay, System.ComponentModel.ISupportInitialize).EndInit()
            Me.opMultiStateAlarms.ResumeLayout(False)
            Me.opMultiStateAlarms.PerformLayout()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents epeNotifyType As Braretix.Network.Win.EnumPropertyEditor
        Friend WithEvents pnlEventEnable As System.Windows.Forms.Panel
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
        Friend WithEvents BooleanPropertyEditor3 As Braretix.Network.Win.BooleanPropertyEditor
        Friend WithEvents BooleanPropertyEditor2 As Braretix.Network.Win.BooleanPropertyEditor
        Friend WithEvents npeTimeDelay As Braretix.Network.Win.NumericPropertyEditor
        Friend WithEvents llblFaultAndAlarmValues As System.Windows.Forms.LinkLabel
        Friend WithEvents lnkConfigure As System.Windows.Forms.LinkLabel
        Friend WithEvents epeNotificationClass As Braretix.Network.Win.EnumPropertyEditor
        Friend WithEvents opMultiStateAlarms As Braretix.Network.Win.ObjectPanel
        Friend WithEvents bpeEnableAlarms As Braretix.Network.Win.BooleanPropertyEditor
        Friend WithEvents tpeFaultValues As Braretix.Network.Win.TextPropertyEditor
        Friend WithEvents tpeAlarmValues As Braretix.Network.Win.TextPropertyEditor

    End Class
End Namespace
