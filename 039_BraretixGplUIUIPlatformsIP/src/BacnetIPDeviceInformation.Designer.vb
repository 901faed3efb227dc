<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetIPDeviceInformation
	Inherits Braretix.Win.Forms.ScalableForm

	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso (components IsNot Nothing) Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BacnetIPDeviceInformation))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.txtCompilationDate = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpCompilation = New System.Windows.Forms.GroupBox()
        Me.txtCompilationComputer = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCompilationUser = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.grpDeviceInfo = New System.Windows.Forms.GroupBox()
        Me.txtWiFiIPAddress = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtWiFiMacAddress = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.lblIPAddress = New System.Windows.Forms.Label()
        Me.txtHostID = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDeviceId = New System.Windows.Forms.TextBox()
        Me.lblDeviceId = New System.Windows.Forms.Label()
        Me.txtMacAddress = New System.Windows.Forms.TextBox()
        Me.lblMacAddress = New System.Windows.Forms.Label()
        Me.txtModelName = New System.Windows.Forms.TextBox()
        Me.txtVersion = New System.Windows.Forms.TextBox()
        Me.lblModel = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.tbDeviceInformation = New System.Windows.Forms.TabControl()
        Me.GeneralInfo = New System.Windows.Forms.TabPage()
        Me.DeviceExtensions = New System.Windows.Forms.TabPage()
        Me.lblCopy = New System.Windows.Forms.Label()
        Me.lnkCopy = New System.Windows.Forms.LinkLabel()
        Me.lblOnlineDevices = New System.Windows.Forms.Label()
        Me.dgvExternalDevices = New System.Windows.Forms.DataGridView()
        Me.lblRefresh = New System.Windows.Forms.Label()
        Me.lnkRefresh = New System.Windows.Forms.LinkLabel()
        Me.m_ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.dgvExternalDevicesImageColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.dgvExternalDevicesNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvExternalDevicesNumberColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvExternalDevicesHardwareIdColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvExternalDevicesVersionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Fill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        Me.grpCompilation.SuspendLayout()
        Me.grpDeviceInfo.SuspendLayout()
        Me.tbDeviceInformation.SuspendLayout()
        Me.GeneralInfo.SuspendLayout()
        Me.DeviceExtensions.SuspendLayout()
        CType(Me.dgvExternalDevices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.ShowIcon = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 439)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(480, 45)
        Me.Panel1.TabIndex = 3
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(393, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'txtCompilationDate
        '
        Me.txtCompilationDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCompilationDate.Location = New System.Drawing.Point(119, 24)
        Me.txtCompilationDate.Name = "txtCompilationDate"
        Me.txtCompilationDate.ReadOnly = True
        Me.txtCompilationDate.Size = New System.Drawing.Size(293, 20)
        Me.txtCompilationDate.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Date:"
        '
        'grpCompilation
        '
        Me.grpCompilation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCompilation.Controls.Add(Me.txtCompilationComputer)
        Me.grpCompilation.Controls.Add(Me.Label3)
        Me.grpCompilation.Controls.Add(Me.txtCompilationUser)
        Me.grpCompilation.Controls.Add(Me.Label2)
        Me.grpCompilation.Controls.Add(Me.txtCompilationDate)
        Me.grpCompilation.Controls.Add(Me.Label1)
        Me.grpCompilation.Location = New System.Drawing.Point(8, 10)
        Me.grpCompilation.Name = "grpCompilation"
        Me.grpCompilation.Size = New System.Drawing.Size(432, 112)
        Me.grpCompilation.TabIndex = 0
        Me.grpCompilation.TabStop = False
        Me.grpCompilation.Text = "Last Compilation"
        '
        'txtCompilationComputer
        '
        Me.txtCompilationComputer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCompilationComputer.Location = New System.Drawing.Point(119, 76)
        Me.txtCompilationComputer.Name = "txtCompilationComputer"
        Me.txtCompilationComputer.ReadOnly = True
        Me.txtCompilationComputer.Size = New System.Drawing.Size(293, 20)
        Me.txtCompilationComputer.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 79)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Computer:"
        '
        'txtCompilationUser
        '
        Me.txtCompilationUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCompilationUser.Location = New System.Drawing.Point(119, 50)
        Me.txtCompilationUser.Name = "txtCompilationUser"
        Me.txtCompilationUser.ReadOnly = True
        Me.txtCompilationUser.Size = New System.Drawing.Size(293, 20)
        Me.txtCompilationUser.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "User:"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'grpDeviceInfo
        '
        Me.grpDeviceInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDeviceInfo.Controls.Add(Me.txtWiFiIPAddress)
        Me.grpDeviceInfo.Controls.Add(Me.Label4)
        Me.grpDeviceInfo.Controls.Add(Me.txtWiFiMacAddress)
        Me.grpDeviceInfo.Controls.Add(Me.Label5)
        Me.grpDeviceInfo.Controls.Add(Me.txtName)
        Me.grpDeviceInfo.Controls.Add(Me.lblName)
        Me.grpDeviceInfo.Controls.Add(Me.txtIPAddress)
        Me.grpDeviceInfo.Controls.Add(Me.lblIPAddress)
        Me.grpDeviceInfo.Controls.Add(Me.txtHostID)
        Me.grpDeviceInfo.Controls.Add(Me.Label6)
        Me.grpDeviceInfo.Controls.Add(Me.txtDeviceId)
        Me.grpDeviceInfo.Controls.Add(Me.lblDeviceId)
        Me.grpDeviceInfo.Controls.Add(Me.txtMacAddress)
        Me.grpDeviceInfo.Controls.Add(Me.lblMacAddress)
        Me.grpDeviceInfo.Controls.Add(Me.txtModelName)
        Me.grpDeviceInfo.Controls.Add(Me.txtVersion)
        Me.grpDeviceInfo.Controls.Add(Me.lblModel)
        Me.grpDeviceInfo.Controls.Add(Me.lblVersion)
        Me.grpDeviceInfo.Location = New System.Drawing.Point(8, 128)
        Me.grpDeviceInfo.Name = "grpDeviceInfo"
        Me.grpDeviceInfo.Size = New System.Drawing.Size(432, 263)
        Me.grpDeviceInfo.TabIndex = 2
        Me.grpDeviceInfo.TabStop = False
        Me.grpDeviceInfo.Text = "Device Information"
        '
        'txtWiFiIPAddress
        '
        Me.txtWiFiIPAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWiFiIPAddress.Location = New System.Drawing.Point(119, 155)
        Me.txtWiFiIPAddress.Name = "txtWiFiIPAddress"
        Me.txtWiFiIPAddress.ReadOnly = True
        Me.txtWiFiIPAddress.Size = New System.Drawing.Size(293, 20)
        Me.txtWiFiIPAddress.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 158)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Wi-Fi IP address:"
        '
        'txtWiFiMacAddress
        '
        Me.txtWiFiMacAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWiFiMacAddress.Location = New System.Drawing.Point(119, 181)
        Me.txtWiFiMacAddress.Name = "txtWiFiMacAddress"
        Me.txtWiFiMacAddress.ReadOnly = True
        Me.txtWiFiMacAddress.Size = New System.Drawing.Size(293, 20)
        Me.txtWiFiMacAddress.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Wi-Fi MAC address:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(119, 25)
        Me.txtName.Name = "txtName"
        Me.txtName.ReadOnly = True
        Me.txtName.Size = New System.Drawing.Size(293, 20)
        Me.txtName.TabIndex = 1
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(13, 28)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(38, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name:"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIPAddress.Location = New System.Drawing.Point(119, 103)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.ReadOnly = True
        Me.txtIPAddress.Size = New System.Drawing.Size(293, 20)
        Me.txtIPAddress.TabIndex = 7
        '
        'lblIPAddress
        '
        Me.lblIPAddress.AutoSize = True
        Me.lblIPAddress.Location = New System.Drawing.Point(13, 106)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(60, 13)
        Me.lblIPAddress.TabIndex = 6
        Me.lblIPAddress.Text = "IP address:"
        '
        'txtHostID
        '
        Me.txtHostID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHostID.Location = New System.Drawing.Point(119, 233)
        Me.txtHostID.Name = "txtHostID"
        Me.txtHostID.ReadOnly = True
        Me.txtHostID.Size = New System.Drawing.Size(293, 20)
        Me.txtHostID.TabIndex = 17
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 236)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(46, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Host ID:"
        '
        'txtDeviceId
        '
        Me.txtDeviceId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDeviceId.Location = New System.Drawing.Point(119, 207)
        Me.txtDeviceId.Name = "txtDeviceId"
        Me.txtDeviceId.ReadOnly = True
        Me.txtDeviceId.Size = New System.Drawing.Size(293, 20)
        Me.txtDeviceId.TabIndex = 15
        '
        'lblDeviceId
        '
        Me.lblDeviceId.AutoSize = True
        Me.lblDeviceId.Location = New System.Drawing.Point(13, 210)
        Me.lblDeviceId.Name = "lblDeviceId"
        Me.lblDeviceId.Size = New System.Drawing.Size(58, 13)
        Me.lblDeviceId.TabIndex = 14
        Me.lblDeviceId.Text = "Device ID:"
        '
        'txtMacAddress
        '
        Me.txtMacAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMacAddress.Location = New System.Drawing.Point(119, 129)
        Me.txtMacAddress.Name = "txtMacAddress"
        Me.txtMacAddress.ReadOnly = True
        Me.txtMacAddress.Size = New System.Drawing.Size(293, 20)
        Me.txtMacAddress.TabIndex = 9
        '
        'lblMacAddress
        '
        Me.lblMacAddress.AutoSize = True
        Me.lblMacAddress.Location = New System.Drawing.Point(13, 132)
        Me.lblMacAddress.Name = "lblMacAddress"
        Me.lblMacAddress.Size = New System.Drawing.Size(73, 13)
        Me.lblMacAddress.TabIndex = 8
        Me.lblMacAddress.Text = "MAC address:"
        '
        'txtModelName
        '
        Me.txtModelName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtModelName.Location = New System.Drawing.Point(119, 51)
        Me.txtModelName.Name = "txtModelName"
        Me.txtModelName.ReadOnly = True
        Me.txtModelName.Size = New System.Drawing.Size(293, 20)
        Me.txtModelName.TabIndex = 3
        '
        'txtVersion
        '
        Me.txtVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVersion.Location = New System.Drawing.Point(119, 77)
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.ReadOnly = True
        Me.txtVersion.Size = New System.Drawing.Size(293, 20)
        Me.txtVersion.TabIndex = 5
        '
        'lblModel
        '
        Me.lblModel.AutoSize = True
        Me.lblModel.Location = New System.Drawing.Point(13, 54)
        Me.lblModel.Name = "lblModel"
        Me.lblModel.Size = New System.Drawing.Size(39, 13)
        Me.lblModel.TabIndex = 2
        Me.lblModel.Text = "Model:"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(13, 80)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(45, 13)
        Me.lblVersion.TabIndex = 4
        Me.lblVersion.Text = "Version:"
        '
        'tbDeviceInformation
        '
        Me.tbDeviceInformation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbDeviceInformation.Controls.Add(Me.GeneralInfo)
        Me.tbDeviceInformation.Controls.Add(Me.DeviceExtensions)
        Me.tbDeviceInformation.Location = New System.Drawing.Point(12, 12)
        Me.tbDeviceInformation.Name = "tbDeviceInformation"
        Me.tbDeviceInformation.SelectedIndex = 0
        Me.tbDeviceInformation.Size = New System.Drawing.Size(456, 426)
        Me.tbDeviceInformation.TabIndex = 4
        '
        'GeneralInfo
        '
        Me.GeneralInfo.Controls.Add(Me.grpCompilation)
        Me.GeneralInfo.Controls.Add(Me.grpDeviceInfo)
        Me.GeneralInfo.Location = New System.Drawing.Point(4, 22)
        Me.GeneralInfo.Name = "GeneralInfo"
        Me.GeneralInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.GeneralInfo.Size = New System.Drawing.Size(448, 400)
        Me.GeneralInfo.TabIndex = 0
        Me.GeneralInfo.Text = "General Information"
        Me.GeneralInfo.UseVisualStyleBackColor = True
        '
        'DeviceExtensions
        '
        Me.DeviceExtensions.Controls.Add(Me.lblCopy)
        Me.DeviceExtensions.Controls.Add(Me.lnkCopy)
        Me.DeviceExtensions.Controls.Add(Me.lblOnlineDevices)
        Me.DeviceExtensions.Controls.Add(Me.dgvExternalDevices)
        Me.DeviceExtensions.Controls.Add(Me.lblRefresh)
        Me.DeviceExtensions.Controls.Add(Me.lnkRefresh)
        Me.DeviceExtensions.Location = New System.Drawing.Point(4, 22)
        Me.DeviceExtensions.Name = "DeviceExtensions"
        Me.DeviceExtensions.Padding = New System.Windows.Forms.Padding(3, 5, 4, 3)
        Me.DeviceExtensions.Size = New System.Drawing.Size(448, 400)
        Me.DeviceExtensions.TabIndex = 1
        Me.DeviceExtensions.Text = "Device Extensions"
        Me.DeviceExtensions.UseVisualStyleBackColor = True
        '
        'lblCopy
        '
        Me.lblCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCopy.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblCopy.Image = CType(resources.GetObject("lblCopy.Image"), System.Drawing.Image)
        Me.lblCopy.Location = New System.Drawing.Point(161, 376)
        Me.lblCopy.Margin = New System.Windows.Forms.Padding(0)
        Me.lblCopy.Name = "lblCopy"
        Me.lblCopy.Size = New System.Drawing.Size(16, 16)
        Me.lblCopy.TabIndex = 8
        Me.lblCopy.Text = "   "
        '
        'lnkCopy
        '
        Me.lnkCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkCopy.AutoSize = True
        Me.lnkCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lnkCopy.Location = New System.Drawing.Point(71, 377)
        Me.lnkCopy.Name = "lnkCopy"
        Me.lnkCopy.Size = New System.Drawing.Size(89, 13)
        Me.lnkCopy.TabIndex = 7
        Me.lnkCopy.TabStop = True
        Me.lnkCopy.Text = "Copy to clipboard"
        '
        'lblOnlineDevices
        '
        Me.lblOnlineDevices.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOnlineDevices.Location = New System.Drawing.Point(237, 378)
        Me.lblOnlineDevices.Name = "lblOnlineDevices"
        Me.lblOnlineDevices.Size = New System.Drawing.Size(209, 13)
        Me.lblOnlineDevices.TabIndex = 6
        Me.lblOnlineDevices.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dgvExternalDevices
        '
        Me.dgvExternalDevices.AllowUserToAddRows = False
        Me.dgvExternalDevices.AllowUserToDeleteRows = False
        Me.dgvExternalDevices.AllowUserToResizeRows = False
        Me.dgvExternalDevices.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvExternalDevices.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvExternalDevices.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvExternalDevices.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvExternalDevices.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvExternalDevices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvExternalDevicesImageColumn, Me.dgvExternalDevicesNameColumn, Me.dgvExternalDevicesNumberColumn, Me.dgvExternalDevicesHardwareIdColumn, Me.dgvExternalDevicesVersionColumn, Me.Fill})
        Me.dgvExternalDevices.GridColor = System.Drawing.SystemColors.Window
        Me.dgvExternalDevices.Location = New System.Drawing.Point(3, 5)
        Me.dgvExternalDevices.Name = "dgvExternalDevices"
        Me.dgvExternalDevices.ReadOnly = True
        Me.dgvExternalDevices.RowHeadersVisible = False
        Me.dgvExternalDevices.RowTemplate.DefaultCellStyle.Padding = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.dgvExternalDevices.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Window
        Me.dgvExternalDevices.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.WindowText
        Me.dgvExternalDevices.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvExternalDevices.Size = New System.Drawing.Size(441, 366)
        Me.dgvExternalDevices.TabIndex = 4
        '
        'lblRefresh
        '
        Me.lblRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblRefresh.Image = CType(resources.GetObject("lblRefresh.Image"), System.Drawing.Image)
        Me.lblRefresh.Location = New System.Drawing.Point(46, 376)
        Me.lblRefresh.Name = "lblRefresh"
        Me.lblRefresh.Size = New System.Drawing.Size(16, 16)
        Me.lblRefresh.TabIndex = 3
        Me.lblRefresh.Text = "  "
        '
        'lnkRefresh
        '
        Me.lnkRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkRefresh.AutoSize = True
        Me.lnkRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lnkRefresh.Location = New System.Drawing.Point(3, 377)
        Me.lnkRefresh.Name = "lnkRefresh"
        Me.lnkRefresh.Size = New System.Drawing.Size(44, 13)
        Me.lnkRefresh.TabIndex = 2
        Me.lnkRefresh.TabStop = True
        Me.lnkRefresh.Text = "Refresh"
        '
        'm_ImageList
        '
        Me.m_ImageList.ImageStream = CType(resources.GetObject("m_ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.m_ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.m_ImageList.Images.SetKeyName(0, "DeviceOnline")
        Me.m_ImageList.Images.SetKeyName(1, "DeviceNotCommissionned")
        '
        'dgvExternalDevicesImageColumn
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.NullValue = Nothing
        Me.dgvExternalDevicesImageColumn.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgvExternalDevicesImageColumn.HeaderText = ""
        Me.dgvExternalDevicesImageColumn.Name = "dgvExternalDevicesImageColumn"
        Me.dgvExternalDevicesImageColumn.ReadOnly = True
        Me.dgvExternalDevicesImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvExternalDevicesImageColumn.Width = 28
        '
        'dgvExternalDevicesNameColumn
        '
        Me.dgvExternalDevicesNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvExternalDevicesNameColumn.HeaderText = "Name"
        Me.dgvExternalDevicesNameColumn.Name = "dgvExternalDevicesNameColumn"
        Me.dgvExternalDevicesNameColumn.ReadOnly = True
        Me.dgvExternalDevicesNameColumn.Width = 60
        '
        'dgvExternalDevicesNumberColumn
        '
        Me.dgvExternalDevicesNumberColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvExternalDevicesNumberColumn.HeaderText = "Number"
        Me.dgvExternalDevicesNumberColumn.Name = "dgvExternalDevicesNumberColumn"
        Me.dgvExternalDevicesNumberColumn.ReadOnly = True
        Me.dgvExternalDevicesNumberColumn.Width = 69
        '
        'dgvExternalDevicesHardwareIdColumn
        '
        Me.dgvExternalDevicesHardwareIdColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvExternalDevicesHardwareIdColumn.HeaderText = "Hardware ID"
        Me.dgvExternalDevicesHardwareIdColumn.Name = "dgvExternalDevicesHardwareIdColumn"
        Me.dgvExternalDevicesHardwareIdColumn.ReadOnly = True
        Me.dgvExternalDevicesHardwareIdColumn.Width = 92
        '
        'dgvExternalDevicesVersionColumn
        '
        Me.dgvExternalDevicesVersionColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvExternalDevicesVersionColumn.HeaderText = "Version"
        Me.dgvExternalDevicesVersionColumn.Name = "dgvExternalDevicesVersionColumn"
        Me.dgvExternalDevicesVersionColumn.ReadOnly = True
        Me.dgvExternalDevicesVersionColumn.Width = 67
        '
        'Fill
        '
        Me.Fill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Fill.HeaderText = ""
        Me.Fill.Name = "Fill"
        Me.Fill.ReadOnly = True
        Me.Fill.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'BacnetIPDeviceInformation
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(480, 484)
        Me.Controls.Add(Me.tbDeviceInformation)
        Me.Controls.Add(Me.Panel1)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "52")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(496, 523)
        Me.Name = "BacnetIPDeviceInformation"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Device Information"
        Me.Panel1.ResumeLayout(False)
        Me.grpCompilation.ResumeLayout(False)
        Me.grpCompilation.PerformLayout()
        Me.grpDeviceInfo.ResumeLayout(False)
        Me.grpDeviceInfo.PerformLayout()
        Me.tbDeviceInformation.ResumeLayout(False)
        Me.GeneralInfo.ResumeLayout(False)
        Me.DeviceExtensions.ResumeLayout(False)
        Me.DeviceExtensions.PerformLayout()
        CType(Me.dgvExternalDevices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents txtCompilationDate As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents grpCompilation As System.Windows.Forms.GroupBox
	Friend WithEvents txtCompilationComputer As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents txtCompilationUser As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
	Friend WithEvents grpDeviceInfo As System.Windows.Forms.GroupBox
	Friend WithEvents txtMacAddress As System.Windows.Forms.TextBox
	Friend WithEvents lblMacAddress As System.Windows.Forms.Label
	Friend WithEvents txtVersion As System.Windows.Forms.TextBox
	Friend WithEvents lblVersion As System.Windows.Forms.Label
	Friend WithEvents txtDeviceId As System.Windows.Forms.TextBox
	Friend WithEvents lblDeviceId As System.Windows.Forms.Label
	Friend WithEvents txtModelName As System.Windows.Forms.TextBox
	Friend WithEvents lblModel As System.Windows.Forms.Label
	Friend WithEvents tbDeviceInformation As System.Windows.Forms.TabControl
    Friend WithEvents GeneralInfo As System.Windows.Forms.TabPage
    Friend WithEvents DeviceExtensions As System.Windows.Forms.TabPage
    Friend WithEvents lnkRefresh As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRefresh As System.Windows.Forms.Label
    Friend WithEvents dgvExternalDevices As System.Windows.Forms.DataGridView
    Friend WithEvents m_ImageList As System.Windows.Forms.ImageList
    Friend WithEvents lblOnlineDevices As System.Windows.Forms.Label
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents lblCopy As System.Windows.Forms.Label
    Friend WithEvents lnkCopy As System.Windows.Forms.LinkLabel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtWiFiIPAddress As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtWiFiMacAddress As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtHostID As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents dgvExternalDevicesImageColumn As DataGridViewImageColumn
    Friend WithEvents dgvExternalDevicesNameColumn As DataGridViewTextBoxColumn
    Friend WithEvents dgvExternalDevicesNumberColumn As DataGridViewTextBoxColumn
    Friend WithEvents dgvExternalDevicesHardwareIdColumn As DataGridViewTextBoxColumn
    Friend WithEvents dgvExternalDevicesVersionColumn As DataGridViewTextBoxColumn
    Friend WithEvents Fill As DataGridViewTextBoxColumn
End Class
