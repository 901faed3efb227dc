Namespace Lon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LonExplorer
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LonExplorer))
        Me.trwExplorer = New System.Windows.Forms.TreeView()
        Me.imgObjects = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlNetworkInterface = New System.Windows.Forms.Panel()
        Me.btnCloseNetwork = New System.Windows.Forms.Button()
        Me.pnlOptions = New System.Windows.Forms.Panel()
        Me.cboInterface = New System.Windows.Forms.ComboBox()
        Me.rbtnOffNet = New System.Windows.Forms.RadioButton()
        Me.rbtnOnNet = New System.Windows.Forms.RadioButton()
        Me.chkNetworkAttached = New System.Windows.Forms.CheckBox()
        Me.pnlNetworkInterface.SuspendLayout()
        Me.pnlOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'trwExplorer
        '
        Me.trwExplorer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trwExplorer.HideSelection = False
        Me.trwExplorer.ImageIndex = 0
        Me.trwExplorer.ImageList = Me.imgObjects
        Me.trwExplorer.Location = New System.Drawing.Point(0, 0)
        Me.trwExplorer.Name = "trwExplorer"
        Me.trwExplorer.SelectedImageIndex = 0
        Me.trwExplorer.Size = New System.Drawing.Size(333, 240)
        Me.trwExplorer.TabIndex = 3
        '
        'imgObjects
        '
        Me.imgObjects.ImageStream = CType(resources.GetObject("imgObjects.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgObjects.TransparentColor = System.Drawing.Color.Transparent
        Me.imgObjects.Images.SetKeyName(0, "Network")
        Me.imgObjects.Images.SetKeyName(1, "Subsystem")
        Me.imgObjects.Images.SetKeyName(2, "DeviceOnline")
        Me.imgObjects.Images.SetKeyName(3, "DeviceOffline")
        Me.imgObjects.Images.SetKeyName(4, "DeviceNotCommissionned")
        Me.imgObjects.Images.SetKeyName(5, "LonMarkObject")
        Me.imgObjects.Images.SetKeyName(6, "Input")
        Me.imgObjects.Images.SetKeyName(7, "Output")
        Me.imgObjects.Images.SetKeyName(8, "Config")
        Me.imgObjects.Images.SetKeyName(9, "struct")
        Me.imgObjects.Images.SetKeyName(10, "Float")
        Me.imgObjects.Images.SetKeyName(11, "Num")
        Me.imgObjects.Images.SetKeyName(12, "Enum")
        Me.imgObjects.Images.SetKeyName(13, "BitField")
        Me.imgObjects.Images.SetKeyName(14, "null")
        Me.imgObjects.Images.SetKeyName(15, "Unknown")
        Me.imgObjects.Images.SetKeyName(16, "Reference")
        Me.imgObjects.Images.SetKeyName(17, "Channel16x16")
        Me.imgObjects.Images.SetKeyName(18, "mobsync.18")
        Me.imgObjects.Images.SetKeyName(19, "mobsync.17")
        Me.imgObjects.Images.SetKeyName(20, "mobsync.09")
        Me.imgObjects.Images.SetKeyName(21, "NetworkInterface")
        '
        'pnlNetworkInterface
        '
        Me.pnlNetworkInterface.Controls.Add(Me.btnCloseNetwork)
        Me.pnlNetworkInterface.Controls.Add(Me.pnlOptions)
        Me.pnlNetworkInterface.Controls.Add(Me.chkNetworkAttached)
        Me.pnlNetworkInterface.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlNetworkInterface.Location = New System.Drawing.Point(0, 240)
        Me.pnlNetworkInterface.Name = "pnlNetworkInterface"
        Me.pnlNetworkInterface.Size = New System.Drawing.Size(333, 80)
        Me.pnlNetworkInterface.TabIndex = 4
        Me.pnlNetworkInterface.Visible = False
        '
        'btnCloseNetwork
        '
        Me.btnCloseNetwork.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCloseNetwork.Location = New System.Drawing.Point(225, 3)
        Me.btnCloseNetwork.Name = "btnCloseNetwork"
        Me.btnCloseNetwork.Size = New System.Drawing.Size(91, 23)
        Me.btnCloseNetwork.TabIndex = 5
        Me.btnCloseNetwork.Text = "Close Network"
        Me.btnCloseNetwork.UseVisualStyleBackColor = True
        '
        'pnlOptions
        '
        Me.pnlOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlOptions.Controls.Add(Me.cboInterface)
        Me.pnlOptions.Controls.Add(Me.rbtnOffNet)
        Me.pnlOptions.Controls.Add(Me.rbtnOnNet)
        Me.pnlOptions.Location = New System.Drawing.Point(23, 30)
        Me.pnlOptions.Name = "pnlOptions"
        Me.pnlOptions.Size = New System.Drawing.Size(293, 48)
        Me.pnlOptions.TabIndex = 4
        '
        'cboInterface
        '
        Me.cboInterface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterface.FormattingEnabled = True
        Me.cboInterface.Location = New System.Drawing.Point(5, 1)
        Me.cboInterface.Name = "cboInterface"
        Me.cboInterface.Size = New System.Drawing.Size(285, 21)
        Me.cboInterface.TabIndex = 3
        '
        'rbtnOffNet
        '
        Me.rbtnOffNet.AutoSize = True
        Me.rbtnOffNet.Location = New System.Drawing.Point(79, 28)
        Me.rbtnOffNet.Name = "rbtnOffNet"
        Me.rbtnOffNet.Size = New System.Drawing.Size(56, 17)
        Me.rbtnOffNet.TabIndex = 1
        Me.rbtnOffNet.Text = "OffNet"
        Me.rbtnOffNet.UseVisualStyleBackColor = True
        '
        'rbtnOnNet
        '
        Me.rbtnOnNet.AutoSize = True
        Me.rbtnOnNet.Checked = True
        Me.rbtnOnNet.Location = New System.Drawing.Point(5, 28)
        Me.rbtnOnNet.Name = "rbtnOnNet"
        Me.rbtnOnNet.Size = New System.Drawing.Size(56, 17)
        Me.rbtnOnNet.TabIndex = 2
        Me.rbtnOnNet.TabStop = True
        Me.rbtnOnNet.Text = "OnNet"
        Me.rbtnOnNet.UseVisualStyleBackColor = True
        '
        'chkNetworkAttached
        '
        Me.chkNetworkAttached.AutoSize = True
        Me.chkNetworkAttached.Checked = True
        Me.chkNetworkAttached.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNetworkAttached.Location = New System.Drawing.Point(9, 7)
        Me.chkNetworkAttached.Name = "chkNetworkAttached"
        Me.chkNetworkAttached.Size = New System.Drawing.Size(112, 17)
        Me.chkNetworkAttached.TabIndex = 0
        Me.chkNetworkAttached.Text = "Network Attached"
        Me.chkNetworkAttached.UseVisualStyleBackColor = True
        '
        'LonExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.trwExplorer)
        Me.Controls.Add(Me.pnlNetworkInterface)
        Me.Name = "LonExplorer"
        Me.Size = New System.Drawing.Size(333, 320)
        Me.pnlNetworkInterface.ResumeLayout(False)
        Me.pnlNetworkInterface.PerformLayout()
        Me.pnlOptions.ResumeLayout(False)
        Me.pnlOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents trwExplorer As System.Windows.Forms.TreeView
    Friend WithEvents imgObjects As System.Windows.Forms.ImageList
    Friend WithEvents pnlNetworkInterface As System.Windows.Forms.Panel
    Friend WithEvents cboInterface As System.Windows.Forms.ComboBox
    Friend WithEvents rbtnOnNet As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnOffNet As System.Windows.Forms.RadioButton
    Friend WithEvents chkNetworkAttached As System.Windows.Forms.CheckBox
    Friend WithEvents pnlOptions As System.Windows.Forms.Panel
    Friend WithEvents btnCloseNetwork As System.Windows.Forms.Button

End Class
End Namespace
