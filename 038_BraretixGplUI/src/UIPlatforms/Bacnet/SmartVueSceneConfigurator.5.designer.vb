Namespace UIPlatforms.Bacnet
Partial Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim CustomEnumItem416 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem417 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem418 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem419 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem420 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim CustomEnumItem421 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem422 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem423 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem424 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem425 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem426 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem427 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem428 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem429 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem430 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem431 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem432 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem433 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem434 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem435 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem436 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem437 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem438 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem439 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem440 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem441 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem442 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem443 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem444 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem445 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem446 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem447 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem448 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem449 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem450 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem451 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        epeUnit.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        epeUnit.EditingControlWidth = 200
        epeUnit.EditionBackColor = System.Drawing.Color.Empty
        epeUnit.EditionForeColor = System.Drawing.Color.Empty
        epeUnit.Location = New System.Drawing.Point(14, 26)
        epeUnit.Name = "epeUnit"
        epeUnit.ObjectQuery = "Unit"
        epeUnit.PropertyName = "Unit:"
        epeUnit.Size = New System.Drawing.Size(347, 25)
        epeUnit.TabIndex = 51
        npeDefault.AutoResizePropertyNameInContainer = True
        npeDefault.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        npeDefault.EditingControlWidth = 60
        npeDefault.EditionBackColor = System.Drawing.Color.Empty
        npeDefault.EditionForeColor = System.Drawing.Color.Empty
        npeDefault.Location = New System.Drawing.Point(14, 54)
        npeDefault.MaximumValue = 3.4028234663852886E+38R
        npeDefault.MinimumValue = -3.4028234663852886E+38R
        npeDefault.Name = "npeDefault"
        npeDefault.ObjectQuery = "DefaultValue"
        npeDefault.PropertyName = "Default value:"
        npeDefault.RangeVisible = False
        npeDefault.Size = New System.Drawing.Size(280, 25)
        npeDefault.TabIndex = 49
        npeDefault.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        Me.utabEnumerations.Controls.Add(Me.ogbEnumeration)
        Me.utabEnumerations.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabEnumerations.Name = "utabEnumerations"
        Me.utabEnumerations.Size = New System.Drawing.Size(559, 464)
        Me.ogbEnumeration.Controls.Add(Me.npeStartBase)
        Me.ogbEnumeration.Controls.Add(Me.dgvEnumMembers)
        Me.ogbEnumeration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbEnumeration.InheritObject = False
        Me.ogbEnumeration.Location = New System.Drawing.Point(0, 0)
        Me.ogbEnumeration.Name = "ogbEnumeration"
        Me.ogbEnumeration.Size = New System.Drawing.Size(559, 464)
        Me.ogbEnumeration.TabIndex = 17
        Me.ogbEnumeration.TabStop = False
        Me.ogbEnumeration.Text = "Enumeration"
        npeStartBase.AutoResizePropertyNameInContainer = True
        npeStartBase.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        npeStartBase.EditingControlWidth = 60
        npeStartBase.EditionBackColor = System.Drawing.Color.Empty
        npeStartBase.EditionForeColor = System.Drawing.Color.Empty
        npeStartBase.Location = New System.Drawing.Point(14, 26)
        npeStartBase.MaximumValue = 100.0R
        npeStartBase.MinimumValue = -100.0R
        npeStartBase.Name = "npeStartBase"
        npeStartBase.NumericFormat = "0"
        npeStartBase.ObjectQuery = "StartBase"
        npeStartBase.PropertyName = "Start value:"
        npeStartBase.Size = New System.Drawing.Size(280, 25)
        npeStartBase.TabIndex = 54
        npeStartBase.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        Me.dgvEnumMembers.AllowUserToAddRows = False
        Me.dgvEnumMembers.AllowUserToDeleteRows = False
        Me.dgvEnumMembers.AllowUserToResizeColumns = False
        Me.dgvEnumMembers.AllowUserToResizeRows = False
        Me.dgvEnumMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvEnumMembers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvEnumMembers.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvEnumMembers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvEnumMembers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvEnumMembers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.MemberValue, Me.MemberName})
        Me.dgvEnumMembers.GridColor = System.Drawing.Color.LightGray
        Me.dgvEnumMembers.Location = New System.Drawing.Point(14, 66)
        Me.dgvEnumMembers.MultiSelect = False
        Me.dgvEnumMembers.Name = "dgvEnumMembers"
        Me.dgvEnumMembers.RowHeadersVisible = False
        Me.dgvEnumMembers.Size = New System.Drawing.Size(530, 378)
        Me.dgvEnumMembers.TabIndex = 44
        Me.MemberValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.GrayText
        Me.MemberValue.DefaultCellStyle = DataGridViewCellStyle10
        Me.MemberValue.HeaderText = "Value"
        Me.MemberValue.Name = "MemberValue"
        Me.MemberValue.ReadOnly = True
        Me.MemberValue.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MemberValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.MemberValue.Width = 85
        Me.MemberName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.MemberName.HeaderText = "Name"
        Me.MemberName.MaxInputLength = 16
        Me.MemberName.Name = "MemberName"
        Me.MemberName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MemberName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.utabCompilationErrors.Controls.Add(Me.gbErrorList)
        Me.utabCompilationErrors.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabCompilationErrors.Name = "utabCompilationErrors"
        Me.utabCompilationErrors.Size = New System.Drawing.Size(559, 464)
        Me.gbErrorList.Controls.Add(Me.dgvCompilationErrors)
        Me.gbErrorList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbErrorList.Location = New System.Drawing.Point(0, 0)
        Me.gbErrorList.Name = "gbErrorList"
        Me.gbErrorList.Size = New System.Drawing.Size(559, 464)
        Me.gbErrorList.TabIndex = 18
        Me.gbErrorList.TabStop = False
        Me.dgvCompilationErrors.AllowUserToAddRows = False
        Me.dgvCompilationErrors.AllowUserToDeleteRows = False
        Me.dgvCompilationErrors.AllowUserToResizeRows = False
        Me.dgvCompilationErrors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvCompilationErrors.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvCompilationErrors.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvCompilationErrors.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvCompilationErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCompilationErrors.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Scene, Me.Description})
        Me.dgvCompilationErrors.GridColor = System.Drawing.Color.LightGray
        Me.dgvCompilationErrors.Location = New System.Drawing.Point(14, 33)
        Me.dgvCompilationErrors.MultiSelect = False
        Me.dgvCompilationErrors.Name = "dgvCompilationErrors"
        Me.dgvCompilationErrors.ReadOnly = True
        Me.dgvCompilationErrors.RowHeadersVisible = False
        Me.dgvCompilationErrors.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCompilationErrors.Size = New System.Drawing.Size(533, 412)
        Me.dgvCompilationErrors.TabIndex = 45
        Me.Scene.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Scene.HeaderText = "Object name"
        Me.Scene.Name = "Scene"
        Me.Scene.ReadOnly = True
        Me.Scene.Width = 92
        Me.Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        Me.utabConditions.Controls.Add(Me.ogbConditions)
        Me.utabConditions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabConditions.Name = "utabConditions"
        Me.utabConditions.Size = New System.Drawing.Size(559, 464)
        Me.ogbConditions.Controls.Add(Me.Label18)
        Me.ogbConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbConditions.InheritObject = False
        Me.ogbConditions.Location = New System.Drawing.Point(0, 0)
        Me.ogbConditions.Name = "ogbConditions"
        Me.ogbConditions.Size = New System.Drawing.Size(559, 464)
        Me.ogbConditions.TabIndex = 18
        Me.ogbConditions.TabStop = False
        Me.ogbConditions.Text = "Condition"
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(17, 29)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(234, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Condition objects does not require configuration."
        Me.utabEnumRegister.Controls.Add(Me.ogbEnumRegister)
        Me.utabEnumRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabEnumRegister.Name = "utabEnumRegister"
        Me.utabEnumRegister.Size = New System.Drawing.Size(559, 464)
        Me.ogbEnumRegister.Controls.Add(Me.FlowLayoutPanel1)
        Me.ogbEnumRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbEnumRegister.InheritObject = False
        Me.ogbEnumRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbEnumRegister.Name = "ogbEnumRegister"
        Me.ogbEnumRegister.Size = New System.Drawing.Size(559, 464)
        Me.ogbEnumRegister.TabIndex = 1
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
        epeEnum.AutoResizePropertyNameInContainer = True
        epeEnum.AutoSizeEditingControl = False
        epeEnum.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        epeEnum.EditingControlWidth = 200
        epeEnum.EditionBackColor = System.Drawing.Color.Empty
        epeEnum.EditionForeColor = System.Drawing.Color.Empty
        epeEnum.Location = New System.Drawing.Point(0, 3)
        epeEnum.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        epeEnum.Name = "epeEnum"
        epeEnum.ObjectQuery = "EnumerationValue"
        epeEnum.PropertyName = "Enumeration:"
        epeEnum.Size = New System.Drawing.Size(405, 25)
        epeEnum.TabIndex = 55
        epeEnumRegisterDefault.AutoResizePropertyNameInContainer = True
        epeEnumRegisterDefault.AutoSizeEditingControl = False
        epeEnumRegisterDefault.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        epeEnumRegisterDefault.EditingControlWidth = 200
        epeEnumRegisterDefault.EditionBackColor = System.Drawing.Color.Empty
        epeEnumRegisterDefault.EditionForeColor = System.Drawing.Color.Empty
        epeEnumRegisterDefault.Location = New System.Drawing.Point(0, 31)
        epeEnumRegisterDefault.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        epeEnumRegisterDefault.Name = "epeEnumRegisterDefault"
        epeEnumRegisterDefault.ObjectQuery = "DefaultValue"
        epeEnumRegisterDefault.PropertyName = "Default value:"
        epeEnumRegisterDefault.Size = New System.Drawing.Size(405, 25)
        epeEnumRegisterDefault.TabIndex = 58
        epeEnumRegisterBacnetObj.AutoResizePropertyNameInContainer = True
        epeEnumRegisterBacnetObj.AutoSizeEditingControl = False
        epeEnumRegisterBacnetObj.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        epeEnumRegisterBacnetObj.EditingControlWidth = 200
        epeEnumRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
        epeEnumRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
        epeEnumRegisterBacnetObj.InheritObject = False
        epeEnumRegisterBacnetObj.Location = New System.Drawing.Point(0, 59)
        epeEnumRegisterBacnetObj.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        epeEnumRegisterBacnetObj.Name = "epeEnumRegisterBacnetObj"
        epeEnumRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
        epeEnumRegisterBacnetObj.PropertyName = "Link to BACnet object:"
        epeEnumRegisterBacnetObj.Size = New System.Drawing.Size(405, 25)
        epeEnumRegisterBacnetObj.TabIndex = 59
        npeEnumRegisterWritePriority.AutoResizePropertyNameInContainer = True
        npeEnumRegisterWritePriority.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        npeEnumRegisterWritePriority.EditingControlWidth = 60
        npeEnumRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
        npeEnumRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
        npeEnumRegisterWritePriority.InheritObject = False
        npeEnumRegisterWritePriority.Location = New System.Drawing.Point(0, 87)
        npeEnumRegisterWritePriority.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        npeEnumRegisterWritePriority.MaximumValue = 16.0R
        npeEnumRegisterWritePriority.MinimumValue = 1.0R
        npeEnumRegisterWritePriority.Name = "npeEnumRegisterWritePriority"
        npeEnumRegisterWritePriority.NumericFormat = "0"
        npeEnumRegisterWritePriority.ObjectQuery = "WritePriority"
        npeEnumRegisterWritePriority.PropertyName = "Write priority:"
        npeEnumRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
        npeEnumRegisterWritePriority.TabIndex = 60
        npeEnumRegisterWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        epeUnitRegisterSelection.AutoResizePropertyNameInContainer = True
        epeUnitRegisterSelection.AutoSizeEditingControl = False
        epeUnitRegisterSelection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        CustomEnumItem416.AssociatedImage = Nothing
        CustomEnumItem416.CustomName = "Temperature Units"
        CustomEnumItem416.MemberName = "Temperature Units"
        CustomEnumItem416.NumericValue = 1.0R
        CustomEnumItem417.AssociatedImage = Nothing
        CustomEnumItem417.CustomName = "Delta Temperature Units"
        CustomEnumItem417.MemberName = "Delta Temperature Units"
        CustomEnumItem417.NumericValue = 3.0R
        CustomEnumItem418.AssociatedImage = Nothing
        CustomEnumItem418.CustomName = "Pressure Units"
        CustomEnumItem418.MemberName = "Pressure Units"
        CustomEnumItem418.NumericValue = 5.0R
        CustomEnumItem419.AssociatedImage = Nothing
        CustomEnumItem419.CustomName = "Flow Units"
        CustomEnumItem419.MemberName = "Flow Units"
        CustomEnumItem419.NumericValue = 7.0R
        CustomEnumItem420.AssociatedImage = Nothing
        CustomEnumItem420.CustomName = "Length Units"
        CustomEnumItem420.MemberName = "Length Units"
        CustomEnumItem420.NumericValue = 13.0R
        epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem416)
        epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem417)
        epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem418)
        epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem419)
        epeUnitRegisterSelection.CustomEnumItems.Add(CustomEnumItem420)
        epeUnitRegisterSelection.EditingControlWidth = 200
        epeUnitRegisterSelection.EditionBackColor = System.Drawing.Color.Empty
        epeUnitRegisterSelection.EditionForeColor = System.Drawing.Color.Empty
        epeUnitRegisterSelection.Location = New System.Drawing.Point(0, 115)
        epeUnitRegisterSelection.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        epeUnitRegisterSelection.Name = "epeUnitRegisterSelection"
        epeUnitRegisterSelection.ObjectQuery = "Offset"
        epeUnitRegisterSelection.PropertyName = "Unit type:"
        epeUnitRegisterSelection.Size = New System.Drawing.Size(405, 25)
        epeUnitRegisterSelection.TabIndex = 62
        npeIconStartBase.AutoResizePropertyNameInContainer = True
        npeIconStartBase.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        npeIconStartBase.EditingControlWidth = 60
        npeIconStartBase.EditionBackColor = System.Drawing.Color.Empty
        npeIconStartBase.EditionForeColor = System.Drawing.Color.Empty
        npeIconStartBase.Location = New System.Drawing.Point(0, 142)
        npeIconStartBase.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        npeIconStartBase.MaximumValue = 60.0R
        npeIconStartBase.MinimumValue = -60.0R
        npeIconStartBase.Name = "npeIconStartBase"
        npeIconStartBase.NumericFormat = "0"
        npeIconStartBase.ObjectQuery = "StartBaseIcon"
        npeIconStartBase.PropertyName = "Start value:"
        npeIconStartBase.Size = New System.Drawing.Size(280, 28)
        npeIconStartBase.TabIndex = 64
        npeIconStartBase.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        Me.dgvIconMembers.AllowUserToAddRows = False
        Me.dgvIconMembers.AllowUserToDeleteRows = False
        Me.dgvIconMembers.AllowUserToResizeColumns = False
        Me.dgvIconMembers.AllowUserToResizeRows = False
        Me.dgvIconMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.DataGridViewTextBoxColumn8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.GrayText
        Me.DataGridViewTextBoxColumn8.DefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewTextBoxColumn8.HeaderText = "Value"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn8.Width = 85
        Me.DataGridViewTextBoxColumn9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.GrayText
        Me.DataGridViewTextBoxColumn9.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridViewTextBoxColumn9.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.utabDelayRegister.Controls.Add(Me.ogbDelayRegister)
        Me.utabDelayRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabDelayRegister.Name = "utabDelayRegister"
        Me.utabDelayRegister.Size = New System.Drawing.Size(559, 464)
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
        epeDelayRegisterBacnetObj.AutoResizePropertyNameInContainer = True
        epeDelayRegisterBacnetObj.AutoSizeEditingControl = False
        epeDelayRegisterBacnetObj.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        epeDelayRegisterBacnetObj.EditingControlWidth = 200
        epeDelayRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
        epeDelayRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
        epeDelayRegisterBacnetObj.InheritObject = False
        epeDelayRegisterBacnetObj.Location = New System.Drawing.Point(14, 82)
        epeDelayRegisterBacnetObj.Name = "epeDelayRegisterBacnetObj"
        epeDelayRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
        epeDelayRegisterBacnetObj.PropertyName = "Link to BACnet object:"
        epeDelayRegisterBacnetObj.Size = New System.Drawing.Size(394, 25)
        epeDelayRegisterBacnetObj.TabIndex = 62
        npeDelayRegisterWritePriority.AutoResizePropertyNameInContainer = True
        npeDelayRegisterWritePriority.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        npeDelayRegisterWritePriority.EditingControlWidth = 60
        npeDelayRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
        npeDelayRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
        npeDelayRegisterWritePriority.InheritObject = False
        npeDelayRegisterWritePriority.Location = New System.Drawing.Point(14, 110)
        npeDelayRegisterWritePriority.MaximumValue = 16.0R
        npeDelayRegisterWritePriority.MinimumValue = 1.0R
        npeDelayRegisterWritePriority.Name = "npeDelayRegisterWritePriority"
        npeDelayRegisterWritePriority.NumericFormat = "0"
        npeDelayRegisterWritePriority.ObjectQuery = "WritePriority"
        npeDelayRegisterWritePriority.PropertyName = "Write priority:"
        npeDelayRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
        npeDelayRegisterWritePriority.TabIndex = 61
        npeDelayRegisterWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        NumericPropertyEditor16.AutoResizePropertyNameInContainer = True
        NumericPropertyEditor16.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        NumericPropertyEditor16.EditingControlWidth = 60
        NumericPropertyEditor16.EditionBackColor = System.Drawing.Color.Empty
        NumericPropertyEditor16.EditionForeColor = System.Drawing.Color.Empty
        NumericPropertyEditor16.Location = New System.Drawing.Point(14, 54)
        NumericPropertyEditor16.MaximumValue = 3.4028234663852886E+38R
        NumericPropertyEditor16.MinimumValue = -3.4028234663852886E+38R
        NumericPropertyEditor16.Name = "NumericPropertyEditor16"
        NumericPropertyEditor16.ObjectQuery = "DefaultValue"
        NumericPropertyEditor16.PropertyName = "Default value:"
        NumericPropertyEditor16.RangeVisible = False
        NumericPropertyEditor16.Size = New System.Drawing.Size(280, 25)
        NumericPropertyEditor16.TabIndex = 56
        NumericPropertyEditor16.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        bpeDisplay.AutoResizePropertyNameInContainer = True
        bpeDisplay.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        bpeDisplay.BitMask = CType(0, Long)
        bpeDisplay.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        bpeDisplay.EditionBackColor = System.Drawing.Color.Empty
        bpeDisplay.EditionForeColor = System.Drawing.Color.Empty
        bpeDisplay.Location = New System.Drawing.Point(14, 26)
        bpeDisplay.Name = "bpeDisplay"
        bpeDisplay.ObjectQuery = "DelayDisplay"
        bpeDisplay.OffText = "Normal (YYY:XX)"
        bpeDisplay.OnText = "Alternative (XXX:00)"
        bpeDisplay.PropertyName = "Delay display:"
        bpeDisplay.Size = New System.Drawing.Size(421, 25)
        bpeDisplay.TabIndex = 55
        Me.utabValidityRegister.Controls.Add(Me.ogbValidityRegister)
        Me.utabValidityRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabValidityRegister.Name = "utabValidityRegister"
        Me.utabValidityRegister.Size = New System.Drawing.Size(559, 464)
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
        npeValidityRegisterWritePriority.AutoResizePropertyNameInContainer = True
        npeValidityRegisterWritePriority.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        npeValidityRegisterWritePriority.EditingControlWidth = 60
        npeValidityRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
        npeValidityRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
        npeValidityRegisterWritePriority.InheritObject = False
        npeValidityRegisterWritePriority.Location = New System.Drawing.Point(14, 55)
        npeValidityRegisterWritePriority.MaximumValue = 16.0R
        npeValidityRegisterWritePriority.MinimumValue = 1.0R
        npeValidityRegisterWritePriority.Name = "npeValidityRegisterWritePriority"
        npeValidityRegisterWritePriority.NumericFormat = "0"
        npeValidityRegisterWritePriority.ObjectQuery = "WritePriority"
        npeValidityRegisterWritePriority.PropertyName = "Write priority:"
        npeValidityRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
        npeValidityRegisterWritePriority.TabIndex = 61
        npeValidityRegisterWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        epeValidityRegisterBacnetObj.AutoResizePropertyNameInContainer = True
        epeValidityRegisterBacnetObj.AutoSizeEditingControl = False
        epeValidityRegisterBacnetObj.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        epeValidityRegisterBacnetObj.EditingControlWidth = 200
        epeValidityRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
        epeValidityRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
        epeValidityRegisterBacnetObj.InheritObject = False
        epeValidityRegisterBacnetObj.Location = New System.Drawing.Point(14, 26)
        epeValidityRegisterBacnetObj.Name = "epeValidityRegisterBacnetObj"
        epeValidityRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
        epeValidityRegisterBacnetObj.PropertyName = "Link to BACnet object:"
        epeValidityRegisterBacnetObj.Size = New System.Drawing.Size(375, 25)
        epeValidityRegisterBacnetObj.TabIndex = 0
        Me.utabModuleOptions.Controls.Add(Me.ogbModuleOptions)
        Me.utabModuleOptions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabModuleOptions.Name = "utabModuleOptions"
        Me.utabModuleOptions.Size = New System.Drawing.Size(559, 464)
        Me.ogbModuleOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbModuleOptions.Controls.Add(Me.epeSmartVueModelType)
        Me.ogbModuleOptions.Controls.Add(Me.npeModuleMacAddress)
        Me.ogbModuleOptions.InheritObject = False
        Me.ogbModuleOptions.Location = New System.Drawing.Point(0, 0)
        Me.ogbModuleOptions.Name = "ogbModuleOptions"
        Me.ogbModuleOptions.Size = New System.Drawing.Size(559, 96)
        Me.ogbModuleOptions.TabIndex = 2
        Me.ogbModuleOptions.TabStop = False
        Me.ogbModuleOptions.Text = "Options"
        epeSmartVueModelType.AutoResizePropertyNameInContainer = True
        epeSmartVueModelType.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        epeSmartVueModelType.EditionBackColor = System.Drawing.Color.Empty
        epeSmartVueModelType.EditionForeColor = System.Drawing.Color.Empty
        epeSmartVueModelType.Location = New System.Drawing.Point(14, 26)
        epeSmartVueModelType.Name = "epeSmartVueModelType"
        epeSmartVueModelType.ObjectQuery = "ModelType"
        epeSmartVueModelType.PropertyName = "Sensor type:"
        epeSmartVueModelType.Size = New System.Drawing.Size(372, 23)
        epeSmartVueModelType.TabIndex = 51
        npeModuleMacAddress.AutoResizePropertyNameInContainer = True
        npeModuleMacAddress.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        npeModuleMacAddress.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.[ReadOnly]
        npeModuleMacAddress.EditionBackColor = System.Drawing.Color.Empty
        npeModuleMacAddress.EditionForeColor = System.Drawing.Color.Empty
        npeModuleMacAddress.Location = New System.Drawing.Point(14, 55)
        npeModuleMacAddress.MaximumValue = 12.0R
        npeModuleMacAddress.MinimumValue = 1.0R
        npeModuleMacAddress.Name = "npeModuleMacAddress"
        npeModuleMacAddress.ObjectQuery = "MacAddress"
        npeModuleMacAddress.PropertyName = "Subnet ID:"
        npeModuleMacAddress.RangeVisible = False
        npeModuleMacAddress.Size = New System.Drawing.Size(390, 25)
        npeModuleMacAddress.TabIndex = 50
        npeModuleMacAddress.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        Me.utabGeneralOptions.Controls.Add(Me.ogbGeneralOptions)
        Me.utabGeneralOptions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabGeneralOptions.Name = "utabGeneralOptions"
        Me.utabGeneralOptions.Size = New System.Drawing.Size(559, 464)
        Me.ogbGeneralOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        EnumPropertyEditor12.AutoResizePropertyNameInContainer = True
        EnumPropertyEditor12.AutoSizeEditingControl = False
        EnumPropertyEditor12.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        CustomEnumItem421.AssociatedImage = Nothing
        CustomEnumItem421.CustomName = "Day and Month"
        CustomEnumItem421.MemberName = "Day and Month"
        CustomEnumItem421.NumericValue = 0.0R
        CustomEnumItem422.AssociatedImage = Nothing
        CustomEnumItem422.CustomName = "Month and Day"
        CustomEnumItem422.MemberName = "Month and Day"
        CustomEnumItem422.NumericValue = 1.0R
        EnumPropertyEditor12.CustomEnumItems.Add(CustomEnumItem421)
        EnumPropertyEditor12.CustomEnumItems.Add(CustomEnumItem422)
        EnumPropertyEditor12.EditingControlWidth = 110
        EnumPropertyEditor12.EditionBackColor = System.Drawing.Color.Empty
        EnumPropertyEditor12.EditionForeColor = System.Drawing.Color.Empty
        EnumPropertyEditor12.Location = New System.Drawing.Point(14, 85)
        EnumPropertyEditor12.Name = "EnumPropertyEditor12"
        EnumPropertyEditor12.ObjectQuery = "GeneralOptions/Bits(3)"
        EnumPropertyEditor12.PropertyName = "Date format:"
        EnumPropertyEditor12.Size = New System.Drawing.Size(275, 25)
        EnumPropertyEditor12.TabIndex = 68
        EnumPropertyEditor1.AutoResizePropertyNameInContainer = True
        EnumPropertyEditor1.AutoSizeEditingControl = False
        EnumPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        CustomEnumItem423.AssociatedImage = Nothing
        CustomEnumItem423.CustomName = "24 h"
        CustomEnumItem423.MemberName = "24 h"
        CustomEnumItem423.NumericValue = 0.0R
        CustomEnumItem424.AssociatedImage = Nothing
        CustomEnumItem424.CustomName = "12 h (AM/PM)"
        CustomEnumItem424.MemberName = "12 h (AM/PM)"
        CustomEnumItem424.NumericValue = 1.0R
        EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem423)
        EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem424)
        EnumPropertyEditor1.EditingControlWidth = 110
        EnumPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        EnumPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        EnumPropertyEditor1.Location = New System.Drawing.Point(14, 55)
        EnumPropertyEditor1.Name = "EnumPropertyEditor1"
        EnumPropertyEditor1.ObjectQuery = "GeneralOptions/Bits(2)"
        EnumPropertyEditor1.PropertyName = "Time format:"
        EnumPropertyEditor1.Size = New System.Drawing.Size(275, 25)
        EnumPropertyEditor1.TabIndex = 67
        EnumPropertyEditor11.AutoResizePropertyNameInContainer = True
        EnumPropertyEditor11.AutoSizeEditingControl = False
        EnumPropertyEditor11.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        CustomEnumItem425.AssociatedImage = Nothing
        CustomEnumItem425.CustomName = "No Timeout"
        CustomEnumItem425.MemberName = "No Timeout"
        CustomEnumItem425.NumericValue = 0.0R
        CustomEnumItem426.AssociatedImage = Nothing
        CustomEnumItem426.CustomName = "3 seconds"
        CustomEnumItem426.MemberName = "3 seconds"
        CustomEnumItem426.NumericValue = 3.0R
        CustomEnumItem427.AssociatedImage = Nothing
        CustomEnumItem427.CustomName = "5 seconds"
        CustomEnumItem427.MemberName = "5 seconds"
        CustomEnumItem427.NumericValue = 5.0R
        CustomEnumItem428.AssociatedImage = Nothing
        CustomEnumItem428.CustomName = "10 seconds"
        CustomEnumItem428.MemberName = "10 seconds"
        CustomEnumItem428.NumericValue = 10.0R
        CustomEnumItem429.AssociatedImage = Nothing
        CustomEnumItem429.CustomName = "15 seconds"
        CustomEnumItem429.MemberName = "15 seconds"
        CustomEnumItem429.NumericValue = 15.0R
        CustomEnumItem430.AssociatedImage = Nothing
        CustomEnumItem430.CustomName = "20 seconds"
        CustomEnumItem430.MemberName = "20 seconds"
        CustomEnumItem430.NumericValue = 20.0R
        CustomEnumItem431.AssociatedImage = Nothing
        CustomEnumItem431.CustomName = "25 seconds"
        CustomEnumItem431.MemberName = "25 seconds"
        CustomEnumItem431.NumericValue = 25.0R
        CustomEnumItem432.AssociatedImage = Nothing
        CustomEnumItem432.CustomName = "30 seconds"
        CustomEnumItem432.MemberName = "30 seconds"
        CustomEnumItem432.NumericValue = 30.0R
        CustomEnumItem433.AssociatedImage = Nothing
        CustomEnumItem433.CustomName = "35 seconds"
        CustomEnumItem433.MemberName = "35 seconds"
        CustomEnumItem433.NumericValue = 35.0R
        CustomEnumItem434.AssociatedImage = Nothing
        CustomEnumItem434.CustomName = "40 seconds"
        CustomEnumItem434.MemberName = "40 seconds"
        CustomEnumItem434.NumericValue = 40.0R
        CustomEnumItem435.AssociatedImage = Nothing
        CustomEnumItem435.CustomName = "45 seconds"
        CustomEnumItem435.MemberName = "45 seconds"
        CustomEnumItem435.NumericValue = 45.0R
        CustomEnumItem436.AssociatedImage = Nothing
        CustomEnumItem436.CustomName = "50 seconds"
        CustomEnumItem436.MemberName = "50 seconds"
        CustomEnumItem436.NumericValue = 50.0R
        CustomEnumItem437.AssociatedImage = Nothing
        CustomEnumItem437.CustomName = "55 seconds"
        CustomEnumItem437.MemberName = "55 seconds"
        CustomEnumItem437.NumericValue = 55.0R
        CustomEnumItem438.AssociatedImage = Nothing
        CustomEnumItem438.CustomName = "60 seconds"
        CustomEnumItem438.MemberName = "60 seconds"
        CustomEnumItem438.NumericValue = 60.0R
        CustomEnumItem439.AssociatedImage = Nothing
        CustomEnumItem439.CustomName = "3 minutes"
        CustomEnumItem439.MemberName = "3 minutes"
        CustomEnumItem439.NumericValue = 180.0R
        CustomEnumItem440.AssociatedImage = Nothing
        CustomEnumItem440.CustomName = "5 minutes"
        CustomEnumItem440.MemberName = "5 minutes"
        CustomEnumItem440.NumericValue = 300.0R
        CustomEnumItem441.AssociatedImage = Nothing
        CustomEnumItem441.CustomName = "10 minutes"
        CustomEnumItem441.MemberName = "10 minutes"
        CustomEnumItem441.NumericValue = 600.0R
        CustomEnumItem442.AssociatedImage = Nothing
        CustomEnumItem442.CustomName = "15 minutes"
        CustomEnumItem442.MemberName = "15 minutes"
        CustomEnumItem442.NumericValue = 900.0R
        CustomEnumItem443.AssociatedImage = Nothing
        CustomEnumItem443.CustomName = "20 minutes"
        CustomEnumItem443.MemberName = "20 minutes"
        CustomEnumItem443.NumericValue = 1200.0R
        CustomEnumItem444.AssociatedImage = Nothing
        CustomEnumItem444.CustomName = "25 minutes"
        CustomEnumItem444.MemberName = "25 minutes"
        CustomEnumItem444.NumericValue = 1500.0R
        CustomEnumItem445.AssociatedImage = Nothing
        CustomEnumItem445.CustomName = "30 minutes"
        CustomEnumItem445.MemberName = "30 minutes"
        CustomEnumItem445.NumericValue = 1800.0R
        CustomEnumItem446.AssociatedImage = Nothing
        CustomEnumItem446.CustomName = "35 minutes"
        CustomEnumItem446.MemberName = "35 minutes"
        CustomEnumItem446.NumericValue = 2100.0R
        CustomEnumItem447.AssociatedImage = Nothing
        CustomEnumItem447.CustomName = "40 minutes"
        CustomEnumItem447.MemberName = "40 minutes"
        CustomEnumItem447.NumericValue = 2400.0R
        CustomEnumItem448.AssociatedImage = Nothing
        CustomEnumItem448.CustomName = "45 minutes"
        CustomEnumItem448.MemberName = "45 minutes"
        CustomEnumItem448.NumericValue = 2700.0R
        CustomEnumItem449.AssociatedImage = Nothing
        CustomEnumItem449.CustomName = "50 minutes"
        CustomEnumItem449.MemberName = "50 minutes"
        CustomEnumItem449.NumericValue = 3000.0R
        CustomEnumItem450.AssociatedImage = Nothing
        CustomEnumItem450.CustomName = "55 minutes"
        CustomEnumItem450.MemberName = "55 minutes"
        CustomEnumItem450.NumericValue = 3300.0R
        CustomEnumItem451.AssociatedImage = Nothing
        CustomEnumItem451.CustomName = "60 minutes"
        CustomEnumItem451.MemberName = "60 minutes"
        CustomEnumItem451.NumericValue = 3600.0R
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem425)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem426)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem427)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem428)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem429)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem430)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem431)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem432)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem433)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem434)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem435)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem436)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem437)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem438)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem439)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem440)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem441)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem442)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem443)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem444)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem445)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem446)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem447)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem448)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem449)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem450)
        EnumPropertyEditor11.CustomEnumItems.Add(CustomEnumItem451)
        EnumPropertyEditor11.EditingControlWidth = 110
        EnumPropertyEditor11.EditionBackColor = System.Drawing.Color.Empty
        EnumPropertyEditor11.EditionForeColor = System.Drawing.Color.Empty
        EnumPropertyEditor11.Location = New System.Drawing.Point(14, 170)
        EnumPropertyEditor11.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        EnumPropertyEditor11.Name = "EnumPropertyEditor11"
        EnumPropertyEditor11.ObjectQuery = "SceneTimeout"
        EnumPropertyEditor11.PropertyName = "Default scene timeout:"
        EnumPropertyEditor11.Size = New System.Drawing.Size(272, 25)
        EnumPropertyEditor11.TabIndex = 64
        EnumPropertyEditor3.AutoResizePropertyNameInContainer = True
        EnumPropertyEditor3.AutoSizeEditingControl = False
        EnumPropertyEditor3.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
    End Sub

End Class
End Namespace
