Imports Braretix.Network.Win

Namespace UIPlatforms.ShortStack
Partial Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Dim CustomEnumItem202 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem203 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem204 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem205 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem206 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim DataGridViewCellStyle63 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle64 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim CustomEnumItem207 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem208 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem209 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem210 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem211 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem212 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem213 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem214 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem215 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem216 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem217 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem218 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem219 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem220 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem221 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem222 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem223 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem224 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem225 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem226 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem227 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem228 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem229 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem230 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem231 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem232 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem233 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem234 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem235 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem236 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem237 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem238 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem239 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem240 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem241 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem242 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem243 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()

        '
        'enumRegisterLonworksObject
        '
        Me.enumRegisterLonworksObject.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.enumRegisterLonworksObject.EditionBackColor = System.Drawing.Color.Empty
        Me.enumRegisterLonworksObject.EditionForeColor = System.Drawing.Color.Empty
        Me.enumRegisterLonworksObject.InheritObject = False
        Me.enumRegisterLonworksObject.Location = New System.Drawing.Point(0, 59)
        Me.enumRegisterLonworksObject.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.enumRegisterLonworksObject.Name = "enumRegisterLonworksObject"
        Me.enumRegisterLonworksObject.ObjectQuery = "ResourceIdentifier"
        Me.enumRegisterLonworksObject.PropertyName = "Link to LonWorks object:"
        Me.enumRegisterLonworksObject.Size = New System.Drawing.Size(491, 23)
        Me.enumRegisterLonworksObject.TabIndex = 65
        '
        'epeUnitRegisterSelection
        '
        Me.epeUnitRegisterSelection.AutoResizePropertyNameInContainer = True
        Me.epeUnitRegisterSelection.AutoSizeEditingControl = False
        Me.epeUnitRegisterSelection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem202.AssociatedImage = Nothing
        CustomEnumItem202.CustomName = "Temperature Units"
        CustomEnumItem202.MemberName = "Temperature Units"
        CustomEnumItem202.NumericValue = 1.0R
        CustomEnumItem203.AssociatedImage = Nothing
        CustomEnumItem203.CustomName = "Delta Temperature Units"
        CustomEnumItem203.MemberName = "Delta Temperature Units"
        CustomEnumItem203.NumericValue = 3.0R
        CustomEnumItem204.AssociatedImage = Nothing
        CustomEnumItem204.CustomName = "Pressure Units"
        CustomEnumItem204.MemberName = "Pressure Units"
        CustomEnumItem204.NumericValue = 5.0R
        CustomEnumItem205.AssociatedImage = Nothing
        CustomEnumItem205.CustomName = "Flow Units"
        CustomEnumItem205.MemberName = "Flow Units"
        CustomEnumItem205.NumericValue = 7.0R
        CustomEnumItem206.AssociatedImage = Nothing
        CustomEnumItem206.CustomName = "Length Units"
        CustomEnumItem206.MemberName = "Length Units"
        CustomEnumItem206.NumericValue = 13.0R
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem202)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem203)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem204)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem205)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem206)
        Me.epeUnitRegisterSelection.EditingControlWidth = 250
        Me.epeUnitRegisterSelection.EditionBackColor = System.Drawing.Color.Empty
        Me.epeUnitRegisterSelection.EditionForeColor = System.Drawing.Color.Empty
        Me.epeUnitRegisterSelection.Location = New System.Drawing.Point(0, 85)
        Me.epeUnitRegisterSelection.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.epeUnitRegisterSelection.Name = "epeUnitRegisterSelection"
        Me.epeUnitRegisterSelection.ObjectQuery = "Offset"
        Me.epeUnitRegisterSelection.PropertyName = "Unit type:"
        Me.epeUnitRegisterSelection.Size = New System.Drawing.Size(450, 25)
        Me.epeUnitRegisterSelection.TabIndex = 62
        '
        'npeIconStartBase
        '
        Me.npeIconStartBase.AutoResizePropertyNameInContainer = True
        Me.npeIconStartBase.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.npeIconStartBase.EditingControlWidth = 60
        Me.npeIconStartBase.EditionBackColor = System.Drawing.Color.Empty
        Me.npeIconStartBase.EditionForeColor = System.Drawing.Color.Empty
        Me.npeIconStartBase.Location = New System.Drawing.Point(0, 113)
        Me.npeIconStartBase.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.npeIconStartBase.MaximumValue = 60.0R
        Me.npeIconStartBase.MinimumValue = -60.0R
        Me.npeIconStartBase.Name = "npeIconStartBase"
        Me.npeIconStartBase.NumericFormat = "0"
        Me.npeIconStartBase.ObjectQuery = "StartBaseIcon"
        Me.npeIconStartBase.PropertyName = "Start value:"
        Me.npeIconStartBase.Size = New System.Drawing.Size(280, 28)
        Me.npeIconStartBase.TabIndex = 64
        Me.npeIconStartBase.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'dgvIconMembers
        '
        Me.dgvIconMembers.AllowUserToAddRows = False
        Me.dgvIconMembers.AllowUserToDeleteRows = False
        Me.dgvIconMembers.AllowUserToResizeColumns = False
        Me.dgvIconMembers.AllowUserToResizeRows = False
        Me.dgvIconMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvIconMembers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvIconMembers.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvIconMembers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvIconMembers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvIconMembers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn8, Me.DataGridViewTextBoxColumn9})
        Me.dgvIconMembers.GridColor = System.Drawing.Color.LightGray
        Me.dgvIconMembers.Location = New System.Drawing.Point(2, 151)
        Me.dgvIconMembers.Margin = New System.Windows.Forms.Padding(2, 10, 3, 3)
        Me.dgvIconMembers.MultiSelect = False
        Me.dgvIconMembers.Name = "dgvIconMembers"
        Me.dgvIconMembers.ReadOnly = True
        Me.dgvIconMembers.RowHeadersVisible = False
        Me.dgvIconMembers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvIconMembers.Size = New System.Drawing.Size(501, 285)
        Me.dgvIconMembers.TabIndex = 63
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle63.ForeColor = System.Drawing.SystemColors.GrayText
        Me.DataGridViewTextBoxColumn8.DefaultCellStyle = DataGridViewCellStyle63
        Me.DataGridViewTextBoxColumn8.HeaderText = "Value"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn8.Width = 85
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle64.ForeColor = System.Drawing.SystemColors.GrayText
        Me.DataGridViewTextBoxColumn9.DefaultCellStyle = DataGridViewCellStyle64
        Me.DataGridViewTextBoxColumn9.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'utabDelayRegister
        '
        Me.utabDelayRegister.Controls.Add(Me.ogbDelayRegister)
        Me.utabDelayRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabDelayRegister.Name = "utabDelayRegister"
        Me.utabDelayRegister.Size = New System.Drawing.Size(556, 466)
        '
        'ogbDelayRegister
        '
        Me.ogbDelayRegister.Controls.Add(Me.delayRegisterLonworksObject)
        Me.ogbDelayRegister.Controls.Add(Me.NumericPropertyEditor16)
        Me.ogbDelayRegister.Controls.Add(Me.bpeDisplay)
        Me.ogbDelayRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbDelayRegister.InheritObject = False
        Me.ogbDelayRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbDelayRegister.Name = "ogbDelayRegister"
        Me.ogbDelayRegister.Size = New System.Drawing.Size(556, 466)
        Me.ogbDelayRegister.TabIndex = 1
        Me.ogbDelayRegister.TabStop = False
        Me.ogbDelayRegister.Text = "Delay Value"
        '
        'delayRegisterLonworksObject
        '
        Me.delayRegisterLonworksObject.AutoResizePropertyNameInContainer = True
        Me.delayRegisterLonworksObject.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.delayRegisterLonworksObject.EditionBackColor = System.Drawing.Color.Empty
        Me.delayRegisterLonworksObject.EditionForeColor = System.Drawing.Color.Empty
        Me.delayRegisterLonworksObject.InheritObject = False
        Me.delayRegisterLonworksObject.Location = New System.Drawing.Point(14, 82)
        Me.delayRegisterLonworksObject.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.delayRegisterLonworksObject.Name = "delayRegisterLonworksObject"
        Me.delayRegisterLonworksObject.ObjectQuery = "ResourceIdentifier"
        Me.delayRegisterLonworksObject.PropertyName = "Link to LonWorks object:"
        Me.delayRegisterLonworksObject.Size = New System.Drawing.Size(491, 23)
        Me.delayRegisterLonworksObject.TabIndex = 66
        '
        'NumericPropertyEditor16
        '
        Me.NumericPropertyEditor16.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor16.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor16.EditingControlWidth = 60
        Me.NumericPropertyEditor16.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor16.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor16.Location = New System.Drawing.Point(14, 54)
        Me.NumericPropertyEditor16.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor16.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor16.Name = "NumericPropertyEditor16"
        Me.NumericPropertyEditor16.ObjectQuery = "DefaultValue"
        Me.NumericPropertyEditor16.PropertyName = "Default value:"
        Me.NumericPropertyEditor16.RangeVisible = False
        Me.NumericPropertyEditor16.Size = New System.Drawing.Size(280, 25)
        Me.NumericPropertyEditor16.TabIndex = 56
        Me.NumericPropertyEditor16.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'bpeDisplay
        '
        Me.bpeDisplay.AutoResizePropertyNameInContainer = True
        Me.bpeDisplay.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.bpeDisplay.BitMask = 0L
        Me.bpeDisplay.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.bpeDisplay.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeDisplay.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeDisplay.Location = New System.Drawing.Point(14, 26)
        Me.bpeDisplay.Name = "bpeDisplay"
        Me.bpeDisplay.ObjectQuery = "DelayDisplay"
        Me.bpeDisplay.OffText = "Normal (YYY:XX)"
        Me.bpeDisplay.OnText = "Alternative (XXX:00)"
        Me.bpeDisplay.PropertyName = "Delay display:"
        Me.bpeDisplay.Size = New System.Drawing.Size(421, 25)
        Me.bpeDisplay.TabIndex = 55
        '
        'utabValidityRegister
        '
        Me.utabValidityRegister.Controls.Add(Me.ogbValidityRegister)
        Me.utabValidityRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabValidityRegister.Name = "utabValidityRegister"
        Me.utabValidityRegister.Size = New System.Drawing.Size(556, 466)
        '
        'ogbValidityRegister
        '
        Me.ogbValidityRegister.Controls.Add(Me.validityRegisterLonworksObject)
        Me.ogbValidityRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbValidityRegister.InheritObject = False
        Me.ogbValidityRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbValidityRegister.Name = "ogbValidityRegister"
        Me.ogbValidityRegister.Size = New System.Drawing.Size(556, 466)
        Me.ogbValidityRegister.TabIndex = 1
        Me.ogbValidityRegister.TabStop = False
        Me.ogbValidityRegister.Text = "Enumeration Validity Value"
        '
        'validityRegisterLonworksObject
        '
        Me.validityRegisterLonworksObject.AutoResizePropertyNameInContainer = True
        Me.validityRegisterLonworksObject.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.validityRegisterLonworksObject.EditionBackColor = System.Drawing.Color.Empty
        Me.validityRegisterLonworksObject.EditionForeColor = System.Drawing.Color.Empty
        Me.validityRegisterLonworksObject.InheritObject = False
        Me.validityRegisterLonworksObject.Location = New System.Drawing.Point(14, 26)
        Me.validityRegisterLonworksObject.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.validityRegisterLonworksObject.Name = "validityRegisterLonworksObject"
        Me.validityRegisterLonworksObject.ObjectQuery = "ResourceIdentifier"
        Me.validityRegisterLonworksObject.PropertyName = "Link to LonWorks object:"
        Me.validityRegisterLonworksObject.Size = New System.Drawing.Size(491, 23)
        Me.validityRegisterLonworksObject.TabIndex = 67
        '
        'utabModuleOptions
        '
        Me.utabModuleOptions.Controls.Add(Me.ogbModuleOptions)
        Me.utabModuleOptions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabModuleOptions.Name = "utabModuleOptions"
        Me.utabModuleOptions.Size = New System.Drawing.Size(556, 466)
        '
        'ogbModuleOptions
        '
        Me.ogbModuleOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbModuleOptions.Controls.Add(Me.epeSmartVueModelType)
        Me.ogbModuleOptions.Controls.Add(Me.npeCovMinSendTime)
        Me.ogbModuleOptions.Controls.Add(Me.npeCovMaxSendTime)
        Me.ogbModuleOptions.Controls.Add(Me.lblLonworksProps)
        Me.ogbModuleOptions.Controls.Add(Me.npeModuleMacAddress)
        Me.ogbModuleOptions.InheritObject = False
        Me.ogbModuleOptions.Location = New System.Drawing.Point(0, 0)
        Me.ogbModuleOptions.Name = "ogbModuleOptions"
        Me.ogbModuleOptions.Size = New System.Drawing.Size(556, 191)
        Me.ogbModuleOptions.TabIndex = 2
        Me.ogbModuleOptions.TabStop = False
        Me.ogbModuleOptions.Text = "Options"
        '
        'epeSmartVueModelType
        '
        Me.epeSmartVueModelType.AutoResizePropertyNameInContainer = True
        Me.epeSmartVueModelType.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeSmartVueModelType.EditionBackColor = System.Drawing.Color.Empty
        Me.epeSmartVueModelType.EditionForeColor = System.Drawing.Color.Empty
        Me.epeSmartVueModelType.Location = New System.Drawing.Point(14, 26)
        Me.epeSmartVueModelType.Name = "epeSmartVueModelType"
        Me.epeSmartVueModelType.ObjectQuery = "ModelType"
        Me.epeSmartVueModelType.PropertyName = "Sensor type:"
        Me.epeSmartVueModelType.Size = New System.Drawing.Size(408, 23)
        Me.epeSmartVueModelType.TabIndex = 63
        '
        'npeCovMinSendTime
        '
        Me.npeCovMinSendTime.AutoResizePropertyNameInContainer = True
        Me.npeCovMinSendTime.BackColor = System.Drawing.Color.Transparent
        Me.npeCovMinSendTime.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.npeCovMinSendTime.CustomUnits = "s"
        Me.npeCovMinSendTime.EditionBackColor = System.Drawing.Color.Empty
        Me.npeCovMinSendTime.EditionForeColor = System.Drawing.Color.Empty
        Me.npeCovMinSendTime.Location = New System.Drawing.Point(27, 121)
        Me.npeCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMinSendTime.MaximumValue = 6553.5R
        Me.npeCovMinSendTime.MinimumValue = 0.0R
        Me.npeCovMinSendTime.Name = "npeCovMinSendTime"
        Me.npeCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.npeCovMinSendTime.PropertyName = "Min send time:"
        Me.npeCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.npeCovMinSendTime.TabIndex = 61
        Me.npeCovMinSendTime.UnitsChangeable = False
        '
        'npeCovMaxSendTime
        '
        Me.npeCovMaxSendTime.AutoResizePropertyNameInContainer = True
        Me.npeCovMaxSendTime.BackColor = System.Drawing.Color.Transparent
        Me.npeCovMaxSendTime.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.npeCovMaxSendTime.CustomUnits = "s"
        Me.npeCovMaxSendTime.EditionBackColor = System.Drawing.Color.Empty
        Me.npeCovMaxSendTime.EditionForeColor = System.Drawing.Color.Empty
        Me.npeCovMaxSendTime.Location = New System.Drawing.Point(27, 148)
        Me.npeCovMaxSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMaxSendTime.MaximumValue = 6553.5R
        Me.npeCovMaxSendTime.MinimumValue = 0.0R
        Me.npeCovMaxSendTime.Name = "npeCovMaxSendTime"
        Me.npeCovMaxSendTime.ObjectQuery = "CovPeriod"
        Me.npeCovMaxSendTime.PropertyName = "Max send time:"
        Me.npeCovMaxSendTime.Size = New System.Drawing.Size(395, 25)
        Me.npeCovMaxSendTime.TabIndex = 62
        Me.npeCovMaxSendTime.UnitsChangeable = False
        '
        'lblLonworksProps
        '
        Me.lblLonworksProps.AutoSize = True
        Me.lblLonworksProps.Location = New System.Drawing.Point(15, 99)
        Me.lblLonworksProps.Name = "lblLonworksProps"
        Me.lblLonworksProps.Size = New System.Drawing.Size(106, 13)
        Me.lblLonworksProps.TabIndex = 51
        Me.lblLonworksProps.Text = "LonWorks Properties"
        '
        'npeModuleMacAddress
        '
        Me.npeModuleMacAddress.AutoResizePropertyNameInContainer = True
        Me.npeModuleMacAddress.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.npeModuleMacAddress.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Standard
        Me.npeModuleMacAddress.EditionBackColor = System.Drawing.Color.Empty
        Me.npeModuleMacAddress.EditionForeColor = System.Drawing.Color.Empty
        Me.npeModuleMacAddress.Location = New System.Drawing.Point(14, 55)
        Me.npeModuleMacAddress.MaximumValue = 12.0R
        Me.npeModuleMacAddress.MinimumValue = 1.0R
        Me.npeModuleMacAddress.Name = "npeModuleMacAddress"
        Me.npeModuleMacAddress.ObjectQuery = "MacAddress"
        Me.npeModuleMacAddress.PropertyName = "Subnet ID"
        Me.npeModuleMacAddress.RangeVisible = False
        Me.npeModuleMacAddress.Size = New System.Drawing.Size(280, 25)
        Me.npeModuleMacAddress.TabIndex = 50
        Me.npeModuleMacAddress.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'utabGeneralOptions
        '
        Me.utabGeneralOptions.Controls.Add(Me.ogbGeneralOptions)
        Me.utabGeneralOptions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabGeneralOptions.Name = "utabGeneralOptions"
        Me.utabGeneralOptions.Size = New System.Drawing.Size(556, 466)
        '
        'ogbGeneralOptions
        '
        Me.ogbGeneralOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor13)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor12)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor11)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor3)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor2)
        Me.ogbGeneralOptions.Controls.Add(Me.epeDefaultDatetimeDisplay)
        Me.ogbGeneralOptions.InheritObject = False
        Me.ogbGeneralOptions.Location = New System.Drawing.Point(0, 0)
        Me.ogbGeneralOptions.Name = "ogbGeneralOptions"
        Me.ogbGeneralOptions.Size = New System.Drawing.Size(556, 214)
        Me.ogbGeneralOptions.TabIndex = 19
        Me.ogbGeneralOptions.TabStop = False
        Me.ogbGeneralOptions.Text = "Global Options"
        '
        'EnumPropertyEditor13
        '
        Me.EnumPropertyEditor13.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor13.AutoSizeEditingControl = False
        Me.EnumPropertyEditor13.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem207.AssociatedImage = Nothing
        CustomEnumItem207.CustomName = "Day and Month"
        CustomEnumItem207.MemberName = "Day and Month"
        CustomEnumItem207.NumericValue = 0.0R
        CustomEnumItem208.AssociatedImage = Nothing
        CustomEnumItem208.CustomName = "Month and Day"
        CustomEnumItem208.MemberName = "Month and Day"
        CustomEnumItem208.NumericValue = 1.0R
        Me.EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem207)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem208)
        Me.EnumPropertyEditor13.EditingControlWidth = 110
        Me.EnumPropertyEditor13.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor13.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor13.Location = New System.Drawing.Point(14, 85)
        Me.EnumPropertyEditor13.Name = "EnumPropertyEditor13"
        Me.EnumPropertyEditor13.ObjectQuery = "GeneralOptions/Bits(3)"
        Me.EnumPropertyEditor13.PropertyName = "Date format:"
        Me.EnumPropertyEditor13.Size = New System.Drawing.Size(275, 25)
        Me.EnumPropertyEditor13.TabIndex = 66
        '
        'EnumPropertyEditor12
        '
        Me.EnumPropertyEditor12.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor12.AutoSizeEditingControl = False
        Me.EnumPropertyEditor12.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem209.AssociatedImage = Nothing
        CustomEnumItem209.CustomName = "24 h"
        CustomEnumItem209.MemberName = "24 h"
        CustomEnumItem209.NumericValue = 0.0R
        CustomEnumItem210.AssociatedImage = Nothing
        CustomEnumItem210.CustomName = "12 h (AM/PM)"
        CustomEnumItem210.MemberName = "12 h (AM/PM)"
        CustomEnumItem210.NumericValue = 1.0R
        Me.EnumPropertyEditor12.CustomEnumItems.Add(CustomEnumItem209)
        Me.EnumPropertyEditor12.CustomEnumItems.Add(CustomEnumItem210)
        Me.EnumPropertyEditor12.EditingControlWidth = 110
        Me.EnumPropertyEditor12.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor12.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor12.Location = New System.Drawing.Point(14, 55)
        Me.EnumPropertyEditor12.Name = "EnumPropertyEditor12"
        Me.EnumPropertyEditor12.ObjectQuery = "GeneralOptions/Bits(2)"
        Me.EnumPropertyEditor12.PropertyName = "Time format:"
        Me.EnumPropertyEditor12.Size = New System.Drawing.Size(275, 25)
        Me.EnumPropertyEditor12.TabIndex = 65
        '
        'EnumPropertyEditor11
        '
        Me.EnumPropertyEditor11.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor11.AutoSizeEditingControl = False
        Me.EnumPropertyEditor11.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem211.AssociatedImage = Nothing
        CustomEnumItem211.CustomName = "No Timeout"
        CustomEnumItem211.MemberName = "No Timeout"
        CustomEnumItem211.NumericValue = 0.0R
        CustomEnumItem212.AssociatedImage = Nothing
        CustomEnumItem212.CustomName = "3 seconds"
        CustomEnumItem212.MemberName = "3 seconds"
        CustomEnumItem212.NumericValue = 3.0R
        CustomEnumItem213.AssociatedImage = Nothing
        CustomEnumItem213.CustomName = "5 seconds"
        CustomEnumItem213.MemberName = "5 seconds"
        CustomEnumItem213.NumericValue = 5.0R
        CustomEnumItem214.AssociatedImage = Nothing
        CustomEnumItem214.CustomName = "10 seconds"
        CustomEnumItem214.MemberName = "10 seconds"
        CustomEnumItem214.NumericValue = 10.0R
        CustomEnumItem215.AssociatedImage = Nothing
        CustomEnumItem215.CustomName = "15 seconds"
        CustomEnumItem215.MemberName = "15 seconds"
        CustomEnumItem215.NumericValue = 15.0R
        CustomEnumItem216.AssociatedImage = Nothing
        CustomEnumItem216.CustomName = "20 seconds"
        CustomEnumItem216.MemberName = "20 seconds"
        CustomEnumItem216.NumericValue = 20.0R
        CustomEnumItem217.AssociatedImage = Nothing
        CustomEnumItem217.CustomName = "25 seconds"
        CustomEnumItem217.MemberName = "25 seconds"
        CustomEnumItem217.NumericValue = 25.0R
        CustomEnumItem218.AssociatedImage = Nothing
        CustomEnumItem218.CustomName = "30 seconds"
        CustomEnumItem218.MemberName = "30 seconds"
        CustomEnumItem218.NumericValue = 30.0R
        CustomEnumItem219.AssociatedImage = Nothing
        CustomEnumItem219.CustomName = "35 seconds"
        CustomEnumItem219.MemberName = "35 seconds"
        CustomEnumItem219.NumericValue = 35.0R
        CustomEnumItem220.AssociatedImage = Nothing
        CustomEnumItem220.CustomName = "40 seconds"
        CustomEnumItem220.MemberName = "40 seconds"
        CustomEnumItem220.NumericValue = 40.0R
        CustomEnumItem221.AssociatedImage = Nothing
        CustomEnumItem221.CustomName = "45 seconds"
        CustomEnumItem221.MemberName = "45 seconds"
        CustomEnumItem221.NumericValue = 45.0R
        CustomEnumItem222.AssociatedImage = Nothing
        CustomEnumItem222.CustomName = "50 seconds"
        CustomEnumItem222.MemberName = "50 seconds"
        CustomEnumItem222.NumericValue = 50.0R
        CustomEnumItem223.AssociatedImage = Nothing
        CustomEnumItem223.CustomName = "55 seconds"
        CustomEnumItem223.MemberName = "55 seconds"
        CustomEnumItem223.NumericValue = 55.0R
        CustomEnumItem224.AssociatedImage = Nothing
        CustomEnumItem224.CustomName = "60 seconds"
        CustomEnumItem224.MemberName = "60 seconds"
        CustomEnumItem224.NumericValue = 60.0R
        CustomEnumItem225.AssociatedImage = Nothing
        CustomEnumItem225.CustomName = "3 minutes"
        CustomEnumItem225.MemberName = "3 minutes"
        CustomEnumItem225.NumericValue = 180.0R
        CustomEnumItem226.AssociatedImage = Nothing
        CustomEnumItem226.CustomName = "5 minutes"
        CustomEnumItem226.MemberName = "5 minutes"
        CustomEnumItem226.NumericValue = 300.0R
        CustomEnumItem227.AssociatedImage = Nothing
        CustomEnumItem227.CustomName = "10 minutes"
        CustomEnumItem227.MemberName = "10 minutes"
        CustomEnumItem227.NumericValue = 600.0R
        CustomEnumItem228.AssociatedImage = Nothing
        CustomEnumItem228.CustomName = "15 minutes"
        CustomEnumItem228.MemberName = "15 minutes"
        CustomEnumItem228.NumericValue = 900.0R
        CustomEnumItem229.AssociatedImage = Nothing
        CustomEnumItem229.CustomName = "20 minutes"
        CustomEnumItem229.MemberName = "20 minutes"
        CustomEnumItem229.NumericValue = 1200.0R
        CustomEnumItem230.AssociatedImage = Nothing
        CustomEnumItem230.CustomName = "25 minutes"
        CustomEnumItem230.MemberName = "25 minutes"
        CustomEnumItem230.NumericValue = 1500.0R
        CustomEnumItem231.AssociatedImage = Nothing
        CustomEnumItem231.CustomName = "30 minutes"
        CustomEnumItem231.MemberName = "30 minutes"
        CustomEnumItem231.NumericValue = 1800.0R
        CustomEnumItem232.AssociatedImage = Nothing
        CustomEnumItem232.CustomName = "35 minutes"
        CustomEnumItem232.MemberName = "35 minutes"
        CustomEnumItem232.NumericValue = 2100.0R
        CustomEnumItem233.AssociatedImage = Nothing
        CustomEnumItem233.CustomName = "40 minutes"
        CustomEnumItem233.MemberName = "40 minutes"
        CustomEnumItem233.NumericValue = 2400.0R
        CustomEnumItem234.AssociatedImage = Nothing
        CustomEnumItem234.CustomName = "45 minutes"
        CustomEnumItem234.MemberName = "45 minutes"
        CustomEnumItem234.NumericValue = 2700.0R
        CustomEnumItem235.AssociatedImage = Nothing
        CustomEnumItem235.CustomName = "50 minutes"
        CustomEnumItem235.MemberName = "50 minutes"
        CustomEnumItem235.NumericValue = 3000.0R
        CustomEnumItem236.AssociatedImage = Nothing
        CustomEnumItem236.CustomName = "55 minutes"
        CustomEnumItem236.MemberName = "55 minutes"
        CustomEnumItem236.NumericValue = 3300.0R
        CustomEnumItem237.AssociatedImage = Nothing
        CustomEnumItem237.CustomName = "60 minutes"
        CustomEnumItem237.MemberName = "60 minutes"
        CustomEnumItem237.NumericValue = 3600.0R
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem211)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem212)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem213)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem214)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem215)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem216)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem217)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem218)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem219)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem220)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem221)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem222)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem223)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem224)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem225)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem226)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem227)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem228)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem229)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem230)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem231)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem232)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem233)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem234)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem235)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem236)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem237)
        Me.EnumPropertyEditor11.EditingControlWidth = 110
        Me.EnumPropertyEditor11.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor11.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor11.Location = New System.Drawing.Point(14, 171)
        Me.EnumPropertyEditor11.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor11.Name = "EnumPropertyEditor11"
        Me.EnumPropertyEditor11.ObjectQuery = "SceneTimeout"
        Me.EnumPropertyEditor11.PropertyName = "Default scene timeout:"
        Me.EnumPropertyEditor11.Size = New System.Drawing.Size(272, 25)
        Me.EnumPropertyEditor11.TabIndex = 64
        '
        'EnumPropertyEditor3
        '
        Me.EnumPropertyEditor3.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor3.AutoSizeEditingControl = False
        Me.EnumPropertyEditor3.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem238.AssociatedImage = Nothing
        CustomEnumItem238.CustomName = "Off"
        CustomEnumItem238.MemberName = "Off"
        CustomEnumItem238.NumericValue = 0.0R
        CustomEnumItem239.AssociatedImage = Nothing
        CustomEnumItem239.CustomName = "Low"
        CustomEnumItem239.MemberName = "Low"
        CustomEnumItem239.NumericValue = 1.0R
        CustomEnumItem240.AssociatedImage = Nothing
        CustomEnumItem240.CustomName = "High"
        CustomEnumItem240.MemberName = "High"
        CustomEnumItem240.NumericValue = 2.0R
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem238)
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem239)
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem240)
        Me.EnumPropertyEditor3.EditingControlWidth = 110
        Me.EnumPropertyEditor3.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor3.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor3.Location = New System.Drawing.Point(14, 143)
        Me.EnumPropertyEditor3.Name = "EnumPropertyEditor3"
        Me.EnumPropertyEditor3.ObjectQuery = "GeneralOptions/Bits(0)"
        Me.EnumPropertyEditor3.PropertyName = "Inactivity backlight:"
        Me.EnumPropertyEditor3.Size = New System.Drawing.Size(276, 25)
        Me.EnumPropertyEditor3.TabIndex = 59
        '
        'EnumPropertyEditor2
        '
        Me.EnumPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor2.AutoSizeEditingControl = False
        Me.EnumPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem241.AssociatedImage = Nothing
        CustomEnumItem241.CustomName = "Off"
        CustomEnumItem241.MemberName = "Off"
        CustomEnumItem241.NumericValue = 0.0R
        CustomEnumItem242.AssociatedImage = Nothing
        CustomEnumItem242.CustomName = "Low"
        CustomEnumItem242.MemberName = "Low"
        CustomEnumItem242.NumericValue = 1.0R
        CustomEnumItem243.AssociatedImage = Nothing
        CustomEnumItem243.CustomName = "High"
        CustomEnumItem243.MemberName = "High"
        CustomEnumItem243.NumericValue = 2.0R
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem241)
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem242)
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem243)
        Me.EnumPropertyEditor2.EditingControlWidth = 110
        Me.EnumPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor2.Location = New System.Drawing.Point(14, 115)
        Me.EnumPropertyEditor2.Name = "EnumPropertyEditor2"
        Me.EnumPropertyEditor2.ObjectQuery = "GeneralOptions/Bits(1)"
        Me.EnumPropertyEditor2.PropertyName = "Activity backlight:"
        Me.EnumPropertyEditor2.Size = New System.Drawing.Size(272, 25)
        Me.EnumPropertyEditor2.TabIndex = 58
        '
        'epeDefaultDatetimeDisplay
        '
        Me.epeDefaultDatetimeDisplay.AutoResizePropertyNameInContainer = True
        Me.epeDefaultDatetimeDisplay.AutoSizeEditingControl = False
        Me.epeDefaultDatetimeDisplay.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeDefaultDatetimeDisplay.EditingControlWidth = 110
        Me.epeDefaultDatetimeDisplay.EditionBackColor = System.Drawing.Color.Empty
        Me.epeDefaultDatetimeDisplay.EditionForeColor = System.Drawing.Color.Empty
        Me.epeDefaultDatetimeDisplay.Location = New System.Drawing.Point(14, 26)
        Me.epeDefaultDatetimeDisplay.Name = "epeDefaultDatetimeDisplay"
        Me.epeDefaultDatetimeDisplay.ObjectQuery = "DatetimeFormat"
        Me.epeDefaultDatetimeDisplay.PropertyName = "Default datetime display:"
        Me.epeDefaultDatetimeDisplay.Size = New System.Drawing.Size(275, 25)
        Me.epeDefaultDatetimeDisplay.TabIndex = 56
        '
        'utabAllRegisters
        '
        Me.utabAllRegisters.Controls.Add(Me.gbAllRegisters)
        Me.utabAllRegisters.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabAllRegisters.Name = "utabAllRegisters"
        Me.utabAllRegisters.Size = New System.Drawing.Size(556, 466)
        '
        'gbAllRegisters
        '
        Me.gbAllRegisters.Controls.Add(Me.dgvAllRegisters)
        Me.gbAllRegisters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllRegisters.Location = New System.Drawing.Point(0, 0)
        Me.gbAllRegisters.Name = "gbAllRegisters"
        Me.gbAllRegisters.Size = New System.Drawing.Size(556, 466)
        Me.gbAllRegisters.TabIndex = 19
        Me.gbAllRegisters.TabStop = False
        '
        'dgvAllRegisters
        '
        Me.dgvAllRegisters.AllowUserToAddRows = False
        Me.dgvAllRegisters.AllowUserToDeleteRows = False
        Me.dgvAllRegisters.AllowUserToResizeRows = False
        Me.dgvAllRegisters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAllRegisters.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvAllRegisters.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvAllRegisters.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvAllRegisters.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAllRegisters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Index, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        Me.dgvAllRegisters.GridColor = System.Drawing.Color.LightGray
        Me.dgvAllRegisters.Location = New System.Drawing.Point(14, 33)
        Me.dgvAllRegisters.MultiSelect = False
        Me.dgvAllRegisters.Name = "dgvAllRegisters"
        Me.dgvAllRegisters.ReadOnly = True
        Me.dgvAllRegisters.RowHeadersVisible = False
        Me.dgvAllRegisters.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvAllRegisters.Size = New System.Drawing.Size(530, 417)
        Me.dgvAllRegisters.TabIndex = 45
        '
        'Index
        '
        Me.Index.FillWeight = 45.68528!
        Me.Index.HeaderText = "Number"
        Me.Index.Name = "Index"
        Me.Index.ReadOnly = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.FillWeight = 116.5913!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.FillWeight = 137.7234!
        Me.DataGridViewTextBoxColumn2.HeaderText = "Linked to LonWorks object"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'utabAllConditions
        '
        Me.utabAllConditions.Controls.Add(Me.gbAllConditions)
        Me.utabAllConditions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabAllConditions.Name = "utabAllConditions"
        Me.utabAllConditions.Size = New System.Drawing.Size(556, 466)
        '
        'gbAllConditions
        '
        Me.gbAllConditions.Controls.Add(Me.dgvAllConditions)
        Me.gbAllConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllConditions.Location = New System.Drawing.Point(0, 0)
        Me.gbAllConditions.Name = "gbAllConditions"
        Me.gbAllConditions.Size = New System.Drawing.Size(556, 466)
        Me.gbAllConditions.TabIndex = 20
        Me.gbAllConditions.TabStop = False
        '
        'dgvAllConditions
        '
        Me.dgvAllConditions.AllowUserToAddRows = False
        Me.dgvAllConditions.AllowUserToDeleteRows = False
        Me.dgvAllConditions.AllowUserToResizeRows = False
        Me.dgvAllConditions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAllConditions.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvAllConditions.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvAllConditions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvAllConditions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAllConditions.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4})
        Me.dgvAllConditions.GridColor = System.Drawing.Color.LightGray
        Me.dgvAllConditions.Location = New System.Drawing.Point(14, 33)
        Me.dgvAllConditions.MultiSelect = False
        Me.dgvAllConditions.Name = "dgvAllConditions"
        Me.dgvAllConditions.ReadOnly = True
        Me.dgvAllConditions.RowHeadersVisible = False
        Me.dgvAllConditions.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvAllConditions.Size = New System.Drawing.Size(530, 417)
        Me.dgvAllConditions.TabIndex = 45
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.FillWeight = 24.71217!
        Me.DataGridViewTextBoxColumn3.HeaderText = "Number"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.FillWeight = 137.5644!
        Me.DataGridViewTextBoxColumn4.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        '
        'utabAllEnumerations
        '
        Me.utabAllEnumerations.Controls.Add(Me.gbAllEnumerations)
        Me.utabAllEnumerations.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabAllEnumerations.Name = "utabAllEnumerations"
        Me.utabAllEnumerations.Size = New System.Drawing.Size(556, 466)
        '
        'gbAllEnumerations
        '
        Me.gbAllEnumerations.Controls.Add(Me.dgvAllEnumerations)
        Me.gbAllEnumerations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllEnumerations.Location = New System.Drawing.Point(0, 0)
        Me.gbAllEnumerations.Name = "gbAllEnumerations"
        Me.gbAllEnumerations.Size = New System.Drawing.Size(556, 466)
        Me.gbAllEnumerations.TabIndex = 21
        Me.gbAllEnumerations.TabStop = False
        '
        'dgvAllEnumerations
        '
        Me.dgvAllEnumerations.AllowUserToAddRows = False
        Me.dgvAllEnumerations.AllowUserToDeleteRows = False
        Me.dgvAllEnumerations.AllowUserToResizeRows = False
        Me.dgvAllEnumerations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAllEnumerations.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvAllEnumerations.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvAllEnumerations.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvAllEnumerations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAllEnumerations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn6, Me.Entries, Me.Column1})
        Me.dgvAllEnumerations.GridColor = System.Drawing.Color.LightGray
        Me.dgvAllEnumerations.Location = New System.Drawing.Point(14, 33)
        Me.dgvAllEnumerations.MultiSelect = False
        Me.dgvAllEnumerations.Name = "dgvAllEnumerations"
        Me.dgvAllEnumerations.ReadOnly = True
        Me.dgvAllEnumerations.RowHeadersVisible = False
        Me.dgvAllEnumerations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvAllEnumerations.Size = New System.Drawing.Size(530, 417)
        Me.dgvAllEnumerations.TabIndex = 45
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.FillWeight = 107.6288!
        Me.DataGridViewTextBoxColumn6.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        '
        'Entries
        '
        Me.Entries.FillWeight = 51.40574!
        Me.Entries.HeaderText = "Entries"
        Me.Entries.Name = "Entries"
        Me.Entries.ReadOnly = True
        '
        'Column1
        '
        Me.Column1.FillWeight = 178.5299!
        Me.Column1.HeaderText = "Linked to values"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'utabAllScenes
        '
        Me.utabAllScenes.Controls.Add(Me.gbAllScenes)
        Me.utabAllScenes.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabAllScenes.Name = "utabAllScenes"
        Me.utabAllScenes.Size = New System.Drawing.Size(556, 466)
        '
        'gbAllScenes
        '
        Me.gbAllScenes.Controls.Add(Me.dgvAllScenes)
        Me.gbAllScenes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllScenes.Location = New System.Drawing.Point(0, 0)
        Me.gbAllScenes.Name = "gbAllScenes"
        Me.gbAllScenes.Size = New System.Drawing.Size(556, 466)
        Me.gbAllScenes.TabIndex = 19
        Me.gbAllScenes.TabStop = False
        '
        'dgvAllScenes
        '
        Me.dgvAllScenes.AllowUserToAddRows = False
        Me.dgvAllScenes.AllowUserToDeleteRows = False
        Me.dgvAllScenes.AllowUserToResizeRows = False
        Me.dgvAllScenes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAllScenes.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvAllScenes.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvAllScenes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvAllScenes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAllScenes.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn7})
        Me.dgvAllScenes.GridColor = System.Drawing.Color.LightGray
        Me.dgvAllScenes.Location = New System.Drawing.Point(14, 33)
        Me.dgvAllScenes.MultiSelect = False
        Me.dgvAllScenes.Name = "dgvAllScenes"
        Me.dgvAllScenes.ReadOnly = True
        Me.dgvAllScenes.RowHeadersVisible = False
        Me.dgvAllScenes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvAllScenes.Size = New System.Drawing.Size(530, 417)
        Me.dgvAllScenes.TabIndex = 45
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.FillWeight = 76.14214!
        Me.DataGridViewTextBoxColumn5.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn7.FillWeight = 123.8579!
        Me.DataGridViewTextBoxColumn7.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        '
        'uTabInputProps
        '
        Me.uTabInputProps.Controls.Add(Me.ogbInputProps)
        Me.uTabInputProps.Location = New System.Drawing.Point(-10000, -10000)
        Me.uTabInputProps.Name = "uTabInputProps"
        Me.uTabInputProps.Size = New System.Drawing.Size(556, 466)
        '
        'ogbInputProps
        '
        Me.ogbInputProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbInputProps.Controls.Add(Me.tpeInputName)
        Me.ogbInputProps.InheritObject = False
        Me.ogbInputProps.Location = New System.Drawing.Point(0, 0)
        Me.ogbInputProps.Name = "ogbInputProps"
        Me.ogbInputProps.Size = New System.Drawing.Size(556, 70)
        Me.ogbInputProps.TabIndex = 19
        Me.ogbInputProps.TabStop = False
        Me.ogbInputProps.Text = "Properties"
        '
        'tpeInputName
        '
        Me.tpeInputName.AutoResizePropertyNameInContainer = True
        Me.tpeInputName.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.tpeInputName.EditingControlWidth = 180
        Me.tpeInputName.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeInputName.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeInputName.Location = New System.Drawing.Point(14, 26)
        Me.tpeInputName.MaxLength = 32
        Me.tpeInputName.Name = "tpeInputName"
        Me.tpeInputName.PropertyName = "Input name:"
        Me.tpeInputName.Size = New System.Drawing.Size(407, 23)
        Me.tpeInputName.TabIndex = 0
        '
        'utwMenu
        '
        Me.utwMenu.AllowDrop = True
        Appearance1.FontData.Name = "Tahoma"
        Me.utwMenu.Appearance = Appearance1
        Me.utmMain.SetContextMenuUltra(Me.utwMenu, "TreePopup")

    End Sub

End Class
End Namespace
