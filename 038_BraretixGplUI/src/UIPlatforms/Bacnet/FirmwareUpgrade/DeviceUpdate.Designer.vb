Namespace UIPlatforms.Bacnet.FirmwareUpgrade
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceUpdate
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
Me.Panel1 = New System.Windows.Forms.Panel()
Me.gbUpdateProcess = New System.Windows.Forms.GroupBox()
Me.lblRemainingTime = New System.Windows.Forms.Label()
Me.Label2 = New System.Windows.Forms.Label()
Me.lblStatus = New System.Windows.Forms.Label()
Me.prgCurrentDevice = New System.Windows.Forms.ProgressBar()
Me.Label3 = New System.Windows.Forms.Label()
Me.Label1 = New System.Windows.Forms.Label()
Me.lblDevicePercent = New System.Windows.Forms.Label()
Me.prgTotalDevice = New System.Windows.Forms.ProgressBar()
Me.lblTotalPercent = New System.Windows.Forms.Label()
Me.lblDeviceUpdated = New System.Windows.Forms.Label()
Me.Label4 = New System.Windows.Forms.Label()
Me.Label6 = New System.Windows.Forms.Label()
Me.lblCurrentDeviceName = New System.Windows.Forms.Label()
Me.bgWorker = New System.ComponentModel.BackgroundWorker()
Me.Panel1.SuspendLayout()
Me.gbUpdateProcess.SuspendLayout()
Me.SuspendLayout()
'
'Panel1
'
Me.Panel1.Controls.Add(Me.gbUpdateProcess)
Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
Me.Panel1.Location = New System.Drawing.Point(0, 0)
Me.Panel1.Name = "Panel1"
Me.Panel1.Size = New System.Drawing.Size(480, 340)
Me.Panel1.TabIndex = 1
'
'gbUpdateProcess
'
Me.gbUpdateProcess.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.gbUpdateProcess.Controls.Add(Me.lblRemainingTime)
Me.gbUpdateProcess.Controls.Add(Me.Label2)
Me.gbUpdateProcess.Controls.Add(Me.lblStatus)
Me.gbUpdateProcess.Controls.Add(Me.prgCurrentDevice)
Me.gbUpdateProcess.Controls.Add(Me.Label3)
Me.gbUpdateProcess.Controls.Add(Me.Label1)
Me.gbUpdateProcess.Controls.Add(Me.lblDevicePercent)
Me.gbUpdateProcess.Controls.Add(Me.prgTotalDevice)
Me.gbUpdateProcess.Controls.Add(Me.lblTotalPercent)
Me.gbUpdateProcess.Controls.Add(Me.lblDeviceUpdated)
Me.gbUpdateProcess.Controls.Add(Me.Label4)
Me.gbUpdateProcess.Controls.Add(Me.Label6)
Me.gbUpdateProcess.Controls.Add(Me.lblCurrentDeviceName)
Me.gbUpdateProcess.Location = New System.Drawing.Point(3, 4)
Me.gbUpdateProcess.Name = "gbUpdateProcess"
Me.gbUpdateProcess.Size = New System.Drawing.Size(474, 252)
Me.gbUpdateProcess.TabIndex = 12
Me.gbUpdateProcess.TabStop = False
'
'lblRemainingTime
'
Me.lblRemainingTime.AutoSize = True
Me.lblRemainingTime.Location = New System.Drawing.Point(179, 196)
Me.lblRemainingTime.Name = "lblRemainingTime"
Me.lblRemainingTime.Size = New System.Drawing.Size(0, 13)
Me.lblRemainingTime.TabIndex = 16
'
'Label2
'
Me.Label2.AutoSize = True
Me.Label2.Location = New System.Drawing.Point(16, 196)
Me.Label2.Name = "Label2"
Me.Label2.Size = New System.Drawing.Size(126, 13)
Me.Label2.TabIndex = 16
Me.Label2.Text = "Estimated remaining time:"
'
'lblStatus
'
Me.lblStatus.AutoSize = True
Me.lblStatus.Location = New System.Drawing.Point(16, 227)
Me.lblStatus.Name = "lblStatus"
Me.lblStatus.Size = New System.Drawing.Size(40, 13)
Me.lblStatus.TabIndex = 15
Me.lblStatus.Text = "Status:"
'
'prgCurrentDevice
'
Me.prgCurrentDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.prgCurrentDevice.Location = New System.Drawing.Point(19, 122)
Me.prgCurrentDevice.Name = "prgCurrentDevice"
Me.prgCurrentDevice.Size = New System.Drawing.Size(436, 23)
Me.prgCurrentDevice.TabIndex = 9
'
'Label3
'
Me.Label3.AutoSize = True
Me.Label3.Location = New System.Drawing.Point(16, 36)
Me.Label3.Name = "Label3"
Me.Label3.Size = New System.Drawing.Size(116, 13)
Me.Label3.TabIndex = 2
Me.Label3.Text = "Total upgrade progress"
'
'Label1
'
Me.Label1.AutoSize = True
Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label1.Location = New System.Drawing.Point(12, 0)
Me.Label1.Name = "Label1"
Me.Label1.Size = New System.Drawing.Size(294, 13)
Me.Label1.TabIndex = 0
Me.Label1.Text = "The devices you have selected are currently being upgraded"
'
'lblDevicePercent
'
Me.lblDevicePercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.lblDevicePercent.AutoSize = True
Me.lblDevicePercent.Location = New System.Drawing.Point(431, 148)
Me.lblDevicePercent.Name = "lblDevicePercent"
Me.lblDevicePercent.Size = New System.Drawing.Size(24, 13)
Me.lblDevicePercent.TabIndex = 10
Me.lblDevicePercent.Text = "0 %"
'
'prgTotalDevice
'
Me.prgTotalDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.prgTotalDevice.Location = New System.Drawing.Point(19, 52)
Me.prgTotalDevice.Name = "prgTotalDevice"
Me.prgTotalDevice.Size = New System.Drawing.Size(436, 23)
Me.prgTotalDevice.TabIndex = 3
'
'lblTotalPercent
'
Me.lblTotalPercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.lblTotalPercent.AutoSize = True
Me.lblTotalPercent.Location = New System.Drawing.Point(431, 78)
Me.lblTotalPercent.Name = "lblTotalPercent"
Me.lblTotalPercent.Size = New System.Drawing.Size(24, 13)
Me.lblTotalPercent.TabIndex = 4
Me.lblTotalPercent.Text = "0 %"
'
'lblDeviceUpdated
'
Me.lblDeviceUpdated.AutoSize = True
Me.lblDeviceUpdated.Location = New System.Drawing.Point(102, 163)
Me.lblDeviceUpdated.Name = "lblDeviceUpdated"
Me.lblDeviceUpdated.Size = New System.Drawing.Size(0, 13)
Me.lblDeviceUpdated.TabIndex = 8
'
'Label4
'
Me.Label4.AutoSize = True
Me.Label4.Location = New System.Drawing.Point(16, 106)
Me.Label4.Name = "Label4"
Me.Label4.Size = New System.Drawing.Size(79, 13)
Me.Label4.TabIndex = 5
Me.Label4.Text = "Current device:"
'
'Label6
'
Me.Label6.AutoSize = True
Me.Label6.Location = New System.Drawing.Point(16, 163)
Me.Label6.Name = "Label6"
Me.Label6.Size = New System.Drawing.Size(92, 13)
Me.Label6.TabIndex = 7
Me.Label6.Text = "Device upgraded:"
'
'lblCurrentDeviceName
'
Me.lblCurrentDeviceName.AutoSize = True
Me.lblCurrentDeviceName.Location = New System.Drawing.Point(95, 106)
Me.lblCurrentDeviceName.Name = "lblCurrentDeviceName"
Me.lblCurrentDeviceName.Size = New System.Drawing.Size(0, 13)
Me.lblCurrentDeviceName.TabIndex = 6
'
'bgWorker
'
Me.bgWorker.WorkerReportsProgress = True
Me.bgWorker.WorkerSupportsCancellation = True
'
'DeviceUpdate
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.Controls.Add(Me.Panel1)
Me.Name = "DeviceUpdate"
Me.Size = New System.Drawing.Size(480, 340)
Me.Panel1.ResumeLayout(False)
Me.gbUpdateProcess.ResumeLayout(False)
Me.gbUpdateProcess.PerformLayout()
Me.ResumeLayout(False)

End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentDeviceName As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblTotalPercent As System.Windows.Forms.Label
    Friend WithEvents prgTotalDevice As System.Windows.Forms.ProgressBar
    Friend WithEvents prgCurrentDevice As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDeviceUpdated As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblDevicePercent As System.Windows.Forms.Label
    Friend WithEvents bgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents gbUpdateProcess As System.Windows.Forms.GroupBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblRemainingTime As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
End Namespace
