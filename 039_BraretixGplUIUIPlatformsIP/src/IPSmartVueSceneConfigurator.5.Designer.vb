Imports System.ComponentModel
Imports Braretix.Win.Controls
Imports Infragistics.Win.UltraWinTabControl

Imports Braretix.Network.Win

Partial Public Class IPSmartVueSceneConfigurator
    Inherits ScalableUserControl


    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ogbEnumRegister.TabStop = False
        Me.ogbEnumRegister.Text = "Enumeration Value"
        Me.FlowLayoutPanel1.Controls.Add(Me.epeEnum)
        Me.FlowLayoutPanel1.Controls.Add(Me.epeEnumRegisterDefault)
        Me.FlowLayoutPanel1.Controls.Add(Me.epeEnumRegisterBacnetObj)
        Me.FlowLayoutPanel1.Controls.Add(Me.npeEnumRegisterWritePriority)
        Me.FlowLayoutPanel1.Controls.Add(Me.epeUnitRegisterSelection)
        Me.FlowLayoutPanel1.Controls.Add(Me.npeIconStartBase)
        Me.FlowLayoutPanel1.Controls.Add(Me.dgvIconMembers)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(14, 23)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(506, 435)
        Me.FlowLayoutPanel1.TabIndex = 62
        '
        'epeEnum
        '
        Me.epeEnum.AutoResizePropertyNameInContainer = True
        Me.epeEnum.AutoSizeEditingControl = False
        Me.epeEnum.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeEnum.EditingControlWidth = 200
        Me.epeEnum.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEnum.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEnum.Location = New System.Drawing.Point(0, 3)
        Me.epeEnum.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.epeEnum.Name = "epeEnum"
        Me.epeEnum.ObjectQuery = "EnumerationValue"
        Me.epeEnum.PropertyName = "Enumeration:"
        Me.epeEnum.Size = New System.Drawing.Size(405, 25)
        Me.epeEnum.TabIndex = 55
        '
        'epeEnumRegisterDefault
        '
        Me.epeEnumRegisterDefault.AutoResizePropertyNameInContainer = True
        Me.epeEnumRegisterDefault.AutoSizeEditingControl = False
        Me.epeEnumRegisterDefault.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeEnumRegisterDefault.EditingControlWidth = 200
        Me.epeEnumRegisterDefault.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEnumRegisterDefault.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEnumRegisterDefault.Location = New System.Drawing.Point(0, 31)
        Me.epeEnumRegisterDefault.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.epeEnumRegisterDefault.Name = "epeEnumRegisterDefault"
        Me.epeEnumRegisterDefault.ObjectQuery = "DefaultValue"
        Me.epeEnumRegisterDefault.PropertyName = "Default value:"
        Me.epeEnumRegisterDefault.Size = New System.Drawing.Size(405, 25)
        Me.epeEnumRegisterDefault.TabIndex = 58
        '
        'epeEnumRegisterBacnetObj
        '
        Me.epeEnumRegisterBacnetObj.AutoResizePropertyNameInContainer = True
        Me.epeEnumRegisterBacnetObj.AutoSizeEditingControl = False
        Me.epeEnumRegisterBacnetObj.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeEnumRegisterBacnetObj.EditingControlWidth = 200
        Me.epeEnumRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEnumRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEnumRegisterBacnetObj.InheritObject = False
        Me.epeEnumRegisterBacnetObj.Location = New System.Drawing.Point(0, 59)
        Me.epeEnumRegisterBacnetObj.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.epeEnumRegisterBacnetObj.Name = "epeEnumRegisterBacnetObj"
        Me.epeEnumRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
        Me.epeEnumRegisterBacnetObj.PropertyName = "Link to BACnet object:"
        Me.epeEnumRegisterBacnetObj.Size = New System.Drawing.Size(405, 25)
        Me.epeEnumRegisterBacnetObj.TabIndex = 59
        '
        'npeEnumRegisterWritePriority
        '
        Me.npeEnumRegisterWritePriority.AutoResizePropertyNameInContainer = True
        Me.npeEnumRegisterWritePriority.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.npeEnumRegisterWritePriority.EditingControlWidth = 60
        Me.npeEnumRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
        Me.npeEnumRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
        Me.npeEnumRegisterWritePriority.InheritObject = False
        Me.npeEnumRegisterWritePriority.Location = New System.Drawing.Point(0, 87)
        Me.npeEnumRegisterWritePriority.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.npeEnumRegisterWritePriority.MaximumValue = 16.0R
        Me.npeEnumRegisterWritePriority.MinimumValue = 1.0R
        Me.npeEnumRegisterWritePriority.Name = "npeEnumRegisterWritePriority"
        Me.npeEnumRegisterWritePriority.NumericFormat = "0"
        Me.npeEnumRegisterWritePriority.ObjectQuery = "WritePriority"
        Me.npeEnumRegisterWritePriority.PropertyName = "Write priority:"
        Me.npeEnumRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
        Me.npeEnumRegisterWritePriority.TabIndex = 60
        Me.npeEnumRegisterWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'epeUnitRegisterSelection
        '
        Me.epeUnitRegisterSelection.AutoResizePropertyNameInContainer = True
        Me.epeUnitRegisterSelection.AutoSizeEditingControl = False
        Me.epeUnitRegisterSelection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Dim CustomEnumItem17 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem18 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem19 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem20 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem21 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem17.AssociatedImage = Nothing
        CustomEnumItem17.CustomName = "Temperature Units"
        CustomEnumItem17.MemberName = "Temperature Units"
        CustomEnumItem17.NumericValue = 1.0R
        CustomEnumItem18.AssociatedImage = Nothing
        CustomEnumItem18.CustomName = "Delta Temperature Units"
        CustomEnumItem18.MemberName = "Delta Temperature Units"
        CustomEnumItem18.NumericValue = 3.0R
        CustomEnumItem19.AssociatedImage = Nothing
        CustomEnumItem19.CustomName = "Pressure Units"
        CustomEnumItem19.MemberName = "Pressure Units"
        CustomEnumItem19.NumericValue = 5.0R
        CustomEnumItem20.AssociatedImage = Nothing
        CustomEnumItem20.CustomName = "Flow Units"
        CustomEnumItem20.MemberName = "Flow Units"
        CustomEnumItem20.NumericValue = 7.0R
        CustomEnumItem21.AssociatedImage = Nothing
        CustomEnumItem21.CustomName = "Length Units"
        CustomEnumItem21.MemberName = "Length Units"
        CustomEnumItem21.NumericValue = 13.0R
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem17)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem18)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem19)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem20)
        Me.epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem21)
        Me.epeUnitRegisterSelection.EditingControlWidth = 200
        Me.epeUnitRegisterSelection.EditionBackColor = System.Drawing.Color.Empty
        Me.epeUnitRegisterSelection.EditionForeColor = System.Drawing.Color.Empty
        Me.epeUnitRegisterSelection.Location = New System.Drawing.Point(0, 115)
        Me.epeUnitRegisterSelection.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.epeUnitRegisterSelection.Name = "epeUnitRegisterSelection"
        Me.epeUnitRegisterSelection.ObjectQuery = "Offset"
        Me.epeUnitRegisterSelection.PropertyName = "Unit type:"
        Me.epeUnitRegisterSelection.Size = New System.Drawing.Size(405, 25)
        Me.epeUnitRegisterSelection.TabIndex = 62
        '
        'npeIconStartBase
        '
        Me.npeIconStartBase.AutoResizePropertyNameInContainer = True
        Me.npeIconStartBase.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.npeIconStartBase.EditingControlWidth = 60
        Me.npeIconStartBase.EditionBackColor = System.Drawing.Color.Empty
        Me.npeIconStartBase.EditionForeColor = System.Drawing.Color.Empty
        Me.npeIconStartBase.Location = New System.Drawing.Point(0, 142)
        Me.npeIconStartBase.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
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
        Me.dgvIconMembers.Location = New System.Drawing.Point(2, 180)
        Me.dgvIconMembers.Margin = New System.Windows.Forms.Padding(2, 10, 3, 3)
        Me.dgvIconMembers.MultiSelect = False
        Me.dgvIconMembers.Name = "dgvIconMembers"
        Me.dgvIconMembers.ReadOnly = True
        Me.dgvIconMembers.RowHeadersVisible = False
        Me.dgvIconMembers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvIconMembers.Size = New System.Drawing.Size(501, 329)
        Me.dgvIconMembers.TabIndex = 63
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle25.ForeColor = System.Drawing.SystemColors.GrayText
        Me.DataGridViewTextBoxColumn8.DefaultCellStyle = DataGridViewCellStyle25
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
        DataGridViewCellStyle26.ForeColor = System.Drawing.SystemColors.GrayText
        Me.DataGridViewTextBoxColumn9.DefaultCellStyle = DataGridViewCellStyle26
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
        Me.utabDelayRegister.Size = New System.Drawing.Size(559, 464)
        '
        'ogbDelayRegister
        '
        Me.ogbDelayRegister.Controls.Add(Me.epeDelayRegisterBacnetObj)
        Me.ogbDelayRegister.Controls.Add(Me.npeDelayRegisterWritePriority)
        Me.ogbDelayRegister.Controls.Add(Me.NumericPropertyEditor16)
        Me.ogbDelayRegister.Controls.Add(Me.bpeDisplay)
        Me.ogbDelayRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbDelayRegister.InheritObject = False
        Me.ogbDelayRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbDelayRegister.Name = "ogbDelayRegister"
        Me.ogbDelayRegister.Size = New System.Drawing.Size(559, 464)
        Me.ogbDelayRegister.TabIndex = 1
        Me.ogbDelayRegister.TabStop = False
        Me.ogbDelayRegister.Text = "Delay Value"
        '
        'epeDelayRegisterBacnetObj
        '
        Me.epeDelayRegisterBacnetObj.AutoResizePropertyNameInContainer = True
        Me.epeDelayRegisterBacnetObj.AutoSizeEditingControl = False
        Me.epeDelayRegisterBacnetObj.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeDelayRegisterBacnetObj.EditingControlWidth = 200
        Me.epeDelayRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
        Me.epeDelayRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
        Me.epeDelayRegisterBacnetObj.InheritObject = False
        Me.epeDelayRegisterBacnetObj.Location = New System.Drawing.Point(14, 82)
        Me.epeDelayRegisterBacnetObj.Name = "epeDelayRegisterBacnetObj"
        Me.epeDelayRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
        Me.epeDelayRegisterBacnetObj.PropertyName = "Link to BACnet object:"
        Me.epeDelayRegisterBacnetObj.Size = New System.Drawing.Size(394, 25)
        Me.epeDelayRegisterBacnetObj.TabIndex = 62
        '
        'npeDelayRegisterWritePriority
        '
        Me.npeDelayRegisterWritePriority.AutoResizePropertyNameInContainer = True
        Me.npeDelayRegisterWritePriority.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.npeDelayRegisterWritePriority.EditingControlWidth = 60
        Me.npeDelayRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
        Me.npeDelayRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
        Me.npeDelayRegisterWritePriority.InheritObject = False
        Me.npeDelayRegisterWritePriority.Location = New System.Drawing.Point(14, 110)
        Me.npeDelayRegisterWritePriority.MaximumValue = 16.0R
        Me.npeDelayRegisterWritePriority.MinimumValue = 1.0R
        Me.npeDelayRegisterWritePriority.Name = "npeDelayRegisterWritePriority"
        Me.npeDelayRegisterWritePriority.NumericFormat = "0"
        Me.npeDelayRegisterWritePriority.ObjectQuery = "WritePriority"
        Me.npeDelayRegisterWritePriority.PropertyName = "Write priority:"
        Me.npeDelayRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
        Me.npeDelayRegisterWritePriority.TabIndex = 61
        Me.npeDelayRegisterWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'NumericPropertyEditor16
        '
        Me.NumericPropertyEditor16.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor16.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.bpeDisplay.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.bpeDisplay.BitMask = CType(0, Long)
        Me.bpeDisplay.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.Checkbox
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
        Me.utabValidityRegister.Size = New System.Drawing.Size(559, 464)
        '
        'ogbValidityRegister
        '
        Me.ogbValidityRegister.Controls.Add(Me.npeValidityRegisterWritePriority)
        Me.ogbValidityRegister.Controls.Add(Me.epeValidityRegisterBacnetObj)
        Me.ogbValidityRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbValidityRegister.InheritObject = False
        Me.ogbValidityRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbValidityRegister.Name = "ogbValidityRegister"
        Me.ogbValidityRegister.Size = New System.Drawing.Size(559, 464)
        Me.ogbValidityRegister.TabIndex = 1
        Me.ogbValidityRegister.TabStop = False
        Me.ogbValidityRegister.Text = "Enumeration Validity Value"
        '
        'npeValidityRegisterWritePriority
        '
        Me.npeValidityRegisterWritePriority.AutoResizePropertyNameInContainer = True
        Me.npeValidityRegisterWritePriority.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.npeValidityRegisterWritePriority.EditingControlWidth = 60
        Me.npeValidityRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
        Me.npeValidityRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
        Me.npeValidityRegisterWritePriority.InheritObject = False
        Me.npeValidityRegisterWritePriority.Location = New System.Drawing.Point(14, 55)
        Me.npeValidityRegisterWritePriority.MaximumValue = 16.0R
        Me.npeValidityRegisterWritePriority.MinimumValue = 1.0R
        Me.npeValidityRegisterWritePriority.Name = "npeValidityRegisterWritePriority"
        Me.npeValidityRegisterWritePriority.NumericFormat = "0"
        Me.npeValidityRegisterWritePriority.ObjectQuery = "WritePriority"
        Me.npeValidityRegisterWritePriority.PropertyName = "Write priority:"
        Me.npeValidityRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
        Me.npeValidityRegisterWritePriority.TabIndex = 61
        Me.npeValidityRegisterWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'epeValidityRegisterBacnetObj
        '
        Me.epeValidityRegisterBacnetObj.AutoResizePropertyNameInContainer = True
        Me.epeValidityRegisterBacnetObj.AutoSizeEditingControl = False
        Me.epeValidityRegisterBacnetObj.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeValidityRegisterBacnetObj.EditingControlWidth = 200
        Me.epeValidityRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
        Me.epeValidityRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
        Me.epeValidityRegisterBacnetObj.InheritObject = False
        Me.epeValidityRegisterBacnetObj.Location = New System.Drawing.Point(14, 26)
        Me.epeValidityRegisterBacnetObj.Name = "epeValidityRegisterBacnetObj"
        Me.epeValidityRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
        Me.epeValidityRegisterBacnetObj.PropertyName = "Link to BACnet object:"
        Me.epeValidityRegisterBacnetObj.Size = New System.Drawing.Size(375, 25)
        Me.epeValidityRegisterBacnetObj.TabIndex = 0
        '
        'utabGeneralOptions
        '
        Me.utabGeneralOptions.Controls.Add(Me.ogbGeneralOptions)
        Me.utabGeneralOptions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabGeneralOptions.Name = "utabGeneralOptions"
        Me.utabGeneralOptions.Size = New System.Drawing.Size(559, 464)
        '
        'ogbGeneralOptions
        '
        Me.ogbGeneralOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor12)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor1)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor11)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor3)
        Me.ogbGeneralOptions.Controls.Add(Me.EnumPropertyEditor2)
        Me.ogbGeneralOptions.Controls.Add(Me.epeDefaultDatetimeDisplay)
        Me.ogbGeneralOptions.InheritObject = False
        Me.ogbGeneralOptions.Location = New System.Drawing.Point(0, 0)
        Me.ogbGeneralOptions.Name = "ogbGeneralOptions"
        Me.ogbGeneralOptions.Size = New System.Drawing.Size(559, 214)
        Me.ogbGeneralOptions.TabIndex = 19
        Me.ogbGeneralOptions.TabStop = False
        Me.ogbGeneralOptions.Text = "Global Options"
        '
        'EnumPropertyEditor12
        '
        Me.EnumPropertyEditor12.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor12.AutoSizeEditingControl = False
        Me.EnumPropertyEditor12.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Dim CustomEnumItem22 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem23 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem22.AssociatedImage = Nothing
        CustomEnumItem22.CustomName = "Day and Month"
        CustomEnumItem22.MemberName = "Day and Month"
        CustomEnumItem22.NumericValue = 0.0R
        CustomEnumItem23.AssociatedImage = Nothing
        CustomEnumItem23.CustomName = "Month and Day"
        CustomEnumItem23.MemberName = "Month and Day"
        CustomEnumItem23.NumericValue = 1.0R
        Me.EnumPropertyEditor12.CustomEnumItems.Add(CustomEnumItem22)
        Me.EnumPropertyEditor12.CustomEnumItems.Add(CustomEnumItem23)
        Me.EnumPropertyEditor12.EditingControlWidth = 110
        Me.EnumPropertyEditor12.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor12.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor12.Location = New System.Drawing.Point(14, 85)
        Me.EnumPropertyEditor12.Name = "EnumPropertyEditor12"
        Me.EnumPropertyEditor12.ObjectQuery = "DateFormat"
        Me.EnumPropertyEditor12.PropertyName = "Date format:"
        Me.EnumPropertyEditor12.Size = New System.Drawing.Size(275, 25)
        Me.EnumPropertyEditor12.TabIndex = 68
        '
        'EnumPropertyEditor1
        '
        Me.EnumPropertyEditor1.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor1.AutoSizeEditingControl = False
        Me.EnumPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Dim CustomEnumItem24 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem25 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem24.AssociatedImage = Nothing
        CustomEnumItem24.CustomName = "24 h"
        CustomEnumItem24.MemberName = "24 h"
        CustomEnumItem24.NumericValue = 0.0R
        CustomEnumItem25.AssociatedImage = Nothing
        CustomEnumItem25.CustomName = "12 h (AM/PM)"
        CustomEnumItem25.MemberName = "12 h (AM/PM)"
        CustomEnumItem25.NumericValue = 1.0R
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem24)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem25)
        Me.EnumPropertyEditor1.EditingControlWidth = 110
        Me.EnumPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor1.Location = New System.Drawing.Point(14, 55)
        Me.EnumPropertyEditor1.Name = "EnumPropertyEditor1"
        Me.EnumPropertyEditor1.ObjectQuery = "TimeFormat"
        Me.EnumPropertyEditor1.PropertyName = "Time format:"
        Me.EnumPropertyEditor1.Size = New System.Drawing.Size(275, 25)
        Me.EnumPropertyEditor1.TabIndex = 67
        '
        'EnumPropertyEditor11
        '
        Me.EnumPropertyEditor11.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor11.AutoSizeEditingControl = False
        Me.EnumPropertyEditor11.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Dim CustomEnumItem26 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem27 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem28 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem29 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem30 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem31 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem32 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem33 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem34 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem35 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem36 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem37 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem38 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem39 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem40 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem41 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem42 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem43 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem44 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem45 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem46 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem47 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem48 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem49 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem50 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem51 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem52 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem26.AssociatedImage = Nothing
        CustomEnumItem26.CustomName = "No Timeout"
        CustomEnumItem26.MemberName = "No Timeout"
        CustomEnumItem26.NumericValue = 0.0R
        CustomEnumItem27.AssociatedImage = Nothing
        CustomEnumItem27.CustomName = "3 seconds"
        CustomEnumItem27.MemberName = "3 seconds"
        CustomEnumItem27.NumericValue = 3.0R
        CustomEnumItem28.AssociatedImage = Nothing
        CustomEnumItem28.CustomName = "5 seconds"
        CustomEnumItem28.MemberName = "5 seconds"
        CustomEnumItem28.NumericValue = 5.0R
        CustomEnumItem29.AssociatedImage = Nothing
        CustomEnumItem29.CustomName = "10 seconds"
        CustomEnumItem29.MemberName = "10 seconds"
        CustomEnumItem29.NumericValue = 10.0R
        CustomEnumItem30.AssociatedImage = Nothing
        CustomEnumItem30.CustomName = "15 seconds"
        CustomEnumItem30.MemberName = "15 seconds"
        CustomEnumItem30.NumericValue = 15.0R
        CustomEnumItem31.AssociatedImage = Nothing
        CustomEnumItem31.CustomName = "20 seconds"
        CustomEnumItem31.MemberName = "20 seconds"
        CustomEnumItem31.NumericValue = 20.0R
        CustomEnumItem32.AssociatedImage = Nothing
        CustomEnumItem32.CustomName = "25 seconds"
        CustomEnumItem32.MemberName = "25 seconds"
        CustomEnumItem32.NumericValue = 25.0R
        CustomEnumItem33.AssociatedImage = Nothing
        CustomEnumItem33.CustomName = "30 seconds"
        CustomEnumItem33.MemberName = "30 seconds"
        CustomEnumItem33.NumericValue = 30.0R
        CustomEnumItem34.AssociatedImage = Nothing
        CustomEnumItem34.CustomName = "35 seconds"
        CustomEnumItem34.MemberName = "35 seconds"
        CustomEnumItem34.NumericValue = 35.0R
        CustomEnumItem35.AssociatedImage = Nothing
        CustomEnumItem35.CustomName = "40 seconds"
        CustomEnumItem35.MemberName = "40 seconds"
        CustomEnumItem35.NumericValue = 40.0R
        CustomEnumItem36.AssociatedImage = Nothing
        CustomEnumItem36.CustomName = "45 seconds"
        CustomEnumItem36.MemberName = "45 seconds"
        CustomEnumItem36.NumericValue = 45.0R
        CustomEnumItem37.AssociatedImage = Nothing
        CustomEnumItem37.CustomName = "50 seconds"
        CustomEnumItem37.MemberName = "50 seconds"
        CustomEnumItem37.NumericValue = 50.0R
        CustomEnumItem38.AssociatedImage = Nothing
        CustomEnumItem38.CustomName = "55 seconds"
        CustomEnumItem38.MemberName = "55 seconds"
        CustomEnumItem38.NumericValue = 55.0R
        CustomEnumItem39.AssociatedImage = Nothing
        CustomEnumItem39.CustomName = "60 seconds"
        CustomEnumItem39.MemberName = "60 seconds"
        CustomEnumItem39.NumericValue = 60.0R
        CustomEnumItem40.AssociatedImage = Nothing
        CustomEnumItem40.CustomName = "3 minutes"
        CustomEnumItem40.MemberName = "3 minutes"
        CustomEnumItem40.NumericValue = 180.0R
        CustomEnumItem41.AssociatedImage = Nothing
        CustomEnumItem41.CustomName = "5 minutes"
        CustomEnumItem41.MemberName = "5 minutes"
        CustomEnumItem41.NumericValue = 300.0R
        CustomEnumItem42.AssociatedImage = Nothing
        CustomEnumItem42.CustomName = "10 minutes"
        CustomEnumItem42.MemberName = "10 minutes"
        CustomEnumItem42.NumericValue = 600.0R
        CustomEnumItem43.AssociatedImage = Nothing
        CustomEnumItem43.CustomName = "15 minutes"
        CustomEnumItem43.MemberName = "15 minutes"
        CustomEnumItem43.NumericValue = 900.0R
        CustomEnumItem44.AssociatedImage = Nothing
        CustomEnumItem44.CustomName = "20 minutes"
        CustomEnumItem44.MemberName = "20 minutes"
        CustomEnumItem44.NumericValue = 1200.0R
        CustomEnumItem45.AssociatedImage = Nothing
        CustomEnumItem45.CustomName = "25 minutes"
        CustomEnumItem45.MemberName = "25 minutes"
        CustomEnumItem45.NumericValue = 1500.0R
        CustomEnumItem46.AssociatedImage = Nothing
        CustomEnumItem46.CustomName = "30 minutes"
        CustomEnumItem46.MemberName = "30 minutes"
        CustomEnumItem46.NumericValue = 1800.0R
        CustomEnumItem47.AssociatedImage = Nothing
        CustomEnumItem47.CustomName = "35 minutes"
        CustomEnumItem47.MemberName = "35 minutes"
        CustomEnumItem47.NumericValue = 2100.0R
        CustomEnumItem48.AssociatedImage = Nothing
        CustomEnumItem48.CustomName = "40 minutes"
        CustomEnumItem48.MemberName = "40 minutes"
        CustomEnumItem48.NumericValue = 2400.0R
        CustomEnumItem49.AssociatedImage = Nothing
        CustomEnumItem49.CustomName = "45 minutes"
        CustomEnumItem49.MemberName = "45 minutes"
        CustomEnumItem49.NumericValue = 2700.0R
        CustomEnumItem50.AssociatedImage = Nothing
        CustomEnumItem50.CustomName = "50 minutes"
        CustomEnumItem50.MemberName = "50 minutes"
        CustomEnumItem50.NumericValue = 3000.0R
        CustomEnumItem51.AssociatedImage = Nothing
        CustomEnumItem51.CustomName = "55 minutes"
        CustomEnumItem51.MemberName = "55 minutes"
        CustomEnumItem51.NumericValue = 3300.0R
        CustomEnumItem52.AssociatedImage = Nothing
        CustomEnumItem52.CustomName = "60 minutes"
        CustomEnumItem52.MemberName = "60 minutes"
        CustomEnumItem52.NumericValue = 3600.0R
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem26)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem27)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem28)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem29)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem30)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem31)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem32)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem33)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem34)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem35)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem36)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem37)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem38)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem39)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem40)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem41)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem42)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem43)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem44)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem45)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem46)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem47)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem48)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem49)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem50)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem51)
        Me.EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem52)
        Me.EnumPropertyEditor11.EditingControlWidth = 110
        Me.EnumPropertyEditor11.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor11.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor11.Location = New System.Drawing.Point(14, 170)
        Me.EnumPropertyEditor11.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor11.Name = "EnumPropertyEditor11"
        Me.EnumPropertyEditor11.ObjectQuery = "DefaultSceneTimeout"
        Me.EnumPropertyEditor11.PropertyName = "Default scene timeout:"
        Me.EnumPropertyEditor11.Size = New System.Drawing.Size(272, 25)
        Me.EnumPropertyEditor11.TabIndex = 64
        '
        'EnumPropertyEditor3
        '
        Me.EnumPropertyEditor3.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor3.AutoSizeEditingControl = False
        Me.EnumPropertyEditor3.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Dim CustomEnumItem53 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem54 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem55 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem53.AssociatedImage = Nothing
        CustomEnumItem53.CustomName = "Off"
        CustomEnumItem53.MemberName = "Off"
        CustomEnumItem53.NumericValue = 0.0R
        CustomEnumItem54.AssociatedImage = Nothing
        CustomEnumItem54.CustomName = "Low"
        CustomEnumItem54.MemberName = "Low"
        CustomEnumItem54.NumericValue = 1.0R
        CustomEnumItem55.AssociatedImage = Nothing
        CustomEnumItem55.CustomName = "High"
        CustomEnumItem55.MemberName = "High"
        CustomEnumItem55.NumericValue = 2.0R
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem53)
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem54)
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem55)
        Me.EnumPropertyEditor3.EditingControlWidth = 110
        Me.EnumPropertyEditor3.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor3.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor3.Location = New System.Drawing.Point(14, 142)
        Me.EnumPropertyEditor3.Name = "EnumPropertyEditor3"
        Me.EnumPropertyEditor3.ObjectQuery = "InactivityBacklight"
        Me.EnumPropertyEditor3.PropertyName = "Inactivity backlight:"
        Me.EnumPropertyEditor3.Size = New System.Drawing.Size(276, 25)
        Me.EnumPropertyEditor3.TabIndex = 59
        '
        'EnumPropertyEditor2
        '
        Me.EnumPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor2.AutoSizeEditingControl = False
        Me.EnumPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Dim CustomEnumItem56 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem57 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem58 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem56.AssociatedImage = Nothing
        CustomEnumItem56.CustomName = "Off"
        CustomEnumItem56.MemberName = "Off"
        CustomEnumItem56.NumericValue = 0.0R
        CustomEnumItem57.AssociatedImage = Nothing
        CustomEnumItem57.CustomName = "Low"
        CustomEnumItem57.MemberName = "Low"
        CustomEnumItem57.NumericValue = 1.0R
        CustomEnumItem58.AssociatedImage = Nothing
        CustomEnumItem58.CustomName = "High"
        CustomEnumItem58.MemberName = "High"
        CustomEnumItem58.NumericValue = 2.0R
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem56)
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem57)
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem58)
        Me.EnumPropertyEditor2.EditingControlWidth = 110
        Me.EnumPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor2.Location = New System.Drawing.Point(14, 114)
        Me.EnumPropertyEditor2.Name = "EnumPropertyEditor2"
        Me.EnumPropertyEditor2.ObjectQuery = "ActivityBacklight"
        Me.EnumPropertyEditor2.PropertyName = "Activity backlight:"
        Me.EnumPropertyEditor2.Size = New System.Drawing.Size(272, 25)
        Me.EnumPropertyEditor2.TabIndex = 58
        '
        'epeDefaultDatetimeDisplay
        '
        Me.epeDefaultDatetimeDisplay.AutoResizePropertyNameInContainer = True
        Me.epeDefaultDatetimeDisplay.AutoSizeEditingControl = False
        Me.epeDefaultDatetimeDisplay.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeDefaultDatetimeDisplay.EditingControlWidth = 110
        Me.epeDefaultDatetimeDisplay.EditionBackColor = System.Drawing.Color.Empty
        Me.epeDefaultDatetimeDisplay.EditionForeColor = System.Drawing.Color.Empty
        Me.epeDefaultDatetimeDisplay.Location = New System.Drawing.Point(14, 26)
        Me.epeDefaultDatetimeDisplay.Name = "epeDefaultDatetimeDisplay"
        Me.epeDefaultDatetimeDisplay.ObjectQuery = "DateTimeFormat"
        Me.epeDefaultDatetimeDisplay.PropertyName = "Default datetime display:"
        Me.epeDefaultDatetimeDisplay.Size = New System.Drawing.Size(275, 25)
        Me.epeDefaultDatetimeDisplay.TabIndex = 56
        '
        'utabAllRegisters
        '
        Me.utabAllRegisters.Controls.Add(Me.gbAllRegisters)
        Me.utabAllRegisters.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabAllRegisters.Name = "utabAllRegisters"
        Me.utabAllRegisters.Size = New System.Drawing.Size(559, 464)
        '
        'gbAllRegisters
        '
        Me.gbAllRegisters.Controls.Add(Me.dgvAllRegisters)
        Me.gbAllRegisters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllRegisters.Location = New System.Drawing.Point(0, 0)
        Me.gbAllRegisters.Name = "gbAllRegisters"
        Me.gbAllRegisters.Size = New System.Drawing.Size(559, 464)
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
        Me.dgvAllRegisters.Size = New System.Drawing.Size(533, 412)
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
        Me.DataGridViewTextBoxColumn2.HeaderText = "Linked to BACnet object"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'utabAllConditions
        '
        Me.utabAllConditions.Controls.Add(Me.gbAllConditions)
        Me.utabAllConditions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabAllConditions.Name = "utabAllConditions"
        Me.utabAllConditions.Size = New System.Drawing.Size(559, 464)
        '
        'gbAllConditions
        '
        Me.gbAllConditions.Controls.Add(Me.dgvAllConditions)
        Me.gbAllConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllConditions.Location = New System.Drawing.Point(0, 0)
        Me.gbAllConditions.Name = "gbAllConditions"
        Me.gbAllConditions.Size = New System.Drawing.Size(559, 464)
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
        Me.dgvAllConditions.Size = New System.Drawing.Size(533, 412)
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
        Me.utabAllEnumerations.Size = New System.Drawing.Size(559, 464)
        '
        'gbAllEnumerations
        '
        Me.gbAllEnumerations.Controls.Add(Me.dgvAllEnumerations)
        Me.gbAllEnumerations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllEnumerations.Location = New System.Drawing.Point(0, 0)
        Me.gbAllEnumerations.Name = "gbAllEnumerations"
        Me.gbAllEnumerations.Size = New System.Drawing.Size(559, 464)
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
        Me.dgvAllEnumerations.Size = New System.Drawing.Size(533, 412)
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
        Me.utabAllScenes.Size = New System.Drawing.Size(559, 464)
        '
        'gbAllScenes
        '
        Me.gbAllScenes.Controls.Add(Me.dgvAllScenes)
        Me.gbAllScenes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAllScenes.Location = New System.Drawing.Point(0, 0)
        Me.gbAllScenes.Name = "gbAllScenes"
        Me.gbAllScenes.Size = New System.Drawing.Size(559, 464)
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
        Me.dgvAllScenes.Size = New System.Drawing.Size(533, 412)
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
        'utabDynamicUI
        '
        Me.utabDynamicUI.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabDynamicUI.Name = "utabDynamicUI"
    End Sub

End Class
