Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExternalPointConfiguration
    Inherits BacnetResourceConfiguration

    'Form overrides dispose to clean up the component list.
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
Me.grpParameters = New Braretix.Network.Win.ObjectGroupBox()
Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
Me.pnlDatabaseDevice = New Braretix.Network.Win.ObjectPanel()
Me.btnRefreshObjects = New System.Windows.Forms.Button()
Me.Label2 = New System.Windows.Forms.Label()
Me.Label1 = New System.Windows.Forms.Label()
Me.cboDatabaseObject = New System.Windows.Forms.ComboBox()
Me.txtDevicePath = New System.Windows.Forms.TextBox()
Me.btnBrowseDevice = New System.Windows.Forms.Button()
Me.pnlCustomDevice = New Braretix.Network.Win.ObjectPanel()
Me.bpeUseCurrentDevice = New Braretix.Network.Win.BooleanPropertyEditor()
Me.nudObjectInstance = New System.Windows.Forms.NumericUpDown()
Me.npeDeviceID = New Braretix.Network.Win.NumericPropertyEditor()
Me.Label5 = New System.Windows.Forms.Label()
Me.Label4 = New System.Windows.Forms.Label()
Me.cboObjectType = New System.Windows.Forms.ComboBox()
Me.epeProperty = New Braretix.Network.Win.EnumPropertyEditor()
Me.epeDataType = New Braretix.Network.Win.EnumPropertyEditor()
Me.npeDefaultValue = New Braretix.Network.Win.NumericPropertyEditor()
Me.npePollTime = New Braretix.Network.Win.NumericPropertyEditor()
Me.npeServiceTime = New Braretix.Network.Win.NumericPropertyEditor()
Me.epeAccessType = New Braretix.Network.Win.EnumPropertyEditor()
Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
Me.epeBindingType = New Braretix.Network.Win.EnumPropertyEditor()
Me.epeExternalPointMode = New Braretix.Network.Win.EnumPropertyEditor()
Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
Me.Panel1.SuspendLayout()
Me.grpParameters.SuspendLayout()
Me.FlowLayoutPanel1.SuspendLayout()
Me.pnlDatabaseDevice.SuspendLayout()
Me.pnlCustomDevice.SuspendLayout()
CType(Me.nudObjectInstance, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.npeDeviceID, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.npeDefaultValue, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.npePollTime, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.npeServiceTime, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
Me.SuspendLayout()
'
'Panel1
'
Me.Panel1.Location = New System.Drawing.Point(0, 450)
Me.Panel1.Size = New System.Drawing.Size(591, 47)
'
'btnCancel
'
Me.btnCancel.Location = New System.Drawing.Point(506, 10)
'
'btnOK
'
Me.btnOK.Location = New System.Drawing.Point(425, 10)
'
'grpParameters
'
Me.grpParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.grpParameters.Controls.Add(Me.FlowLayoutPanel1)
Me.grpParameters.Location = New System.Drawing.Point(16, 107)
Me.grpParameters.Name = "grpParameters"
Me.grpParameters.Padding = New System.Windows.Forms.Padding(8)
Me.grpParameters.Size = New System.Drawing.Size(563, 340)
Me.grpParameters.TabIndex = 11
Me.grpParameters.TabStop = False
Me.grpParameters.Text = "Parameters"
'
'FlowLayoutPanel1
'
Me.FlowLayoutPanel1.Controls.Add(Me.pnlDatabaseDevice)
Me.FlowLayoutPanel1.Controls.Add(Me.pnlCustomDevice)
Me.FlowLayoutPanel1.Controls.Add(Me.epeProperty)
Me.FlowLayoutPanel1.Controls.Add(Me.epeDataType)
Me.FlowLayoutPanel1.Controls.Add(Me.npeDefaultValue)
Me.FlowLayoutPanel1.Controls.Add(Me.npePollTime)
Me.FlowLayoutPanel1.Controls.Add(Me.npeServiceTime)
Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
Me.FlowLayoutPanel1.Location = New System.Drawing.Point(8, 21)
Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
Me.FlowLayoutPanel1.Size = New System.Drawing.Size(547, 311)
Me.FlowLayoutPanel1.TabIndex = 37
'
'pnlDatabaseDevice
'
Me.pnlDatabaseDevice.Controls.Add(Me.btnRefreshObjects)
Me.pnlDatabaseDevice.Controls.Add(Me.Label2)
Me.pnlDatabaseDevice.Controls.Add(Me.Label1)
Me.pnlDatabaseDevice.Controls.Add(Me.cboDatabaseObject)
Me.pnlDatabaseDevice.Controls.Add(Me.txtDevicePath)
Me.pnlDatabaseDevice.Controls.Add(Me.btnBrowseDevice)
Me.pnlDatabaseDevice.Location = New System.Drawing.Point(3, 3)
Me.pnlDatabaseDevice.Name = "pnlDatabaseDevice"
Me.pnlDatabaseDevice.Size = New System.Drawing.Size(544, 57)
Me.pnlDatabaseDevice.TabIndex = 0
'
'btnRefreshObjects
'
Me.btnRefreshObjects.Image = My.Resources.Resources.RepeatHS
Me.btnRefreshObjects.Location = New System.Drawing.Point(503, 30)
Me.btnRefreshObjects.Name = "btnRefreshObjects"
Me.btnRefreshObjects.Size = New System.Drawing.Size(26, 23)
Me.btnRefreshObjects.TabIndex = 28
Me.btnRefreshObjects.UseVisualStyleBackColor = True
'
'Label2
'
Me.Label2.AutoSize = True
Me.Label2.Location = New System.Drawing.Point(0, 34)
Me.Label2.Name = "Label2"
Me.Label2.Size = New System.Drawing.Size(41, 13)
Me.Label2.TabIndex = 27
Me.Label2.Text = "Object:"
'
'Label1
'
Me.Label1.AutoSize = True
Me.Label1.Location = New System.Drawing.Point(0, 3)
Me.Label1.Name = "Label1"
Me.Label1.Size = New System.Drawing.Size(68, 13)
Me.Label1.TabIndex = 25
Me.Label1.Text = "Device path:"
'
'cboDatabaseObject
'
Me.cboDatabaseObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cboDatabaseObject.Enabled = False
Me.cboDatabaseObject.FormattingEnabled = True
Me.cboDatabaseObject.Location = New System.Drawing.Point(97, 31)
Me.cboDatabaseObject.Name = "cboDatabaseObject"
Me.cboDatabaseObject.Size = New System.Drawing.Size(400, 21)
Me.cboDatabaseObject.TabIndex = 26
'
'txtDevicePath
'
Me.txtDevicePath.Location = New System.Drawing.Point(97, 0)
Me.txtDevicePath.Name = "txtDevicePath"
Me.txtDevicePath.ReadOnly = True
Me.txtDevicePath.Size = New System.Drawing.Size(400, 20)
Me.txtDevicePath.TabIndex = 23
'
'btnBrowseDevice
'
Me.btnBrowseDevice.Location = New System.Drawing.Point(503, -1)
Me.btnBrowseDevice.Name = "btnBrowseDevice"
Me.btnBrowseDevice.Size = New System.Drawing.Size(26, 23)
Me.btnBrowseDevice.TabIndex = 24
Me.btnBrowseDevice.Text = "..."
Me.btnBrowseDevice.UseVisualStyleBackColor = True
'
'pnlCustomDevice
'
Me.pnlCustomDevice.Controls.Add(Me.bpeUseCurrentDevice)
Me.pnlCustomDevice.Controls.Add(Me.nudObjectInstance)
Me.pnlCustomDevice.Controls.Add(Me.npeDeviceID)
Me.pnlCustomDevice.Controls.Add(Me.Label5)
Me.pnlCustomDevice.Controls.Add(Me.Label4)
Me.pnlCustomDevice.Controls.Add(Me.cboObjectType)
Me.pnlCustomDevice.Location = New System.Drawing.Point(3, 63)
Me.pnlCustomDevice.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
Me.pnlCustomDevice.Name = "pnlCustomDevice"
Me.pnlCustomDevice.Size = New System.Drawing.Size(536, 89)
Me.pnlCustomDevice.TabIndex = 1
'
'bpeUseCurrentDevice
'
Me.bpeUseCurrentDevice.Location = New System.Drawing.Point(0, 3)
Me.bpeUseCurrentDevice.Name = "bpeUseCurrentDevice"
Me.bpeUseCurrentDevice.ObjectQuery = "UseCurrentDevice"
Me.bpeUseCurrentDevice.PropertyName = "Current device:"
Me.bpeUseCurrentDevice.Size = New System.Drawing.Size(322, 25)
Me.bpeUseCurrentDevice.TabIndex = 17
'
'nudObjectInstance
'
Me.nudObjectInstance.Location = New System.Drawing.Point(381, 64)
Me.nudObjectInstance.Maximum = New Decimal(New Integer() {4194303, 0, 0, 0})
Me.nudObjectInstance.Name = "nudObjectInstance"
Me.nudObjectInstance.Size = New System.Drawing.Size(120, 20)
Me.nudObjectInstance.TabIndex = 16
'
'npeDeviceID
'
Me.npeDeviceID.BackColor = System.Drawing.Color.Transparent
Me.npeDeviceID.DesignEditingControlsLeftOffset = 97
Me.npeDeviceID.Location = New System.Drawing.Point(0, 32)
Me.npeDeviceID.MaximumValue = 4194303.0R
Me.npeDeviceID.MinimumValue = 0R
Me.npeDeviceID.Name = "npeDeviceID"
Me.npeDeviceID.ObjectQuery = "DeviceID"
Me.npeDeviceID.PropertyName = "Device instance:"
Me.npeDeviceID.Size = New System.Drawing.Size(322, 25)
Me.npeDeviceID.TabIndex = 12
Me.npeDeviceID.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
'
'Label5
'
Me.Label5.AutoSize = True
Me.Label5.Location = New System.Drawing.Point(291, 66)
Me.Label5.Name = "Label5"
Me.Label5.Size = New System.Drawing.Size(84, 13)
Me.Label5.TabIndex = 15
Me.Label5.Text = "Object instance:"
'
'Label4
'
Me.Label4.AutoSize = True
Me.Label4.Location = New System.Drawing.Point(0, 67)
Me.Label4.Name = "Label4"
Me.Label4.Size = New System.Drawing.Size(64, 13)
Me.Label4.TabIndex = 14
Me.Label4.Text = "Object type:"
'
'cboObjectType
'
Me.cboObjectType.FormattingEnabled = True
Me.cboObjectType.Location = New System.Drawing.Point(97, 63)
Me.cboObjectType.Name = "cboObjectType"
Me.cboObjectType.Size = New System.Drawing.Size(155, 21)
Me.cboObjectType.Sorted = True
Me.cboObjectType.TabIndex = 13
'
'epeProperty
'
Me.epeProperty.AllowEditing = True
Me.epeProperty.BackColor = System.Drawing.Color.Transparent
Me.epeProperty.DesignEditingControlsLeftOffset = 97
Me.epeProperty.Location = New System.Drawing.Point(3, 158)
Me.epeProperty.Name = "epeProperty"
Me.epeProperty.ObjectQuery = "PropertyID"
Me.epeProperty.PropertyName = "Property:"
Me.epeProperty.Size = New System.Drawing.Size(434, 25)
Me.epeProperty.TabIndex = 32
'
'epeDataType
'
Me.epeDataType.BackColor = System.Drawing.Color.Transparent
Me.epeDataType.DesignEditingControlsLeftOffset = 97
Me.epeDataType.Location = New System.Drawing.Point(3, 189)
Me.epeDataType.Name = "epeDataType"
Me.epeDataType.ObjectQuery = "DataType"
Me.epeDataType.PropertyName = "Data type:"
Me.epeDataType.Size = New System.Drawing.Size(322, 25)
Me.epeDataType.Sorted = True
Me.epeDataType.TabIndex = 35
'
'npeDefaultValue
'
Me.npeDefaultValue.BackColor = System.Drawing.Color.Transparent
Me.npeDefaultValue.DesignEditingControlsLeftOffset = 97
Me.npeDefaultValue.Location = New System.Drawing.Point(3, 220)
Me.npeDefaultValue.MaximumValue = 3.4028234663852886E+38R
Me.npeDefaultValue.MinimumValue = -3.4028234663852886E+38R
Me.npeDefaultValue.Name = "npeDefaultValue"
Me.npeDefaultValue.ObjectQuery = "DefaultValue"
Me.npeDefaultValue.PropertyName = "Default value:"
Me.npeDefaultValue.RangeVisible = False
Me.npeDefaultValue.Size = New System.Drawing.Size(508, 25)
Me.npeDefaultValue.TabIndex = 34
Me.npeDefaultValue.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
'
'npePollTime
'
Me.npePollTime.BackColor = System.Drawing.Color.Transparent
Me.npePollTime.DesignEditingControlsLeftOffset = 97
Me.npePollTime.Location = New System.Drawing.Point(3, 251)
Me.npePollTime.MaximumValue = 65535.0R
Me.npePollTime.MinimumValue = 0R
Me.npePollTime.Name = "npePollTime"
Me.npePollTime.ObjectQuery = "PollTime"
Me.npePollTime.PropertyName = "Poll time:"
Me.npePollTime.Size = New System.Drawing.Size(508, 25)
Me.npePollTime.TabIndex = 33
Me.npePollTime.UnitsChangeable = False
'
'npeServiceTime
'
Me.npeServiceTime.DesignEditingControlsLeftOffset = 97
Me.npeServiceTime.Location = New System.Drawing.Point(3, 282)
Me.npeServiceTime.MaximumValue = 65535.0R
Me.npeServiceTime.MinimumValue = 1.0R
Me.npeServiceTime.Name = "npeServiceTime"
Me.npeServiceTime.ObjectQuery = "ServiceTime"
Me.npeServiceTime.PropertyName = "Subscription time:"
Me.npeServiceTime.Size = New System.Drawing.Size(508, 25)
Me.npeServiceTime.TabIndex = 36
Me.npeServiceTime.UnitsChangeable = False
'
'epeAccessType
'
Me.epeAccessType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.epeAccessType.BackColor = System.Drawing.Color.Transparent
Me.epeAccessType.Location = New System.Drawing.Point(16, 75)
Me.epeAccessType.Name = "epeAccessType"
Me.epeAccessType.ObjectQuery = "AccessType"
Me.epeAccessType.PropertyName = "Service:"
Me.epeAccessType.Size = New System.Drawing.Size(493, 25)
Me.epeAccessType.TabIndex = 32
'
'HelpProvider1
'
Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
'
'epeBindingType
'
Me.epeBindingType.Location = New System.Drawing.Point(16, 44)
Me.epeBindingType.Name = "epeBindingType"
Me.epeBindingType.ObjectQuery = "BindingType"
Me.epeBindingType.PropertyName = "Configuration type:"
Me.epeBindingType.Size = New System.Drawing.Size(488, 25)
Me.epeBindingType.TabIndex = 13
'
'epeExternalPointMode
'
Me.epeExternalPointMode.Location = New System.Drawing.Point(16, 13)
Me.epeExternalPointMode.Name = "epeExternalPointMode"
Me.epeExternalPointMode.ObjectQuery = "NetworkPointMode"
Me.epeExternalPointMode.PropertyName = "Network value mode:"
Me.epeExternalPointMode.Size = New System.Drawing.Size(488, 25)
Me.epeExternalPointMode.TabIndex = 33
'
'errProvider
'
Me.errProvider.ContainerControl = Me
'
'ExternalPointConfiguration
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.ClientSize = New System.Drawing.Size(591, 497)
Me.Controls.Add(Me.epeExternalPointMode)
Me.Controls.Add(Me.epeAccessType)
Me.Controls.Add(Me.grpParameters)
Me.Controls.Add(Me.epeBindingType)
Me.HelpButton = True
Me.HelpProvider1.SetHelpKeyword(Me, "631")
Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
Me.Name = "ExternalPointConfiguration"
Me.Text = "External Point Configuration"
Me.Controls.SetChildIndex(Me.epeBindingType, 0)
Me.Controls.SetChildIndex(Me.grpParameters, 0)
Me.Controls.SetChildIndex(Me.epeAccessType, 0)
Me.Controls.SetChildIndex(Me.epeExternalPointMode, 0)
Me.Controls.SetChildIndex(Me.Panel1, 0)
Me.Panel1.ResumeLayout(False)
Me.grpParameters.ResumeLayout(False)
Me.FlowLayoutPanel1.ResumeLayout(False)
Me.pnlDatabaseDevice.ResumeLayout(False)
Me.pnlDatabaseDevice.PerformLayout()
Me.pnlCustomDevice.ResumeLayout(False)
Me.pnlCustomDevice.PerformLayout()
CType(Me.nudObjectInstance, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.npeDeviceID, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.npeDefaultValue, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.npePollTime, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.npeServiceTime, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnBrowseDevice As System.Windows.Forms.Button
    Friend WithEvents txtDevicePath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboDatabaseObject As System.Windows.Forms.ComboBox
    Friend WithEvents npeDefaultValue As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npePollTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents epeAccessType As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents npeServiceTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents grpParameters As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents epeBindingType As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents FlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents pnlDatabaseDevice As Braretix.Network.Win.ObjectPanel
    Friend WithEvents pnlCustomDevice As Braretix.Network.Win.ObjectPanel
    Friend WithEvents npeDeviceID As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboObjectType As System.Windows.Forms.ComboBox
    Friend WithEvents nudObjectInstance As System.Windows.Forms.NumericUpDown
    Friend WithEvents epeProperty As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents btnRefreshObjects As System.Windows.Forms.Button
    Friend WithEvents epeDataType As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeExternalPointMode As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents bpeUseCurrentDevice As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
End Class
End Namespace
