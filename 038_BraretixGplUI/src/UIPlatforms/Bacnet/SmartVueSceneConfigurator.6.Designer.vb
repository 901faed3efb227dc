Namespace UIPlatforms.Bacnet
Partial Public Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l’aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l’aide de l’éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart6()
        Dim CustomEnumItem25 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem26 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem27 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem28 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem29 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem30 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem25.AssociatedImage = Nothing
        CustomEnumItem25.CustomName = "Off"
        CustomEnumItem25.MemberName = "Off"
        CustomEnumItem25.NumericValue = 0R
        CustomEnumItem26.AssociatedImage = Nothing
        CustomEnumItem26.CustomName = "Low"
        CustomEnumItem26.MemberName = "Low"
        CustomEnumItem26.NumericValue = 1R
        CustomEnumItem27.AssociatedImage = Nothing
        CustomEnumItem27.CustomName = "High"
        CustomEnumItem27.MemberName = "High"
        CustomEnumItem27.NumericValue = 2R
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem25)
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem26)
        Me.EnumPropertyEditor3.CustomEnumItems.Add(CustomEnumItem27)
        Me.EnumPropertyEditor3.EditingControlWidth = 110
        Me.EnumPropertyEditor3.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor3.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor3.Location = New System.Drawing.Point(14, 142)
        Me.EnumPropertyEditor3.Name = "EnumPropertyEditor3"
        Me.EnumPropertyEditor3.ObjectQuery = "GeneralOptions/Bits(0)"
        Me.EnumPropertyEditor3.PropertyName = "Inactivity backlight:"
        Me.EnumPropertyEditor3.Size = New System.Drawing.Size(276, 25)
        Me.EnumPropertyEditor3.TabIndex = 59
        Me.EnumPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor2.AutoSizeEditingControl = False
        Me.EnumPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem28.AssociatedImage = Nothing
        CustomEnumItem28.CustomName = "Off"
        CustomEnumItem28.MemberName = "Off"
        CustomEnumItem28.NumericValue = 0R
        CustomEnumItem29.AssociatedImage = Nothing
        CustomEnumItem29.CustomName = "Low"
        CustomEnumItem29.MemberName = "Low"
        CustomEnumItem29.NumericValue = 1R
        CustomEnumItem30.AssociatedImage = Nothing
        CustomEnumItem30.CustomName = "High"
        CustomEnumItem30.MemberName = "High"
        CustomEnumItem30.NumericValue = 2R
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem28)
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem29)
        Me.EnumPropertyEditor2.CustomEnumItems.Add(CustomEnumItem30)
        Me.EnumPropertyEditor2.EditingControlWidth = 110
        Me.EnumPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor2.Location = New System.Drawing.Point(14, 114)
        Me.EnumPropertyEditor2.Name = "EnumPropertyEditor2"
        Me.EnumPropertyEditor2.ObjectQuery = "GeneralOptions/Bits(1)"
        Me.EnumPropertyEditor2.PropertyName = "Activity backlight:"
        Me.EnumPropertyEditor2.Size = New System.Drawing.Size(272, 25)
        Me.EnumPropertyEditor2.TabIndex = 58
        Me.epeDefaultDatetimeDisplay.AutoResizePropertyNameInContainer = True
        Me.epeDefaultDatetimeDisplay.AutoSizeEditingControl = False
        Me.epeDefaultDatetimeDisplay.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeDefaultDatetimeDisplay.EditingControlWidth = 110
        Me.epeDefaultDatetimeDisplay.EditionBackColor = System.Drawing.Color.Empty
        Me.epeDefaultDatetimeDisplay.EditionForeColor = System.Drawing.Color.Empty
        Me.epeDefaultDatetimeDisplay.Location = New System.Drawing.Point(14, 26)
        Me.epeDefaultDatetimeDisplay.Name = "epeDefaultDatetimeDisplay"
        Me.epeDefaultDatetimeDisplay.ObjectQuery = "DateTimeFormat"
        Me.epeDefaultDatetimeDisplay.PropertyName = "Default datetime display:"
        Me.epeDefaultDatetimeDisplay.Size = New System.Drawing.Size(275, 25)
        Me.epeDefaultDatetimeDisplay.TabIndex = 56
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
        'uTabSpaceTempProps
        '
        Me.uTabSpaceTempProps.Controls.Add(Me.ogbSpaceTempAlarms)
        Me.uTabSpaceTempProps.Controls.Add(Me.ogbSpaceTempProps)
        Me.uTabSpaceTempProps.Location = New System.Drawing.Point(-10000, -10000)
        Me.uTabSpaceTempProps.Name = "uTabSpaceTempProps"
        Me.uTabSpaceTempProps.Size = New System.Drawing.Size(559, 464)
        '
        'ogbSpaceTempAlarms
        '
        Me.ogbSpaceTempAlarms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbSpaceTempAlarms.BackColor = System.Drawing.Color.Transparent
        Me.ogbSpaceTempAlarms.Controls.Add(Me.SpaceTempAnalogValueAlarmConfigurator)
        Me.ogbSpaceTempAlarms.InheritObject = False
        Me.ogbSpaceTempAlarms.Location = New System.Drawing.Point(0, 173)
        Me.ogbSpaceTempAlarms.Name = "ogbSpaceTempAlarms"
        Me.ogbSpaceTempAlarms.ObjectQuery = "ModuleObjects/Elements(0)"
        Me.ogbSpaceTempAlarms.Size = New System.Drawing.Size(556, 288)
        Me.ogbSpaceTempAlarms.TabIndex = 63
        Me.ogbSpaceTempAlarms.TabStop = False
        Me.ogbSpaceTempAlarms.Text = "Alarms"
        '
        'SpaceTempAnalogValueAlarmConfigurator
        '
        Me.SpaceTempAnalogValueAlarmConfigurator.Application = Nothing
        Me.SpaceTempAnalogValueAlarmConfigurator.Location = New System.Drawing.Point(10, 16)
        Me.SpaceTempAnalogValueAlarmConfigurator.Name = "SpaceTempAnalogValueAlarmConfigurator"
        Me.SpaceTempAnalogValueAlarmConfigurator.Resource = Nothing
        Me.SpaceTempAnalogValueAlarmConfigurator.Size = New System.Drawing.Size(537, 266)
        Me.SpaceTempAnalogValueAlarmConfigurator.TabIndex = 0
        '
        'ogbSpaceTempProps
        '
        Me.ogbSpaceTempProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbSpaceTempProps.Controls.Add(Me.TextPropertyEditor2)
        Me.ogbSpaceTempProps.Controls.Add(Me.SpaceTempUnitProperty)
        Me.ogbSpaceTempProps.Controls.Add(Me.NumericPropertyEditor10)
        Me.ogbSpaceTempProps.Controls.Add(Me.NumericPropertyEditor11)
        Me.ogbSpaceTempProps.Controls.Add(Me.NumericPropertyEditor12)
        Me.ogbSpaceTempProps.InheritObject = False
        Me.ogbSpaceTempProps.Location = New System.Drawing.Point(0, 0)
        Me.ogbSpaceTempProps.Name = "ogbSpaceTempProps"
        Me.ogbSpaceTempProps.Size = New System.Drawing.Size(556, 167)
        Me.ogbSpaceTempProps.TabIndex = 19
        Me.ogbSpaceTempProps.TabStop = False
        Me.ogbSpaceTempProps.Text = "Bacnet Properties"
        '
        'TextPropertyEditor2
        '
        Me.TextPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.TextPropertyEditor2.BackColor = System.Drawing.Color.Transparent
        Me.TextPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.TextPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor2.Location = New System.Drawing.Point(14, 20)
        Me.TextPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor2.MaxLength = 32
        Me.TextPropertyEditor2.Name = "TextPropertyEditor2"
        Me.TextPropertyEditor2.ObjectQuery = "ModuleObjects/Elements(0)/ObjectName"
        Me.TextPropertyEditor2.PropertyName = "Object name:"
        Me.TextPropertyEditor2.Size = New System.Drawing.Size(395, 25)
        Me.TextPropertyEditor2.TabIndex = 61
        '
        'SpaceTempUnitProperty
        '
        Me.SpaceTempUnitProperty.AutoResizePropertyNameInContainer = True
        Me.SpaceTempUnitProperty.BackColor = System.Drawing.Color.Transparent
        Me.SpaceTempUnitProperty.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.SpaceTempUnitProperty.EditionBackColor = System.Drawing.Color.Empty
        Me.SpaceTempUnitProperty.EditionForeColor = System.Drawing.Color.Empty
        Me.SpaceTempUnitProperty.Location = New System.Drawing.Point(MaximumEnumerationMembers, 47)
        Me.SpaceTempUnitProperty.Name = "SpaceTempUnitProperty"
        Me.SpaceTempUnitProperty.ObjectQuery = "ModuleObjects/Elements(0)/ObjectUnit"
        Me.SpaceTempUnitProperty.PropertyName = "Object unit:"
        Me.SpaceTempUnitProperty.Size = New System.Drawing.Size(408, 25)
        Me.SpaceTempUnitProperty.TabIndex = 62
        Me.SpaceTempUnitProperty.UnitsDisplayMode = UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor10
        '
        Me.NumericPropertyEditor10.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor10.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor10.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor10.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor10.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor10.Location = New System.Drawing.Point(14, 102)
        Me.NumericPropertyEditor10.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor10.MaximumValue = 65535R
        Me.NumericPropertyEditor10.MinimumValue = 0R
        Me.NumericPropertyEditor10.Name = "NumericPropertyEditor10"
        Me.NumericPropertyEditor10.ObjectQuery = "ModuleObjects/Elements(0)/CovPeriod"
        Me.NumericPropertyEditor10.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor10.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor10.TabIndex = 64
        Me.NumericPropertyEditor10.UnitsChangeable = False
        '
        'NumericPropertyEditor11
        '
        Me.NumericPropertyEditor11.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor11.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor11.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor11.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor11.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor11.Location = New System.Drawing.Point(14, 129)
        Me.NumericPropertyEditor11.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor11.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor11.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor11.Name = "NumericPropertyEditor11"
        Me.NumericPropertyEditor11.ObjectQuery = "ModuleObjects/Elements(0)/CovIncrement"
        Me.NumericPropertyEditor11.PropertyName = "COV increment:"
        Me.NumericPropertyEditor11.RangeVisible = False
        Me.NumericPropertyEditor11.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor11.TabIndex = 65
        Me.NumericPropertyEditor11.UnitsChangeable = False
        '
        'NumericPropertyEditor12
        '
        Me.NumericPropertyEditor12.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor12.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor12.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor12.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor12.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor12.Location = New System.Drawing.Point(14, 75)
        Me.NumericPropertyEditor12.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor12.MaximumValue = 65535R
        Me.NumericPropertyEditor12.MinimumValue = 0R
        Me.NumericPropertyEditor12.Name = "NumericPropertyEditor12"
        Me.NumericPropertyEditor12.ObjectQuery = "ModuleObjects/Elements(0)/CovMinSendTime"
        Me.NumericPropertyEditor12.PropertyName = "COV min send time:"
        Me.NumericPropertyEditor12.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor12.TabIndex = 63
        Me.NumericPropertyEditor12.UnitsChangeable = False
        '
        'uTabHumidityProps
        '
        Me.uTabHumidityProps.Controls.Add(Me.ogbHumidityAlarms)
        Me.uTabHumidityProps.Controls.Add(Me.ogbHumidityProps)
        Me.uTabHumidityProps.Location = New System.Drawing.Point(-10000, -10000)
        Me.uTabHumidityProps.Name = "uTabHumidityProps"
        Me.uTabHumidityProps.Size = New System.Drawing.Size(559, 464)
        '
        'ogbHumidityAlarms
        '
        Me.ogbHumidityAlarms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbHumidityAlarms.BackColor = System.Drawing.Color.Transparent
        Me.ogbHumidityAlarms.Controls.Add(Me.HumidityAnalogValueAlarmConfigurator)
        Me.ogbHumidityAlarms.InheritObject = False
        Me.ogbHumidityAlarms.Location = New System.Drawing.Point(0, 173)
        Me.ogbHumidityAlarms.Name = "ogbHumidityAlarms"
        Me.ogbHumidityAlarms.ObjectQuery = "ModuleObjects/Elements(1)"
        Me.ogbHumidityAlarms.Size = New System.Drawing.Size(556, 288)
        Me.ogbHumidityAlarms.TabIndex = 65
        Me.ogbHumidityAlarms.TabStop = False
        Me.ogbHumidityAlarms.Text = "Alarms"
        '
        'HumidityAnalogValueAlarmConfigurator
        '
        Me.HumidityAnalogValueAlarmConfigurator.Application = Nothing
        Me.HumidityAnalogValueAlarmConfigurator.Location = New System.Drawing.Point(10, 16)
        Me.HumidityAnalogValueAlarmConfigurator.Name = "HumidityAnalogValueAlarmConfigurator"
        Me.HumidityAnalogValueAlarmConfigurator.Resource = Nothing
        Me.HumidityAnalogValueAlarmConfigurator.Size = New System.Drawing.Size(537, 266)
        Me.HumidityAnalogValueAlarmConfigurator.TabIndex = 0
        '
        'ogbHumidityProps
        '
        Me.ogbHumidityProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbHumidityProps.Controls.Add(Me.TextPropertyEditor7)
        Me.ogbHumidityProps.Controls.Add(Me.HumidityUnitProperty)
        Me.ogbHumidityProps.Controls.Add(Me.NumericPropertyEditor15)
        Me.ogbHumidityProps.Controls.Add(Me.NumericPropertyEditor17)
        Me.ogbHumidityProps.Controls.Add(Me.NumericPropertyEditor18)
        Me.ogbHumidityProps.InheritObject = False
        Me.ogbHumidityProps.Location = New System.Drawing.Point(0, 0)
        Me.ogbHumidityProps.Name = "ogbHumidityProps"
        Me.ogbHumidityProps.Size = New System.Drawing.Size(556, 167)
        Me.ogbHumidityProps.TabIndex = 19
        Me.ogbHumidityProps.TabStop = False
        Me.ogbHumidityProps.Text = "Bacnet Properties"
        '
        'TextPropertyEditor7
        '
        Me.TextPropertyEditor7.AutoResizePropertyNameInContainer = True
        Me.TextPropertyEditor7.BackColor = System.Drawing.Color.Transparent
        Me.TextPropertyEditor7.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.TextPropertyEditor7.EditionBackColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor7.EditionForeColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor7.Location = New System.Drawing.Point(14, 20)
        Me.TextPropertyEditor7.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor7.MaxLength = 32
        Me.TextPropertyEditor7.Name = "TextPropertyEditor7"
        Me.TextPropertyEditor7.ObjectQuery = "ModuleObjects/Elements(1)/ObjectName"
        Me.TextPropertyEditor7.PropertyName = "Object name:"
        Me.TextPropertyEditor7.Size = New System.Drawing.Size(395, 25)
        Me.TextPropertyEditor7.TabIndex = 61
        '
        'HumidityUnitProperty
        '
        Me.HumidityUnitProperty.AutoResizePropertyNameInContainer = True
        Me.HumidityUnitProperty.BackColor = System.Drawing.Color.Transparent
        Me.HumidityUnitProperty.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.HumidityUnitProperty.EditionBackColor = System.Drawing.Color.Empty
        Me.HumidityUnitProperty.EditionForeColor = System.Drawing.Color.Empty
        Me.HumidityUnitProperty.Location = New System.Drawing.Point(MaximumEnumerationMembers, 47)
        Me.HumidityUnitProperty.Name = "HumidityUnitProperty"
        Me.HumidityUnitProperty.ObjectQuery = "ModuleObjects/Elements(1)/ObjectUnit"
        Me.HumidityUnitProperty.PropertyName = "Object unit:"
        Me.HumidityUnitProperty.Size = New System.Drawing.Size(408, 25)
        Me.HumidityUnitProperty.TabIndex = 62
        Me.HumidityUnitProperty.UnitsDisplayMode = UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor15
        '
        Me.NumericPropertyEditor15.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor15.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor15.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor15.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor15.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor15.Location = New System.Drawing.Point(14, 102)
        Me.NumericPropertyEditor15.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor15.MaximumValue = 65535R
        Me.NumericPropertyEditor15.MinimumValue = 0R
        Me.NumericPropertyEditor15.Name = "NumericPropertyEditor15"
        Me.NumericPropertyEditor15.ObjectQuery = "ModuleObjects/Elements(1)/CovPeriod"
        Me.NumericPropertyEditor15.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor15.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor15.TabIndex = 64
        Me.NumericPropertyEditor15.UnitsChangeable = False
        '
        'NumericPropertyEditor17
        '
        Me.NumericPropertyEditor17.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor17.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor17.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor17.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor17.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor17.Location = New System.Drawing.Point(14, 129)
        Me.NumericPropertyEditor17.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor17.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor17.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor17.Name = "NumericPropertyEditor17"
        Me.NumericPropertyEditor17.ObjectQuery = "ModuleObjects/Elements(1)/CovIncrement"
        Me.NumericPropertyEditor17.PropertyName = "COV increment:"
        Me.NumericPropertyEditor17.RangeVisible = False
        Me.NumericPropertyEditor17.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor17.TabIndex = 65
        Me.NumericPropertyEditor17.UnitsChangeable = False
        '
        'NumericPropertyEditor18
        '
        Me.NumericPropertyEditor18.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor18.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor18.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor18.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor18.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor18.Location = New System.Drawing.Point(14, 75)
        Me.NumericPropertyEditor18.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor18.MaximumValue = 65535R
        Me.NumericPropertyEditor18.MinimumValue = 0R
        Me.NumericPropertyEditor18.Name = "NumericPropertyEditor18"
        Me.NumericPropertyEditor18.ObjectQuery = "ModuleObjects/Elements(1)/CovMinSendTime"
        Me.NumericPropertyEditor18.PropertyName = "COV min send time:"
        Me.NumericPropertyEditor18.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor18.TabIndex = 63
        Me.NumericPropertyEditor18.UnitsChangeable = False
        '
        'uTabCO2Props
        '
        Me.uTabCO2Props.Controls.Add(Me.ogbCO2Alarms)
        Me.uTabCO2Props.Controls.Add(Me.ogbCO2Props)
        Me.uTabCO2Props.Location = New System.Drawing.Point(-10000, -10000)
        Me.uTabCO2Props.Name = "uTabCO2Props"
        Me.uTabCO2Props.Size = New System.Drawing.Size(559, 464)
        '
        'ogbCO2Alarms
        '
        Me.ogbCO2Alarms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbCO2Alarms.BackColor = System.Drawing.Color.Transparent
        Me.ogbCO2Alarms.Controls.Add(Me.CO2AnalogValueAlarmConfigurator)
        Me.ogbCO2Alarms.InheritObject = False
        Me.ogbCO2Alarms.Location = New System.Drawing.Point(0, 173)
        Me.ogbCO2Alarms.Name = "ogbCO2Alarms"
        Me.ogbCO2Alarms.ObjectQuery = "ModuleObjects/Elements(2)"
        Me.ogbCO2Alarms.Size = New System.Drawing.Size(556, 288)
        Me.ogbCO2Alarms.TabIndex = 66
        Me.ogbCO2Alarms.TabStop = False
        Me.ogbCO2Alarms.Text = "Alarms"
        '
        'CO2AnalogValueAlarmConfigurator
        '
        Me.CO2AnalogValueAlarmConfigurator.Application = Nothing
        Me.CO2AnalogValueAlarmConfigurator.Location = New System.Drawing.Point(10, 16)
        Me.CO2AnalogValueAlarmConfigurator.Name = "CO2AnalogValueAlarmConfigurator"
        Me.CO2AnalogValueAlarmConfigurator.Resource = Nothing
        Me.CO2AnalogValueAlarmConfigurator.Size = New System.Drawing.Size(537, 266)
        Me.CO2AnalogValueAlarmConfigurator.TabIndex = 0
        '
        'ogbCO2Props
        '
        Me.ogbCO2Props.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbCO2Props.Controls.Add(Me.TextPropertyEditor1)
        Me.ogbCO2Props.Controls.Add(Me.CO2UnitProperty)
        Me.ogbCO2Props.Controls.Add(Me.NumericPropertyEditor1)
        Me.ogbCO2Props.Controls.Add(Me.NumericPropertyEditor2)
        Me.ogbCO2Props.Controls.Add(Me.NumericPropertyEditor3)
        Me.ogbCO2Props.InheritObject = False
        Me.ogbCO2Props.Location = New System.Drawing.Point(0, 0)
        Me.ogbCO2Props.Name = "ogbCO2Props"
        Me.ogbCO2Props.Size = New System.Drawing.Size(556, 167)
        Me.ogbCO2Props.TabIndex = 20
        Me.ogbCO2Props.TabStop = False
        Me.ogbCO2Props.Text = "Bacnet Properties"
        '
        'TextPropertyEditor1
        '
        Me.TextPropertyEditor1.AutoResizePropertyNameInContainer = True
        Me.TextPropertyEditor1.BackColor = System.Drawing.Color.Transparent
        Me.TextPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.TextPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor1.Location = New System.Drawing.Point(14, 20)
        Me.TextPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor1.MaxLength = 32
        Me.TextPropertyEditor1.Name = "TextPropertyEditor1"
        Me.TextPropertyEditor1.ObjectQuery = "ModuleObjects/Elements(2)/ObjectName"
        Me.TextPropertyEditor1.PropertyName = "Object name:"
        Me.TextPropertyEditor1.Size = New System.Drawing.Size(395, 25)
        Me.TextPropertyEditor1.TabIndex = 61
        '
        'CO2UnitProperty
        '
        Me.CO2UnitProperty.AutoResizePropertyNameInContainer = True
        Me.CO2UnitProperty.BackColor = System.Drawing.Color.Transparent
        Me.CO2UnitProperty.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.CO2UnitProperty.EditionBackColor = System.Drawing.Color.Empty
        Me.CO2UnitProperty.EditionForeColor = System.Drawing.Color.Empty
        Me.CO2UnitProperty.Location = New System.Drawing.Point(MaximumEnumerationMembers, 47)
        Me.CO2UnitProperty.Name = "CO2UnitProperty"
        Me.CO2UnitProperty.ObjectQuery = "ModuleObjects/Elements(2)/ObjectUnit"
        Me.CO2UnitProperty.PropertyName = "Object unit:"
        Me.CO2UnitProperty.Size = New System.Drawing.Size(408, 25)
        Me.CO2UnitProperty.TabIndex = 62
        Me.CO2UnitProperty.UnitsDisplayMode = UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor1
        '
        Me.NumericPropertyEditor1.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor1.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor1.Location = New System.Drawing.Point(14, 102)
        Me.NumericPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor1.MaximumValue = 65535R
        Me.NumericPropertyEditor1.MinimumValue = 0R
        Me.NumericPropertyEditor1.Name = "NumericPropertyEditor1"
        Me.NumericPropertyEditor1.ObjectQuery = "ModuleObjects/Elements(2)/CovPeriod"
        Me.NumericPropertyEditor1.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor1.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor1.TabIndex = 64
        Me.NumericPropertyEditor1.UnitsChangeable = False
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor2.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(14, 129)
        Me.NumericPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor2.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor2.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.ObjectQuery = "ModuleObjects/Elements(2)/CovIncrement"
        Me.NumericPropertyEditor2.PropertyName = "COV increment:"
        Me.NumericPropertyEditor2.RangeVisible = False
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor2.TabIndex = 65
        Me.NumericPropertyEditor2.UnitsChangeable = False
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor3.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor3.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor3.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor3.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(14, 75)
        Me.NumericPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor3.MaximumValue = 65535R
        Me.NumericPropertyEditor3.MinimumValue = 0R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "ModuleObjects/Elements(2)/CovMinSendTime"
        Me.NumericPropertyEditor3.PropertyName = "COV min send time:"
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor3.TabIndex = 63
        Me.NumericPropertyEditor3.UnitsChangeable = False
        '
        'uTabOccupancyProps
        '
        Me.uTabOccupancyProps.Controls.Add(Me.ogbOccupancyAlarms)
        Me.uTabOccupancyProps.Controls.Add(Me.ogbOccupancyProps)
        Me.uTabOccupancyProps.Location = New System.Drawing.Point(-10000, -10000)
        Me.uTabOccupancyProps.Name = "uTabOccupancyProps"
        Me.uTabOccupancyProps.Size = New System.Drawing.Size(559, 464)
        '
        'ogbOccupancyAlarms
        '
        Me.ogbOccupancyAlarms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbOccupancyAlarms.BackColor = System.Drawing.Color.Transparent
        Me.ogbOccupancyAlarms.Controls.Add(Me.OccupancyBinaryValueAlarmConfigurator)
        Me.ogbOccupancyAlarms.InheritObject = False
        Me.ogbOccupancyAlarms.Location = New System.Drawing.Point(0, 173)
        Me.ogbOccupancyAlarms.Name = "ogbOccupancyAlarms"
        Me.ogbOccupancyAlarms.ObjectQuery = "ModuleObjects/Elements(3)"
        Me.ogbOccupancyAlarms.Size = New System.Drawing.Size(556, 288)
        Me.ogbOccupancyAlarms.TabIndex = 67
        Me.ogbOccupancyAlarms.TabStop = False
        Me.ogbOccupancyAlarms.Text = "Alarms"
        '
        'OccupancyBinaryValueAlarmConfigurator
        '
        Me.OccupancyBinaryValueAlarmConfigurator.Application = Nothing
        Me.OccupancyBinaryValueAlarmConfigurator.Location = New System.Drawing.Point(10, 16)
        Me.OccupancyBinaryValueAlarmConfigurator.Name = "OccupancyBinaryValueAlarmConfigurator"
        Me.OccupancyBinaryValueAlarmConfigurator.Resource = Nothing
        Me.OccupancyBinaryValueAlarmConfigurator.Size = New System.Drawing.Size(540, 266)
        Me.OccupancyBinaryValueAlarmConfigurator.TabIndex = 0
        '
        'ogbOccupancyProps
        '
        Me.ogbOccupancyProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbOccupancyProps.Controls.Add(Me.TextPropertyEditor4)
        Me.ogbOccupancyProps.Controls.Add(Me.NumericPropertyEditor7)
        Me.ogbOccupancyProps.Controls.Add(Me.NumericPropertyEditor9)
        Me.ogbOccupancyProps.InheritObject = False
        Me.ogbOccupancyProps.Location = New System.Drawing.Point(0, 0)
        Me.ogbOccupancyProps.Name = "ogbOccupancyProps"
        Me.ogbOccupancyProps.Size = New System.Drawing.Size(556, 167)
        Me.ogbOccupancyProps.TabIndex = 21
        Me.ogbOccupancyProps.TabStop = False
        Me.ogbOccupancyProps.Text = "Bacnet Properties"
        '
        'TextPropertyEditor4
        '
        Me.TextPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.TextPropertyEditor4.BackColor = System.Drawing.Color.Transparent
        Me.TextPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.TextPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor4.Location = New System.Drawing.Point(14, 20)
        Me.TextPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor4.MaxLength = 32
        Me.TextPropertyEditor4.Name = "TextPropertyEditor4"
        Me.TextPropertyEditor4.ObjectQuery = "ModuleObjects/Elements(3)/ObjectName"
        Me.TextPropertyEditor4.PropertyName = "Object name:"
        Me.TextPropertyEditor4.Size = New System.Drawing.Size(395, 25)
        Me.TextPropertyEditor4.TabIndex = 61
        '
        'NumericPropertyEditor7
        '
        Me.NumericPropertyEditor7.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor7.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor7.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor7.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor7.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor7.Location = New System.Drawing.Point(14, 75)
        Me.NumericPropertyEditor7.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor7.MaximumValue = 65535R
        Me.NumericPropertyEditor7.MinimumValue = 0R
        Me.NumericPropertyEditor7.Name = "NumericPropertyEditor7"
        Me.NumericPropertyEditor7.ObjectQuery = "ModuleObjects/Elements(3)/CovPeriod"
        Me.NumericPropertyEditor7.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor7.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor7.TabIndex = 64
        Me.NumericPropertyEditor7.UnitsChangeable = False
        '
        'NumericPropertyEditor9
        '
        Me.NumericPropertyEditor9.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor9.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor9.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor9.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor9.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor9.Location = New System.Drawing.Point(14, 48)
        Me.NumericPropertyEditor9.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor9.MaximumValue = 65535R
        Me.NumericPropertyEditor9.MinimumValue = 0R
        Me.NumericPropertyEditor9.Name = "NumericPropertyEditor9"
        Me.NumericPropertyEditor9.ObjectQuery = "ModuleObjects/Elements(3)/CovMinSendTime"
        Me.NumericPropertyEditor9.PropertyName = "COV min send time:"
        Me.NumericPropertyEditor9.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor9.TabIndex = 63
        Me.NumericPropertyEditor9.UnitsChangeable = False
        '
        'TextPropertyEditor6
        '
        Me.TextPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.TextPropertyEditor6.BackColor = System.Drawing.Color.Transparent
        Me.TextPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.TextPropertyEditor6.EditionBackColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor6.EditionForeColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor6.Location = New System.Drawing.Point(18, 22)
        Me.TextPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor6.MaxLength = 32
        Me.TextPropertyEditor6.Name = "TextPropertyEditor6"
        Me.TextPropertyEditor6.ObjectQuery = "ModuleObjects/Elements(1)/ObjectName"
        Me.TextPropertyEditor6.PropertyName = "Object name:"
        Me.TextPropertyEditor6.Size = New System.Drawing.Size(395, 25)
        Me.TextPropertyEditor6.TabIndex = 61
        '
        'NumericPropertyEditor6
        '
        Me.NumericPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor6.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor6.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor6.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor6.Location = New System.Drawing.Point(18, 104)
        Me.NumericPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor6.MaximumValue = 65535R
        Me.NumericPropertyEditor6.MinimumValue = 0R
        Me.NumericPropertyEditor6.Name = "NumericPropertyEditor6"
        Me.NumericPropertyEditor6.ObjectQuery = "ModuleObjects/Elements(1)/CovPeriod"
        Me.NumericPropertyEditor6.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor6.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor6.TabIndex = 64
        Me.NumericPropertyEditor6.UnitsChangeable = False
        '
        'NumericPropertyEditor4
        '
        Me.NumericPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor4.BackColor = System.Drawing.Color.Transparent
    End Sub

End Class
End Namespace
