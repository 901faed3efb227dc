Namespace UIPlatforms.ShortStack.FirmwareUpgrade
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceValidation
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
        Me.gbDeviceValidation = New System.Windows.Forms.GroupBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.progressVerificationDevice = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCurrentPercent = New System.Windows.Forms.Label()
        Me.lblDeviceVerified = New System.Windows.Forms.Label()
        Me.bgwValidation = New System.ComponentModel.BackgroundWorker()
        Me.gbDeviceValidation.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbDeviceValidation
        '
        Me.gbDeviceValidation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDeviceValidation.Controls.Add(Me.lblStatus)
        Me.gbDeviceValidation.Controls.Add(Me.progressVerificationDevice)
        Me.gbDeviceValidation.Controls.Add(Me.Label1)
        Me.gbDeviceValidation.Controls.Add(Me.lblCurrentPercent)
        Me.gbDeviceValidation.Controls.Add(Me.lblDeviceVerified)
        Me.gbDeviceValidation.Location = New System.Drawing.Point(3, 4)
        Me.gbDeviceValidation.Name = "gbDeviceValidation"
        Me.gbDeviceValidation.Size = New System.Drawing.Size(474, 252)
        Me.gbDeviceValidation.TabIndex = 13
        Me.gbDeviceValidation.TabStop = False
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(19, 110)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(40, 13)
        Me.lblStatus.TabIndex = 14
        Me.lblStatus.Text = "Status:"
        '
        'progressVerificationDevice
        '
        Me.progressVerificationDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.progressVerificationDevice.Location = New System.Drawing.Point(19, 39)
        Me.progressVerificationDevice.Name = "progressVerificationDevice"
        Me.progressVerificationDevice.Size = New System.Drawing.Size(436, 23)
        Me.progressVerificationDevice.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.progressVerificationDevice.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(256, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The devices you selected are currently being verified"
        '
        'lblCurrentPercent
        '
        Me.lblCurrentPercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCurrentPercent.AutoSize = True
        Me.lblCurrentPercent.Location = New System.Drawing.Point(431, 65)
        Me.lblCurrentPercent.Name = "lblCurrentPercent"
        Me.lblCurrentPercent.Size = New System.Drawing.Size(24, 13)
        Me.lblCurrentPercent.TabIndex = 10
        Me.lblCurrentPercent.Text = "0 %"
        '
        'lblDeviceVerified
        '
        Me.lblDeviceVerified.AutoSize = True
        Me.lblDeviceVerified.Location = New System.Drawing.Point(16, 79)
        Me.lblDeviceVerified.Name = "lblDeviceVerified"
        Me.lblDeviceVerified.Size = New System.Drawing.Size(81, 13)
        Me.lblDeviceVerified.TabIndex = 7
        Me.lblDeviceVerified.Text = "Device verified:"
        '
        'bgwValidation
        '
        Me.bgwValidation.WorkerReportsProgress = True
        Me.bgwValidation.WorkerSupportsCancellation = True
        '
        'DeviceValidation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbDeviceValidation)
        Me.Name = "DeviceValidation"
        Me.Size = New System.Drawing.Size(480, 340)
        Me.gbDeviceValidation.ResumeLayout(False)
        Me.gbDeviceValidation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbDeviceValidation As System.Windows.Forms.GroupBox
    Friend WithEvents progressVerificationDevice As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentPercent As System.Windows.Forms.Label
    Friend WithEvents lblDeviceVerified As System.Windows.Forms.Label
    Friend WithEvents bgwValidation As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblStatus As System.Windows.Forms.Label

End Class
End Namespace
