Namespace UIPlatforms.Bacnet.FirmwareUpgrade
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileSelection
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
        Me.ofdFirmwareFile = New System.Windows.Forms.OpenFileDialog()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtProductRevision = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblOverallStatus = New System.Windows.Forms.Label()
        Me.txtOverall = New System.Windows.Forms.TextBox()
        Me.txtFileCrc = New System.Windows.Forms.TextBox()
        Me.txtModelType = New System.Windows.Forms.TextBox()
        Me.txtFirmwareSize = New System.Windows.Forms.TextBox()
        Me.txtFirmwareVersion = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblCrcStatus = New System.Windows.Forms.Label()
        Me.lblModelStatus = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnFirmwareBinaryFile = New System.Windows.Forms.Button()
        Me.txtFirmwareBinaryFile = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbForceUpdate = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ofdFirmwareFile
        '
        Me.ofdFirmwareFile.AddExtension = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Location = New System.Drawing.Point(12, 9)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(541, 256)
        Me.Panel1.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtProductRevision)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.lblOverallStatus)
        Me.GroupBox1.Controls.Add(Me.txtOverall)
        Me.GroupBox1.Controls.Add(Me.txtFileCrc)
        Me.GroupBox1.Controls.Add(Me.txtModelType)
        Me.GroupBox1.Controls.Add(Me.txtFirmwareSize)
        Me.GroupBox1.Controls.Add(Me.txtFirmwareVersion)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.lblCrcStatus)
        Me.GroupBox1.Controls.Add(Me.lblModelStatus)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.btnFirmwareBinaryFile)
        Me.GroupBox1.Controls.Add(Me.txtFirmwareBinaryFile)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(541, 256)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Firmware file"
        '
        'txtProductRevision
        '
        Me.txtProductRevision.Location = New System.Drawing.Point(128, 133)
        Me.txtProductRevision.Name = "txtProductRevision"
        Me.txtProductRevision.ReadOnly = True
        Me.txtProductRevision.Size = New System.Drawing.Size(218, 20)
        Me.txtProductRevision.TabIndex = 8
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(18, 136)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 13)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Product revision :"
        '
        'lblOverallStatus
        '
        Me.lblOverallStatus.AutoSize = True
        Me.lblOverallStatus.Location = New System.Drawing.Point(352, 226)
        Me.lblOverallStatus.Name = "lblOverallStatus"
        Me.lblOverallStatus.Size = New System.Drawing.Size(40, 13)
        Me.lblOverallStatus.TabIndex = 17
        Me.lblOverallStatus.Text = "Status "
        '
        'txtOverall
        '
        Me.txtOverall.Location = New System.Drawing.Point(128, 223)
        Me.txtOverall.Name = "txtOverall"
        Me.txtOverall.ReadOnly = True
        Me.txtOverall.Size = New System.Drawing.Size(218, 20)
        Me.txtOverall.TabIndex = 16
        '
        'txtFileCrc
        '
        Me.txtFileCrc.Location = New System.Drawing.Point(128, 193)
        Me.txtFileCrc.Name = "txtFileCrc"
        Me.txtFileCrc.ReadOnly = True
        Me.txtFileCrc.Size = New System.Drawing.Size(218, 20)
        Me.txtFileCrc.TabIndex = 13
        '
        'txtModelType
        '
        Me.txtModelType.Location = New System.Drawing.Point(128, 163)
        Me.txtModelType.Name = "txtModelType"
        Me.txtModelType.ReadOnly = True
        Me.txtModelType.Size = New System.Drawing.Size(218, 20)
        Me.txtModelType.TabIndex = 10
        '
        'txtFirmwareSize
        '
        Me.txtFirmwareSize.Location = New System.Drawing.Point(128, 103)
        Me.txtFirmwareSize.Name = "txtFirmwareSize"
        Me.txtFirmwareSize.ReadOnly = True
        Me.txtFirmwareSize.Size = New System.Drawing.Size(218, 20)
        Me.txtFirmwareSize.TabIndex = 6
        '
        'txtFirmwareVersion
        '
        Me.txtFirmwareVersion.Location = New System.Drawing.Point(128, 73)
        Me.txtFirmwareVersion.Name = "txtFirmwareVersion"
        Me.txtFirmwareVersion.ReadOnly = True
        Me.txtFirmwareVersion.Size = New System.Drawing.Size(218, 20)
        Me.txtFirmwareVersion.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(18, 106)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(79, 13)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Firmware size : "
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 226)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Summary :"
        '
        'lblCrcStatus
        '
        Me.lblCrcStatus.AutoSize = True
        Me.lblCrcStatus.Location = New System.Drawing.Point(352, 196)
        Me.lblCrcStatus.Name = "lblCrcStatus"
        Me.lblCrcStatus.Size = New System.Drawing.Size(40, 13)
        Me.lblCrcStatus.TabIndex = 14
        Me.lblCrcStatus.Text = "Status "
        '
        'lblModelStatus
        '
        Me.lblModelStatus.AutoSize = True
        Me.lblModelStatus.Location = New System.Drawing.Point(352, 166)
        Me.lblModelStatus.Name = "lblModelStatus"
        Me.lblModelStatus.Size = New System.Drawing.Size(40, 13)
        Me.lblModelStatus.TabIndex = 11
        Me.lblModelStatus.Text = "Status "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 196)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "File CRC : "
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 166)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Model type :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(95, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Firmware version : "
        '
        'btnFirmwareBinaryFile
        '
        Me.btnFirmwareBinaryFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFirmwareBinaryFile.Location = New System.Drawing.Point(488, 31)
        Me.btnFirmwareBinaryFile.Name = "btnFirmwareBinaryFile"
        Me.btnFirmwareBinaryFile.Size = New System.Drawing.Size(31, 23)
        Me.btnFirmwareBinaryFile.TabIndex = 2
        Me.btnFirmwareBinaryFile.Text = "..."
        Me.btnFirmwareBinaryFile.UseVisualStyleBackColor = True
        '
        'txtFirmwareBinaryFile
        '
        Me.txtFirmwareBinaryFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFirmwareBinaryFile.Location = New System.Drawing.Point(128, 33)
        Me.txtFirmwareBinaryFile.Name = "txtFirmwareBinaryFile"
        Me.txtFirmwareBinaryFile.ReadOnly = True
        Me.txtFirmwareBinaryFile.Size = New System.Drawing.Size(354, 20)
        Me.txtFirmwareBinaryFile.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Firmware file :"
        '
        'cbForceUpdate
        '
        Me.cbForceUpdate.AutoSize = True
        Me.cbForceUpdate.Location = New System.Drawing.Point(11, 279)
        Me.cbForceUpdate.Name = "cbForceUpdate"
        Me.cbForceUpdate.Padding = New System.Windows.Forms.Padding(2)
        Me.cbForceUpdate.Size = New System.Drawing.Size(329, 21)
        Me.cbForceUpdate.TabIndex = 6
        Me.cbForceUpdate.Text = "Upgrade firmware regardless of current device firmware version."
        Me.cbForceUpdate.UseVisualStyleBackColor = True
        '
        'FileSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cbForceUpdate)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "FileSelection"
        Me.Size = New System.Drawing.Size(568, 313)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ofdFirmwareFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cbForceUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnFirmwareBinaryFile As System.Windows.Forms.Button
    Friend WithEvents txtFirmwareBinaryFile As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblCrcStatus As System.Windows.Forms.Label
    Friend WithEvents lblModelStatus As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtOverall As System.Windows.Forms.TextBox
    Friend WithEvents txtFileCrc As System.Windows.Forms.TextBox
    Friend WithEvents txtModelType As System.Windows.Forms.TextBox
    Friend WithEvents txtFirmwareSize As System.Windows.Forms.TextBox
    Friend WithEvents txtFirmwareVersion As System.Windows.Forms.TextBox
    Friend WithEvents lblOverallStatus As System.Windows.Forms.Label
    Friend WithEvents txtProductRevision As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
End Namespace
