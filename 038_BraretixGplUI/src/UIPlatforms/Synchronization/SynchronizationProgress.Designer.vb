Namespace UIPlatforms.Synchronization
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SynchronizationProgress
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
        Me.prgTotal = New System.Windows.Forms.ProgressBar()
        Me.lblCurrentDevice = New System.Windows.Forms.Label()
        Me.lblTotalPercent = New System.Windows.Forms.Label()
        Me.prgDevice = New System.Windows.Forms.ProgressBar()
        Me.lblCurrentOperation = New System.Windows.Forms.Label()
        Me.lblDeviceProgress = New System.Windows.Forms.Label()
        Me.lnkShowDetails = New System.Windows.Forms.LinkLabel()
        Me.rtbProcess = New System.Windows.Forms.RichTextBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblTimeRemaining = New System.Windows.Forms.Label()
        Me.pblTimeRemaining = New System.Windows.Forms.Panel()
        Me.pblTimeRemaining.SuspendLayout()
        Me.SuspendLayout()
        '
        'prgTotal
        '
        Me.prgTotal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgTotal.Location = New System.Drawing.Point(11, 32)
        Me.prgTotal.Name = "prgTotal"
        Me.prgTotal.Size = New System.Drawing.Size(504, 21)
        Me.prgTotal.TabIndex = 1
        '
        'lblCurrentDevice
        '
        Me.lblCurrentDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCurrentDevice.Location = New System.Drawing.Point(8, 16)
        Me.lblCurrentDevice.Name = "lblCurrentDevice"
        Me.lblCurrentDevice.Size = New System.Drawing.Size(449, 13)
        Me.lblCurrentDevice.TabIndex = 2
        Me.lblCurrentDevice.Text = "Current device:"
        '
        'lblTotalPercent
        '
        Me.lblTotalPercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalPercent.Location = New System.Drawing.Point(463, 16)
        Me.lblTotalPercent.Name = "lblTotalPercent"
        Me.lblTotalPercent.Size = New System.Drawing.Size(52, 13)
        Me.lblTotalPercent.TabIndex = 3
        Me.lblTotalPercent.Text = "50%"
        Me.lblTotalPercent.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'prgDevice
        '
        Me.prgDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgDevice.Location = New System.Drawing.Point(11, 87)
        Me.prgDevice.Name = "prgDevice"
        Me.prgDevice.Size = New System.Drawing.Size(504, 21)
        Me.prgDevice.TabIndex = 1
        '
        'lblCurrentOperation
        '
        Me.lblCurrentOperation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCurrentOperation.Location = New System.Drawing.Point(8, 71)
        Me.lblCurrentOperation.Name = "lblCurrentOperation"
        Me.lblCurrentOperation.Size = New System.Drawing.Size(449, 13)
        Me.lblCurrentOperation.TabIndex = 2
        Me.lblCurrentOperation.Text = "Current operation:"
        '
        'lblDeviceProgress
        '
        Me.lblDeviceProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeviceProgress.Location = New System.Drawing.Point(463, 71)
        Me.lblDeviceProgress.Name = "lblDeviceProgress"
        Me.lblDeviceProgress.Size = New System.Drawing.Size(52, 13)
        Me.lblDeviceProgress.TabIndex = 3
        Me.lblDeviceProgress.Text = "50%"
        Me.lblDeviceProgress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lnkShowDetails
        '
        Me.lnkShowDetails.AutoSize = True
        Me.lnkShowDetails.Location = New System.Drawing.Point(8, 165)
        Me.lnkShowDetails.Name = "lnkShowDetails"
        Me.lnkShowDetails.Size = New System.Drawing.Size(62, 13)
        Me.lnkShowDetails.TabIndex = 4
        Me.lnkShowDetails.TabStop = True
        Me.lnkShowDetails.Text = "Hide details"
        '
        'rtbProcess
        '
        Me.rtbProcess.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbProcess.BackColor = System.Drawing.SystemColors.Window
        Me.rtbProcess.Location = New System.Drawing.Point(11, 181)
        Me.rtbProcess.Name = "rtbProcess"
        Me.rtbProcess.ReadOnly = True
        Me.rtbProcess.Size = New System.Drawing.Size(504, 269)
        Me.rtbProcess.TabIndex = 5
        Me.rtbProcess.Text = ""
        Me.rtbProcess.WordWrap = False
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(-3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Estimated time remaining:"
        '
        'lblTimeRemaining
        '
        Me.lblTimeRemaining.AutoSize = True
        Me.lblTimeRemaining.Location = New System.Drawing.Point(134, 3)
        Me.lblTimeRemaining.Name = "lblTimeRemaining"
        Me.lblTimeRemaining.Size = New System.Drawing.Size(83, 13)
        Me.lblTimeRemaining.TabIndex = 2
        Me.lblTimeRemaining.Text = "Time Remaining"
        '
        'pblTimeRemaining
        '
        Me.pblTimeRemaining.Controls.Add(Me.lblTimeRemaining)
        Me.pblTimeRemaining.Controls.Add(Me.Label1)
        Me.pblTimeRemaining.Location = New System.Drawing.Point(11, 126)
        Me.pblTimeRemaining.Name = "pblTimeRemaining"
        Me.pblTimeRemaining.Size = New System.Drawing.Size(370, 21)
        Me.pblTimeRemaining.TabIndex = 6
        Me.pblTimeRemaining.Visible = False
        '
        'SynchronizationProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pblTimeRemaining)
        Me.Controls.Add(Me.rtbProcess)
        Me.Controls.Add(Me.lnkShowDetails)
        Me.Controls.Add(Me.lblDeviceProgress)
        Me.Controls.Add(Me.lblTotalPercent)
        Me.Controls.Add(Me.lblCurrentOperation)
        Me.Controls.Add(Me.lblCurrentDevice)
        Me.Controls.Add(Me.prgDevice)
        Me.Controls.Add(Me.prgTotal)
        Me.Name = "SynchronizationProgress"
        Me.Size = New System.Drawing.Size(527, 461)
        Me.pblTimeRemaining.ResumeLayout(False)
        Me.pblTimeRemaining.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents prgTotal As System.Windows.Forms.ProgressBar
    Friend WithEvents lblCurrentDevice As System.Windows.Forms.Label
    Friend WithEvents lblTotalPercent As System.Windows.Forms.Label
    Friend WithEvents prgDevice As System.Windows.Forms.ProgressBar
    Friend WithEvents lblCurrentOperation As System.Windows.Forms.Label
    Friend WithEvents lblDeviceProgress As System.Windows.Forms.Label
    Friend WithEvents lnkShowDetails As System.Windows.Forms.LinkLabel
    Friend WithEvents rtbProcess As System.Windows.Forms.RichTextBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblTimeRemaining As System.Windows.Forms.Label
    Friend WithEvents pblTimeRemaining As System.Windows.Forms.Panel

End Class
End Namespace
