Namespace UIPlatforms.Synchronization
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Selection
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
        Me.grpSyncMode = New System.Windows.Forms.GroupBox()
        Me.flpSynchronizationMode = New System.Windows.Forms.FlowLayoutPanel()
        Me.rbDownload = New System.Windows.Forms.RadioButton()
        Me.pnlDownloadToMultiple = New System.Windows.Forms.Panel()
        Me.rbDownloadMultiple = New System.Windows.Forms.RadioButton()
        Me.lnkSelectDevices = New System.Windows.Forms.LinkLabel()
        Me.pnlUploadFromMultiple = New System.Windows.Forms.Panel()
        Me.rbUploadMultiple = New System.Windows.Forms.RadioButton()
        Me.lnkSelectDeviceMultipleUpload = New System.Windows.Forms.LinkLabel()
        Me.grpSyncOptions = New System.Windows.Forms.GroupBox()
        Me.pnlOptions = New System.Windows.Forms.Panel()
        Me.tlpSelection = New System.Windows.Forms.TableLayoutPanel()
        Me.rbUpload = New System.Windows.Forms.RadioButton()
        Me.grpSyncMode.SuspendLayout()
        Me.flpSynchronizationMode.SuspendLayout()
        Me.pnlDownloadToMultiple.SuspendLayout()
        Me.pnlUploadFromMultiple.SuspendLayout()
        Me.grpSyncOptions.SuspendLayout()
        Me.tlpSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSyncMode
        '
        Me.grpSyncMode.Controls.Add(Me.flpSynchronizationMode)
        Me.grpSyncMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSyncMode.Location = New System.Drawing.Point(3, 3)
        Me.grpSyncMode.MinimumSize = New System.Drawing.Size(401, 0)
        Me.grpSyncMode.Name = "grpSyncMode"
        Me.grpSyncMode.Size = New System.Drawing.Size(401, 102)
        Me.grpSyncMode.TabIndex = 5
        Me.grpSyncMode.TabStop = False
        Me.grpSyncMode.Text = "Synchronization Mode"
        '
        'flpSynchronizationMode
        '
        Me.flpSynchronizationMode.AutoSize = True
        Me.flpSynchronizationMode.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpSynchronizationMode.Controls.Add(Me.rbDownload)
        Me.flpSynchronizationMode.Controls.Add(Me.rbUpload)
        Me.flpSynchronizationMode.Controls.Add(Me.pnlDownloadToMultiple)
        Me.flpSynchronizationMode.Controls.Add(Me.pnlUploadFromMultiple)
        Me.flpSynchronizationMode.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpSynchronizationMode.Location = New System.Drawing.Point(13, 13)
        Me.flpSynchronizationMode.Name = "flpSynchronizationMode"
        Me.flpSynchronizationMode.Padding = New System.Windows.Forms.Padding(3)
        Me.flpSynchronizationMode.Size = New System.Drawing.Size(320, 102)
        Me.flpSynchronizationMode.TabIndex = 8
        Me.flpSynchronizationMode.WrapContents = False
        '
        'rbDownload
        '
        Me.rbDownload.AutoSize = True
        Me.rbDownload.Checked = True
        Me.rbDownload.Location = New System.Drawing.Point(6, 6)
        Me.rbDownload.Name = "rbDownload"
        Me.rbDownload.Size = New System.Drawing.Size(120, 17)
        Me.rbDownload.TabIndex = 0
        Me.rbDownload.TabStop = True
        Me.rbDownload.Text = "Download to device"
        Me.rbDownload.UseVisualStyleBackColor = True
        '
        'pnlDownloadToMultiple
        '
        Me.pnlDownloadToMultiple.Controls.Add(Me.rbDownloadMultiple)
        Me.pnlDownloadToMultiple.Controls.Add(Me.lnkSelectDevices)
        Me.pnlDownloadToMultiple.Location = New System.Drawing.Point(6, 52)
        Me.pnlDownloadToMultiple.Name = "pnlDownloadToMultiple"
        Me.pnlDownloadToMultiple.Size = New System.Drawing.Size(308, 19)
        Me.pnlDownloadToMultiple.TabIndex = 6
        '
        'rbDownloadMultiple
        '
        Me.rbDownloadMultiple.AutoSize = True
        Me.rbDownloadMultiple.Location = New System.Drawing.Point(0, 0)
        Me.rbDownloadMultiple.Name = "rbDownloadMultiple"
        Me.rbDownloadMultiple.Size = New System.Drawing.Size(163, 17)
        Me.rbDownloadMultiple.TabIndex = 2
        Me.rbDownloadMultiple.TabStop = True
        Me.rbDownloadMultiple.Text = "Download to multiple devices"
        Me.rbDownloadMultiple.UseVisualStyleBackColor = True
        '
        'lnkSelectDevices
        '
        Me.lnkSelectDevices.AutoSize = True
        Me.lnkSelectDevices.Location = New System.Drawing.Point(214, 2)
        Me.lnkSelectDevices.Name = "lnkSelectDevices"
        Me.lnkSelectDevices.Size = New System.Drawing.Size(88, 13)
        Me.lnkSelectDevices.TabIndex = 3
        Me.lnkSelectDevices.TabStop = True
        Me.lnkSelectDevices.Text = "Select Devices..."
        Me.lnkSelectDevices.Visible = False
        '
        'pnlUploadFromMultiple
        '
        Me.pnlUploadFromMultiple.Controls.Add(Me.rbUploadMultiple)
        Me.pnlUploadFromMultiple.Controls.Add(Me.lnkSelectDeviceMultipleUpload)
        Me.pnlUploadFromMultiple.Location = New System.Drawing.Point(6, 77)
        Me.pnlUploadFromMultiple.Name = "pnlUploadFromMultiple"
        Me.pnlUploadFromMultiple.Size = New System.Drawing.Size(308, 19)
        Me.pnlUploadFromMultiple.TabIndex = 7
        '
        'rbUploadMultiple
        '
        Me.rbUploadMultiple.AutoSize = True
        Me.rbUploadMultiple.Location = New System.Drawing.Point(0, -2)
        Me.rbUploadMultiple.Name = "rbUploadMultiple"
        Me.rbUploadMultiple.Size = New System.Drawing.Size(160, 17)
        Me.rbUploadMultiple.TabIndex = 4
        Me.rbUploadMultiple.TabStop = True
        Me.rbUploadMultiple.Text = "Upload from multiple devices"
        Me.rbUploadMultiple.UseVisualStyleBackColor = True
        '
        'lnkSelectDeviceMultipleUpload
        '
        Me.lnkSelectDeviceMultipleUpload.AutoSize = True
        Me.lnkSelectDeviceMultipleUpload.Location = New System.Drawing.Point(214, 0)
        Me.lnkSelectDeviceMultipleUpload.Name = "lnkSelectDeviceMultipleUpload"
        Me.lnkSelectDeviceMultipleUpload.Size = New System.Drawing.Size(88, 13)
        Me.lnkSelectDeviceMultipleUpload.TabIndex = 5
        Me.lnkSelectDeviceMultipleUpload.TabStop = True
        Me.lnkSelectDeviceMultipleUpload.Text = "Select Devices..."
        Me.lnkSelectDeviceMultipleUpload.Visible = False
        '
        'grpSyncOptions
        '
        Me.grpSyncOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpSyncOptions.Controls.Add(Me.pnlOptions)
        Me.grpSyncOptions.Location = New System.Drawing.Point(3, 111)
        Me.grpSyncOptions.Name = "grpSyncOptions"
        Me.grpSyncOptions.Size = New System.Drawing.Size(401, 90)
        Me.grpSyncOptions.TabIndex = 6
        Me.grpSyncOptions.TabStop = False
        Me.grpSyncOptions.Text = "Synchronization Options"
        '
        'pnlOptions
        '
        Me.pnlOptions.AutoScroll = True
        Me.pnlOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlOptions.Location = New System.Drawing.Point(3, 16)
        Me.pnlOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlOptions.MinimumSize = New System.Drawing.Size(0, 30)
        Me.pnlOptions.Name = "pnlOptions"
        Me.pnlOptions.Size = New System.Drawing.Size(395, 71)
        Me.pnlOptions.TabIndex = 0
        '
        'tlpSelection
        '
        Me.tlpSelection.AutoSize = True
        Me.tlpSelection.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpSelection.ColumnCount = 1
        Me.tlpSelection.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSelection.Controls.Add(Me.grpSyncMode, 0, 0)
        Me.tlpSelection.Controls.Add(Me.grpSyncOptions, 0, 1)
        Me.tlpSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSelection.Location = New System.Drawing.Point(0, 0)
        Me.tlpSelection.Name = "tlpSelection"
        Me.tlpSelection.RowCount = 2
        Me.tlpSelection.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSelection.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSelection.Size = New System.Drawing.Size(407, 204)
        Me.tlpSelection.TabIndex = 7
        '
        'rbUpload
        '
        Me.rbUpload.AutoSize = True
        Me.rbUpload.Location = New System.Drawing.Point(6, 29)
        Me.rbUpload.Name = "rbUpload"
        Me.rbUpload.Size = New System.Drawing.Size(117, 17)
        Me.rbUpload.TabIndex = 1
        Me.rbUpload.TabStop = True
        Me.rbUpload.Text = "Upload from device"
        Me.rbUpload.UseVisualStyleBackColor = True
        '
        'Selection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpSelection)
        Me.Name = "Selection"
        Me.Size = New System.Drawing.Size(407, 204)
        Me.grpSyncMode.ResumeLayout(False)
        Me.grpSyncMode.PerformLayout()
        Me.flpSynchronizationMode.ResumeLayout(False)
        Me.flpSynchronizationMode.PerformLayout()
        Me.pnlDownloadToMultiple.ResumeLayout(False)
        Me.pnlDownloadToMultiple.PerformLayout()
        Me.pnlUploadFromMultiple.ResumeLayout(False)
        Me.pnlUploadFromMultiple.PerformLayout()
        Me.grpSyncOptions.ResumeLayout(False)
        Me.tlpSelection.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpSyncMode As System.Windows.Forms.GroupBox
    Friend WithEvents flpSynchronizationMode As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents rbDownload As System.Windows.Forms.RadioButton
    Friend WithEvents grpSyncOptions As System.Windows.Forms.GroupBox
    Friend WithEvents pnlOptions As System.Windows.Forms.Panel
    Friend WithEvents tlpSelection As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlDownloadToMultiple As System.Windows.Forms.Panel
    Friend WithEvents rbDownloadMultiple As System.Windows.Forms.RadioButton
    Friend WithEvents lnkSelectDevices As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlUploadFromMultiple As System.Windows.Forms.Panel
    Friend WithEvents rbUploadMultiple As System.Windows.Forms.RadioButton
    Friend WithEvents lnkSelectDeviceMultipleUpload As System.Windows.Forms.LinkLabel
    Friend WithEvents rbUpload As System.Windows.Forms.RadioButton

End Class
End Namespace
