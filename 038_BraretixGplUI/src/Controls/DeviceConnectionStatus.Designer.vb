Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceConnectionStatus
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
        Me.components = New System.ComponentModel.Container()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblDeviceStatus = New Braretix.Win.Controls.Label()
        Me.pbStatusImage = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.pbStatusImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Controls.Add(Me.lblDeviceStatus)
        Me.FlowLayoutPanel1.Controls.Add(Me.pbStatusImage)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(69, 16)
        Me.FlowLayoutPanel1.TabIndex = 1
        Me.FlowLayoutPanel1.WrapContents = False
        '
        'lblDeviceStatus
        '
        Me.lblDeviceStatus.AutoSize = True
        Me.lblDeviceStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblDeviceStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.lblDeviceStatus.Name = "lblDeviceStatus"
        Me.lblDeviceStatus.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.lblDeviceStatus.Size = New System.Drawing.Size(53, 15)
        Me.lblDeviceStatus.TabIndex = 0
        Me.lblDeviceStatus.Text = "Nodevice"
        Me.lblDeviceStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDeviceStatus.UseMnemonic = False
        '
        'pbStatusImage
        '
        Me.pbStatusImage.Location = New System.Drawing.Point(53, 0)
        Me.pbStatusImage.Margin = New System.Windows.Forms.Padding(0)
        Me.pbStatusImage.Name = "pbStatusImage"
        Me.pbStatusImage.Padding = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.pbStatusImage.Size = New System.Drawing.Size(16, 16)
        Me.pbStatusImage.TabIndex = 1
        Me.pbStatusImage.TabStop = False
        '
        'DeviceConnectionStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Name = "DeviceConnectionStatus"
        Me.Padding = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.Size = New System.Drawing.Size(72, 19)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.pbStatusImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDeviceStatus As Braretix.Win.Controls.Label
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents pbStatusImage As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
