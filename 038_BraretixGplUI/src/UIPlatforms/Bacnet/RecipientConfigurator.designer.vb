Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecipientConfigurator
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
		Dim CustomEnumItem1 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
		Dim CustomEnumItem2 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
		Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
		Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
		Me.uTabPageDevice = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
		Me.llblSelectDevice = New System.Windows.Forms.LinkLabel()
		Me.npeDeviceInstance = New Braretix.Network.Win.NumericPropertyEditor()
		Me.uTabPageAddress = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
		Me.epeAddressType = New Braretix.Network.Win.EnumPropertyEditor()
		Me.flpRecipientAddress = New Braretix.Network.Win.ObjectFlowLayoutPanel()
		Me.npeMstpAddress = New Braretix.Network.Win.NumericPropertyEditor()
		Me.pnlIpAddress = New Braretix.Network.Win.ObjectPanel()
		Me.tbIpAddress = New Braretix.Win.Controls.TextBox()
		Me.tbIpPort = New Braretix.Network.Win.NumericPropertyEditor()
		Me.lblIpPort = New System.Windows.Forms.Label()
		Me.lblIpAddress = New System.Windows.Forms.Label()
		Me.npeNetworkNumber = New Braretix.Network.Win.NumericPropertyEditor()
		Me.ogbRecipient = New Braretix.Network.Win.ObjectGroupBox()
		Me.flpRecipient = New System.Windows.Forms.FlowLayoutPanel()
		Me.epeRecipientType = New Braretix.Network.Win.EnumPropertyEditor()
		Me.uTabControlRecipient = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
		Me.uTabRecipient = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
		Me.uTabPageDevice.SuspendLayout()
		CType(Me.npeDeviceInstance, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.uTabPageAddress.SuspendLayout()
		Me.flpRecipientAddress.SuspendLayout()
		CType(Me.npeMstpAddress, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlIpAddress.SuspendLayout()
		CType(Me.tbIpPort, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.npeNetworkNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.ogbRecipient.SuspendLayout()
		Me.flpRecipient.SuspendLayout()
		CType(Me.uTabControlRecipient, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.uTabControlRecipient.SuspendLayout()
		Me.SuspendLayout()
		'
		'uTabPageDevice
		'
		Me.uTabPageDevice.Controls.Add(Me.llblSelectDevice)
		Me.uTabPageDevice.Controls.Add(Me.npeDeviceInstance)
		Me.uTabPageDevice.Location = New System.Drawing.Point(0, 0)
		Me.uTabPageDevice.Name = "uTabPageDevice"
		Me.uTabPageDevice.Size = New System.Drawing.Size(348, 94)
		'
		'llblSelectDevice
		'
		Me.llblSelectDevice.AutoSize = True
		Me.llblSelectDevice.Font = New System.Drawing.Font("Tahoma", 7.0!)
		Me.llblSelectDevice.LinkColor = System.Drawing.Color.CornflowerBlue
		Me.llblSelectDevice.Location = New System.Drawing.Point(108, 26)
		Me.llblSelectDevice.Name = "llblSelectDevice"
		Me.llblSelectDevice.Size = New System.Drawing.Size(138, 12)
		Me.llblSelectDevice.TabIndex = 1
		Me.llblSelectDevice.TabStop = True
		Me.llblSelectDevice.Text = "Select device from database..."
		'
		'npeDeviceInstance
		'
		Me.npeDeviceInstance.DesignEditingControlsLeftOffset = 108
		Me.npeDeviceInstance.EditingControlWidth = 90
		Me.npeDeviceInstance.Location = New System.Drawing.Point(0, 0)
		Me.npeDeviceInstance.MaximumValue = 4194303.0R
		Me.npeDeviceInstance.MinimumValue = 1.0R
		Me.npeDeviceInstance.Name = "npeDeviceInstance"
		Me.npeDeviceInstance.ObjectQuery = "DeviceObjectInstance"
		Me.npeDeviceInstance.PropertyName = "Device instance:"
		Me.npeDeviceInstance.Size = New System.Drawing.Size(337, 23)
		Me.npeDeviceInstance.TabIndex = 0
		Me.npeDeviceInstance.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
		'
		'uTabPageAddress
		'
		Me.uTabPageAddress.Controls.Add(Me.epeAddressType)
		Me.uTabPageAddress.Controls.Add(Me.flpRecipientAddress)
		Me.uTabPageAddress.Controls.Add(Me.npeNetworkNumber)
		Me.uTabPageAddress.Location = New System.Drawing.Point(-10000, -10000)
		Me.uTabPageAddress.Name = "uTabPageAddress"
		Me.uTabPageAddress.Size = New System.Drawing.Size(348, 94)
		'
		'epeAddressType
		'
		Me.epeAddressType.AutoSizeEditingControl = False
		CustomEnumItem1.CustomName = "MSTP"
		CustomEnumItem1.MemberName = "MSTP"
		CustomEnumItem1.NumericValue = 1.0R
		CustomEnumItem2.CustomName = "IP"
		CustomEnumItem2.MemberName = "IP"
		CustomEnumItem2.NumericValue = 6.0R
		Me.epeAddressType.CustomEnumItems.Add(CustomEnumItem1)
		Me.epeAddressType.CustomEnumItems.Add(CustomEnumItem2)
		Me.epeAddressType.DesignEditingControlsLeftOffset = 108
		Me.epeAddressType.EditingControlWidth = 89
		Me.epeAddressType.Location = New System.Drawing.Point(0, 28)
		Me.epeAddressType.Name = "epeAddressType"
		Me.epeAddressType.ObjectQuery = "MacAddressLength"
		Me.epeAddressType.PropertyName = "Address type:"
		Me.epeAddressType.Size = New System.Drawing.Size(320, 23)
		Me.epeAddressType.TabIndex = 1
		'
		'flpRecipientAddress
		'
		Me.flpRecipientAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.flpRecipientAddress.Controls.Add(Me.npeMstpAddress)
		Me.flpRecipientAddress.Controls.Add(Me.pnlIpAddress)
		Me.flpRecipientAddress.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
		Me.flpRecipientAddress.Location = New System.Drawing.Point(-3, 55)
		Me.flpRecipientAddress.Name = "flpRecipientAddress"
		Me.flpRecipientAddress.Size = New System.Drawing.Size(362, 36)
		Me.flpRecipientAddress.TabIndex = 2
		'
		'npeMstpAddress
		'
		Me.npeMstpAddress.DesignEditingControlsLeftOffset = 108
		Me.npeMstpAddress.EditingControlWidth = 50
		Me.npeMstpAddress.Location = New System.Drawing.Point(3, 3)
		Me.npeMstpAddress.MaximumValue = 127.0R
		Me.npeMstpAddress.MinimumValue = 0.0R
		Me.npeMstpAddress.Name = "npeMstpAddress"
		Me.npeMstpAddress.ObjectQuery = "MacAddress/Elements(0)"
		Me.npeMstpAddress.PropertyName = "Address:"
		Me.npeMstpAddress.Size = New System.Drawing.Size(372, 23)
		Me.npeMstpAddress.TabIndex = 0
		Me.npeMstpAddress.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
		'
		'pnlIpAddress
		'
		Me.pnlIpAddress.Controls.Add(Me.tbIpAddress)
		Me.pnlIpAddress.Controls.Add(Me.tbIpPort)
		Me.pnlIpAddress.Controls.Add(Me.lblIpPort)
		Me.pnlIpAddress.Controls.Add(Me.lblIpAddress)
		Me.pnlIpAddress.Location = New System.Drawing.Point(381, 3)
		Me.pnlIpAddress.Name = "pnlIpAddress"
		Me.pnlIpAddress.Size = New System.Drawing.Size(368, 23)
		Me.pnlIpAddress.TabIndex = 1
		'
		'tbIpAddress
		'
		Me.tbIpAddress.Location = New System.Drawing.Point(108, 2)
		Me.tbIpAddress.Name = "tbIpAddress"
		Me.tbIpAddress.Size = New System.Drawing.Size(147, 20)
		Me.tbIpAddress.TabIndex = 0
		'
		'tbIpPort
		'
		Me.tbIpPort.DesignEditingControlsLeftOffset = 0
		Me.tbIpPort.EditingControlWidth = 55
		Me.tbIpPort.Location = New System.Drawing.Point(286, -1)
		Me.tbIpPort.MaximumValue = 65535.0R
		Me.tbIpPort.MinimumValue = 0.0R
		Me.tbIpPort.Name = "tbIpPort"
		Me.tbIpPort.ObjectQuery = "MacAddressPort"
		Me.tbIpPort.RangeVisible = False
		Me.tbIpPort.Size = New System.Drawing.Size(56, 23)
		Me.tbIpPort.TabIndex = 1
		Me.tbIpPort.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
		'
		'lblIpPort
		'
		Me.lblIpPort.AutoSize = True
		Me.lblIpPort.Location = New System.Drawing.Point(259, 5)
		Me.lblIpPort.Name = "lblIpPort"
		Me.lblIpPort.Size = New System.Drawing.Size(29, 13)
		Me.lblIpPort.TabIndex = 3
		Me.lblIpPort.Text = "Port:"
		'
		'lblIpAddress
		'
		Me.lblIpAddress.AutoSize = True
		Me.lblIpAddress.Location = New System.Drawing.Point(0, 5)
		Me.lblIpAddress.Name = "lblIpAddress"
		Me.lblIpAddress.Size = New System.Drawing.Size(48, 13)
		Me.lblIpAddress.TabIndex = 1
		Me.lblIpAddress.Text = "Address:"
		'
		'npeNetworkNumber
		'
		Me.npeNetworkNumber.EditingControlWidth = 90
		Me.npeNetworkNumber.Location = New System.Drawing.Point(0, 0)
		Me.npeNetworkNumber.MaximumValue = 65535.0R
		Me.npeNetworkNumber.MinimumValue = 0.0R
		Me.npeNetworkNumber.Name = "npeNetworkNumber"
		Me.npeNetworkNumber.ObjectQuery = "Network"
		Me.npeNetworkNumber.PropertyName = "Network number:"
		Me.npeNetworkNumber.Size = New System.Drawing.Size(320, 23)
		Me.npeNetworkNumber.TabIndex = 0
		Me.npeNetworkNumber.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
		'
		'ogbRecipient
		'
		Me.ogbRecipient.Controls.Add(Me.flpRecipient)
		Me.ogbRecipient.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ogbRecipient.InheritObject = False
		Me.ogbRecipient.Location = New System.Drawing.Point(0, 0)
		Me.ogbRecipient.Name = "ogbRecipient"
		Me.ogbRecipient.Size = New System.Drawing.Size(379, 180)
		Me.ogbRecipient.TabIndex = 1
		Me.ogbRecipient.TabStop = False
		Me.ogbRecipient.Text = "Recipient"
		'
		'flpRecipient
		'
		Me.flpRecipient.Controls.Add(Me.epeRecipientType)
		Me.flpRecipient.Controls.Add(Me.uTabControlRecipient)
		Me.flpRecipient.Dock = System.Windows.Forms.DockStyle.Fill
		Me.flpRecipient.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
		Me.flpRecipient.Location = New System.Drawing.Point(3, 16)
		Me.flpRecipient.Name = "flpRecipient"
		Me.flpRecipient.Padding = New System.Windows.Forms.Padding(10, 0, 10, 10)
		Me.flpRecipient.Size = New System.Drawing.Size(373, 161)
		Me.flpRecipient.TabIndex = 0
		Me.flpRecipient.WrapContents = False
		'
		'epeRecipientType
		'
		Me.epeRecipientType.DesignEditingControlsLeftOffset = 108
		Me.epeRecipientType.Location = New System.Drawing.Point(13, 3)
		Me.epeRecipientType.Name = "epeRecipientType"
		Me.epeRecipientType.ObjectQuery = "Type"
		Me.epeRecipientType.PropertyName = "Recipient Type:"
		Me.epeRecipientType.Size = New System.Drawing.Size(320, 23)
		Me.epeRecipientType.TabIndex = 4
		'
		'uTabControlRecipient
		'
		Me.uTabControlRecipient.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.uTabControlRecipient.Controls.Add(Me.uTabRecipient)
		Me.uTabControlRecipient.Controls.Add(Me.uTabPageDevice)
		Me.uTabControlRecipient.Controls.Add(Me.uTabPageAddress)
		Me.uTabControlRecipient.Location = New System.Drawing.Point(13, 32)
		Me.uTabControlRecipient.Name = "uTabControlRecipient"
		Me.uTabControlRecipient.SharedControlsPage = Me.uTabRecipient
		Me.uTabControlRecipient.Size = New System.Drawing.Size(348, 94)
		Me.uTabControlRecipient.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VisualStudio2005
		Me.uTabControlRecipient.TabIndex = 5
		UltraTab3.TabPage = Me.uTabPageDevice
		UltraTab3.Text = "tab2"
		UltraTab4.TabPage = Me.uTabPageAddress
		UltraTab4.Text = "tab1"
		Me.uTabControlRecipient.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab3, UltraTab4})
		Me.uTabControlRecipient.TabStop = False
		'
		'uTabRecipient
		'
		Me.uTabRecipient.Location = New System.Drawing.Point(-10000, -10000)
		Me.uTabRecipient.Name = "uTabRecipient"
		Me.uTabRecipient.Size = New System.Drawing.Size(348, 94)
		'
		'RecipientConfigurator
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.ogbRecipient)
		Me.MinimumSize = New System.Drawing.Size(375, 135)
		Me.Name = "RecipientConfigurator"
		Me.Size = New System.Drawing.Size(379, 180)
		Me.uTabPageDevice.ResumeLayout(False)
		Me.uTabPageDevice.PerformLayout()
		CType(Me.npeDeviceInstance, System.ComponentModel.ISupportInitialize).EndInit()
		Me.uTabPageAddress.ResumeLayout(False)
		Me.flpRecipientAddress.ResumeLayout(False)
		CType(Me.npeMstpAddress, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlIpAddress.ResumeLayout(False)
		Me.pnlIpAddress.PerformLayout()
		CType(Me.tbIpPort, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.npeNetworkNumber, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ogbRecipient.ResumeLayout(False)
		Me.flpRecipient.ResumeLayout(False)
		CType(Me.uTabControlRecipient, System.ComponentModel.ISupportInitialize).EndInit()
		Me.uTabControlRecipient.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents BooleanPropertyEditor6 As Braretix.Network.Win.BooleanPropertyEditor
	Friend WithEvents ogbRecipient As Braretix.Network.Win.ObjectGroupBox
	Friend WithEvents flpRecipient As System.Windows.Forms.FlowLayoutPanel
	Friend WithEvents uTabControlRecipient As Infragistics.Win.UltraWinTabControl.UltraTabControl
	Friend WithEvents uTabRecipient As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
	Friend WithEvents uTabPageDevice As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
	Friend WithEvents llblSelectDevice As System.Windows.Forms.LinkLabel
	Friend WithEvents npeDeviceInstance As Braretix.Network.Win.NumericPropertyEditor
	Friend WithEvents uTabPageAddress As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
	Friend WithEvents epeAddressType As Braretix.Network.Win.EnumPropertyEditor
	Friend WithEvents flpRecipientAddress As Braretix.Network.Win.ObjectFlowLayoutPanel
	Friend WithEvents npeMstpAddress As Braretix.Network.Win.NumericPropertyEditor
	Friend WithEvents pnlIpAddress As Braretix.Network.Win.ObjectPanel
	Friend WithEvents tbIpAddress As Braretix.Win.Controls.TextBox
	Friend WithEvents tbIpPort As Braretix.Network.Win.NumericPropertyEditor
	Friend WithEvents lblIpPort As System.Windows.Forms.Label
	Friend WithEvents lblIpAddress As System.Windows.Forms.Label
	Friend WithEvents epeRecipientType As Braretix.Network.Win.EnumPropertyEditor
	Friend WithEvents npeNetworkNumber As Braretix.Network.Win.NumericPropertyEditor

End Class
End Namespace
