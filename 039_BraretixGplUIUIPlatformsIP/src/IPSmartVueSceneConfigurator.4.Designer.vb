Partial Class IPSmartVueSceneConfigurator
    Inherits Win.Controls.ScalableUserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()

        Dim EnumerationItem95 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem96 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem97 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem98 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem99 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem100 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem101 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem102 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem103 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem104 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem105 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem106 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem107 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem108 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem109 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem110 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem111 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem112 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem113 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem114 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem115 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem116 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem117 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem118 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem119 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem120 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem121 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim UltraTab16 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab21 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab23 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab25 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab26 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab27 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab28 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab29 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim EnumerationItem122 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem123 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem124 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem125 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem126 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem127 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem128 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem129 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem130 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem131 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem132 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem133 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem134 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem135 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem136 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem137 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem138 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem139 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem140 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem141 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem142 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem143 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem144 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem145 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem146 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem147 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim EnumerationItem148 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim DataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Me.BooleanPropertyEditor18.Name = "BooleanPropertyEditor18"
        Me.BooleanPropertyEditor18.ObjectQuery = "BlinkValue"
        Me.BooleanPropertyEditor18.PropertyNameVisible = False
        Me.BooleanPropertyEditor18.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor18.TabIndex = 115
        Me.epeEditDateTimeRegisters.AutoResizePropertyNameInContainer = True
        Me.epeEditDateTimeRegisters.AutoSizeEditingControl = False
        Me.epeEditDateTimeRegisters.AutoSizePropertyName = False
        Me.epeEditDateTimeRegisters.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEditDateTimeRegisters.DesignEditingControlsLeftOffset = 88
        Me.epeEditDateTimeRegisters.DisplayMode = Network.Win.PropertyEditorDisplayMode.Standard
        Me.epeEditDateTimeRegisters.EditingControlWidth = 175
        Me.epeEditDateTimeRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeRegisters.Location = New System.Drawing.Point(0, 52)
        Me.epeEditDateTimeRegisters.Name = "epeEditDateTimeRegisters"
        Me.epeEditDateTimeRegisters.ObjectQuery = "SceneValue"
        Me.epeEditDateTimeRegisters.PropertyName = "Value:"
        Me.epeEditDateTimeRegisters.Size = New System.Drawing.Size(280, 25)
        Me.epeEditDateTimeRegisters.TabIndex = 114
        Me.epeEditDateTimeFormats.AutoResizePropertyNameInContainer = True
        Me.epeEditDateTimeFormats.AutoSizeEditingControl = False
        Me.epeEditDateTimeFormats.AutoSizePropertyName = False
        Me.epeEditDateTimeFormats.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEditDateTimeFormats.DesignEditingControlsLeftOffset = 88
        Me.epeEditDateTimeFormats.EditingControlWidth = 175
        Me.epeEditDateTimeFormats.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeFormats.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeFormats.Location = New System.Drawing.Point(0, 79)
        Me.epeEditDateTimeFormats.Name = "epeEditDateTimeFormats"
        Me.epeEditDateTimeFormats.ObjectQuery = "DateTimeFormat"
        Me.epeEditDateTimeFormats.PropertyName = "Edit:"
        Me.epeEditDateTimeFormats.Size = New System.Drawing.Size(280, 25)
        Me.epeEditDateTimeFormats.TabIndex = 113
        Me.EnumPropertyEditor13.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor13.AutoSizePropertyName = False
        Me.EnumPropertyEditor13.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        EnumerationItem95.AssociatedImage = Nothing
        EnumerationItem95.CustomName = "No Timeout"
        EnumerationItem95.MemberName = "No Timeout"
        EnumerationItem95.NumericValue = 0.0R
        EnumerationItem96.AssociatedImage = Nothing
        EnumerationItem96.CustomName = "3 seconds"
        EnumerationItem96.MemberName = "3 seconds"
        EnumerationItem96.NumericValue = 3.0R
        EnumerationItem97.AssociatedImage = Nothing
        EnumerationItem97.CustomName = "5 seconds"
        EnumerationItem97.MemberName = "5 seconds"
        EnumerationItem97.NumericValue = 5.0R
        EnumerationItem98.AssociatedImage = Nothing
        EnumerationItem98.CustomName = "10 seconds"
        EnumerationItem98.MemberName = "10 seconds"
        EnumerationItem98.NumericValue = 10.0R
        EnumerationItem99.AssociatedImage = Nothing
        EnumerationItem99.CustomName = "15 seconds"
        EnumerationItem99.MemberName = "15 seconds"
        EnumerationItem99.NumericValue = 15.0R
        EnumerationItem100.AssociatedImage = Nothing
        EnumerationItem100.CustomName = "20 seconds"
        EnumerationItem100.MemberName = "20 seconds"
        EnumerationItem100.NumericValue = 20.0R
        EnumerationItem101.AssociatedImage = Nothing
        EnumerationItem101.CustomName = "25 seconds"
        EnumerationItem101.MemberName = "25 seconds"
        EnumerationItem101.NumericValue = 25.0R
        EnumerationItem102.AssociatedImage = Nothing
        EnumerationItem102.CustomName = "30 seconds"
        EnumerationItem102.MemberName = "30 seconds"
        EnumerationItem102.NumericValue = 30.0R
        EnumerationItem103.AssociatedImage = Nothing
        EnumerationItem103.CustomName = "35 seconds"
        EnumerationItem103.MemberName = "35 seconds"
        EnumerationItem103.NumericValue = 35.0R
        EnumerationItem104.AssociatedImage = Nothing
        EnumerationItem104.CustomName = "40 seconds"
        EnumerationItem104.MemberName = "40 seconds"
        EnumerationItem104.NumericValue = 40.0R
        EnumerationItem105.AssociatedImage = Nothing
        EnumerationItem105.CustomName = "45 seconds"
        EnumerationItem105.MemberName = "45 seconds"
        EnumerationItem105.NumericValue = 45.0R
        EnumerationItem106.AssociatedImage = Nothing
        EnumerationItem106.CustomName = "50 seconds"
        EnumerationItem106.MemberName = "50 seconds"
        EnumerationItem106.NumericValue = 50.0R
        EnumerationItem107.AssociatedImage = Nothing
        EnumerationItem107.CustomName = "55 seconds"
        EnumerationItem107.MemberName = "55 seconds"
        EnumerationItem107.NumericValue = 55.0R
        EnumerationItem108.AssociatedImage = Nothing
        EnumerationItem108.CustomName = "60 seconds"
        EnumerationItem108.MemberName = "60 seconds"
        EnumerationItem108.NumericValue = 60.0R
        EnumerationItem109.AssociatedImage = Nothing
        EnumerationItem109.CustomName = "3 minutes"
        EnumerationItem109.MemberName = "3 minutes"
        EnumerationItem109.NumericValue = 180.0R
        EnumerationItem110.AssociatedImage = Nothing
        EnumerationItem110.CustomName = "5 minutes"
        EnumerationItem110.MemberName = "5 minutes"
        EnumerationItem110.NumericValue = 300.0R
        EnumerationItem111.AssociatedImage = Nothing
        EnumerationItem111.CustomName = "10 minutes"
        EnumerationItem111.MemberName = "10 minutes"
        EnumerationItem111.NumericValue = 600.0R
        EnumerationItem112.AssociatedImage = Nothing
        EnumerationItem112.CustomName = "15 minutes"
        EnumerationItem112.MemberName = "15 minutes"
        EnumerationItem112.NumericValue = 900.0R
        EnumerationItem113.AssociatedImage = Nothing
        EnumerationItem113.CustomName = "20 minutes"
        EnumerationItem113.MemberName = "20 minutes"
        EnumerationItem113.NumericValue = 1200.0R
        EnumerationItem114.AssociatedImage = Nothing
        EnumerationItem114.CustomName = "25 minutes"
        EnumerationItem114.MemberName = "25 minutes"
        EnumerationItem114.NumericValue = 1500.0R
        EnumerationItem115.AssociatedImage = Nothing
        EnumerationItem115.CustomName = "30 minutes"
        EnumerationItem115.MemberName = "30 minutes"
        EnumerationItem115.NumericValue = 1800.0R
        EnumerationItem116.AssociatedImage = Nothing
        EnumerationItem116.CustomName = "35 minutes"
        EnumerationItem116.MemberName = "35 minutes"
        EnumerationItem116.NumericValue = 2100.0R
        EnumerationItem117.AssociatedImage = Nothing
        EnumerationItem117.CustomName = "40 minutes"
        EnumerationItem117.MemberName = "40 minutes"
        EnumerationItem117.NumericValue = 2400.0R
        EnumerationItem118.AssociatedImage = Nothing
        EnumerationItem118.CustomName = "45 minutes"
        EnumerationItem118.MemberName = "45 minutes"
        EnumerationItem118.NumericValue = 2700.0R
        EnumerationItem119.AssociatedImage = Nothing
        EnumerationItem119.CustomName = "50 minutes"
        EnumerationItem119.MemberName = "50 minutes"
        EnumerationItem119.NumericValue = 3000.0R
        EnumerationItem120.AssociatedImage = Nothing
        EnumerationItem120.CustomName = "55 minutes"
        EnumerationItem120.MemberName = "55 minutes"
        EnumerationItem120.NumericValue = 3300.0R
        EnumerationItem121.AssociatedImage = Nothing
        EnumerationItem121.CustomName = "60 minutes"
        EnumerationItem121.MemberName = "60 minutes"
        EnumerationItem121.NumericValue = 3600.0R
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem95)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem96)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem97)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem98)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem99)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem100)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem101)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem102)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem103)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem104)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem105)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem106)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem107)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem108)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem109)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem110)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem111)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem112)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem113)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem114)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem115)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem116)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem117)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem118)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem119)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem120)
        Me.EnumPropertyEditor13.CustomEnumItems.Add(EnumerationItem121)
        Me.EnumPropertyEditor13.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor13.EditingControlWidth = 85
        Me.EnumPropertyEditor13.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor13.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor13.Location = New System.Drawing.Point(0, 133)
        Me.EnumPropertyEditor13.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor13.Name = "EnumPropertyEditor13"
        Me.EnumPropertyEditor13.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor13.PropertyName = "Timeout:"
        Me.EnumPropertyEditor13.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor13.TabIndex = 112
        Me.BooleanPropertyEditor17.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor17.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.BooleanPropertyEditor17.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor17.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor17.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor17.Location = New System.Drawing.Point(280, 106)
        Me.BooleanPropertyEditor17.Name = "BooleanPropertyEditor17"
        Me.BooleanPropertyEditor17.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor17.PropertyNameVisible = False
        Me.BooleanPropertyEditor17.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor17.TabIndex = 111
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(296, 112)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(93, 13)
        Me.Label20.TabIndex = 110
        Me.Label20.Text = "Reverse condition"
        Me.epeEditDateTimeConditions.AutoResizePropertyNameInContainer = True
        Me.epeEditDateTimeConditions.AutoSizeEditingControl = False
        Me.epeEditDateTimeConditions.AutoSizePropertyName = False
        Me.epeEditDateTimeConditions.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEditDateTimeConditions.DesignEditingControlsLeftOffset = 88
        Me.epeEditDateTimeConditions.EditingControlWidth = 175
        Me.epeEditDateTimeConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeConditions.Location = New System.Drawing.Point(0, 106)
        Me.epeEditDateTimeConditions.Name = "epeEditDateTimeConditions"
        Me.epeEditDateTimeConditions.ObjectQuery = "ConditionValue"
        Me.epeEditDateTimeConditions.PropertyName = "Condition:"
        Me.epeEditDateTimeConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeEditDateTimeConditions.TabIndex = 109
        Me.epeEditDateTimeTextSection.AutoResizePropertyNameInContainer = True
        Me.epeEditDateTimeTextSection.AutoSizeEditingControl = False
        Me.epeEditDateTimeTextSection.AutoSizePropertyName = False
        Me.epeEditDateTimeTextSection.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEditDateTimeTextSection.DesignEditingControlsLeftOffset = 88
        Me.epeEditDateTimeTextSection.EditingControlWidth = 175
        Me.epeEditDateTimeTextSection.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeTextSection.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeTextSection.Location = New System.Drawing.Point(0, 0)
        Me.epeEditDateTimeTextSection.Name = "epeEditDateTimeTextSection"
        Me.epeEditDateTimeTextSection.ObjectQuery = "TextSectionData"
        Me.epeEditDateTimeTextSection.PropertyName = "Text section:"
        Me.epeEditDateTimeTextSection.Size = New System.Drawing.Size(280, 25)
        Me.epeEditDateTimeTextSection.TabIndex = 108
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(296, 6)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(87, 13)
        Me.Label19.TabIndex = 107
        Me.Label19.Text = "Blink text section"
        Me.BooleanPropertyEditor16.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor16.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.BooleanPropertyEditor16.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor16.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor16.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor16.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor16.Name = "BooleanPropertyEditor16"
        Me.BooleanPropertyEditor16.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor16.PropertyName = "Blink"
        Me.BooleanPropertyEditor16.PropertyNameVisible = False
        Me.BooleanPropertyEditor16.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor16.TabIndex = 106
        Me.utabpScene.Controls.Add(Me.ogbIconsSelection)
        Me.utabpScene.Controls.Add(Me.ogbSceneParameters)
        Me.utabpScene.Location = New System.Drawing.Point(0, 0)
        Me.utabpScene.Name = "utabpScene"
        Me.utabpScene.Size = New System.Drawing.Size(559, 464)
        '
        'ogbIconsSelection
        '
        Me.ogbIconsSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbIconsSelection.Controls.Add(Me.SmartVueIconSelection)
        Me.ogbIconsSelection.InheritObject = False
        Me.ogbIconsSelection.Location = New System.Drawing.Point(0, 278)
        Me.ogbIconsSelection.Name = "ogbIconsSelection"
        Me.ogbIconsSelection.Size = New System.Drawing.Size(556, 184)
        Me.ogbIconsSelection.TabIndex = MaximumEnumerationMembers
        Me.ogbIconsSelection.TabStop = False
        Me.ogbIconsSelection.Text = "Icons Selection"
        '
        'SmartVueIconSelection
        '
        Me.SmartVueIconSelection.Location = New System.Drawing.Point(9, 24)
        Me.SmartVueIconSelection.Name = "SmartVueIconSelection"
        Me.SmartVueIconSelection.Size = New System.Drawing.Size(515, 148)
        Me.SmartVueIconSelection.TabIndex = 53
        '
        'ogbSceneParameters
        '
        Me.ogbSceneParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbSceneParameters.Controls.Add(Me.utabFunction)
        Me.ogbSceneParameters.InheritObject = False
        Me.ogbSceneParameters.Location = New System.Drawing.Point(0, 0)
        Me.ogbSceneParameters.Name = "ogbSceneParameters"
        Me.ogbSceneParameters.Size = New System.Drawing.Size(556, 272)
        Me.ogbSceneParameters.TabIndex = 14
        Me.ogbSceneParameters.TabStop = False
        '
        'utabFunction
        '
        Me.utabFunction.Controls.Add(Me.UltraTabSharedControlsPage2)
        Me.utabFunction.Controls.Add(Me.utabDisplayOrEdit)
        Me.utabFunction.Controls.Add(Me.utabPasswordValidation)
        Me.utabFunction.Controls.Add(Me.utabChangeRegister)
        Me.utabFunction.Controls.Add(Me.utabShowHardwareInfo)
        Me.utabFunction.Controls.Add(Me.utabSelectStringEnum)
        Me.utabFunction.Controls.Add(Me.utabSelectValueEnum)
        Me.utabFunction.Controls.Add(Me.utabSelectGroupEnum)
        Me.utabFunction.Controls.Add(Me.utabEditDateTime)
        Me.utabFunction.Location = New System.Drawing.Point(14, 26)
        Me.utabFunction.Name = "utabFunction"
        Me.utabFunction.SharedControlsPage = Me.UltraTabSharedControlsPage2
        Me.utabFunction.Size = New System.Drawing.Size(516, 239)
        Me.utabFunction.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Wizard
        Me.utabFunction.TabIndex = 36
        UltraTab16.TabPage = Me.utabDisplayOrEdit
        UltraTab16.Text = "tab1"
        UltraTab21.TabPage = Me.utabPasswordValidation
        UltraTab21.Text = "tab4"
        UltraTab23.TabPage = Me.utabChangeRegister
        UltraTab23.Text = "tab6"
        UltraTab25.TabPage = Me.utabShowHardwareInfo
        UltraTab25.Text = "tab7"
        UltraTab26.TabPage = Me.utabSelectStringEnum
        UltraTab26.Text = "tab8"
        UltraTab27.TabPage = Me.utabSelectValueEnum
        UltraTab27.Text = "tab9"
        UltraTab28.TabPage = Me.utabSelectGroupEnum
        UltraTab28.Text = "tab10"
        UltraTab29.TabPage = Me.utabEditDateTime
        UltraTab29.Text = "tab2"
        Me.utabFunction.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab16, UltraTab21, UltraTab23, UltraTab25, UltraTab26, UltraTab27, UltraTab28, UltraTab29})
        '
        'UltraTabSharedControlsPage2
        '
        Me.UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
        Me.UltraTabSharedControlsPage2.Size = New System.Drawing.Size(516, 239)
        '
        'utabpSubMenu
        '
        Me.utabpSubMenu.Controls.Add(Me.ogbSceneMenu)
        Me.utabpSubMenu.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabpSubMenu.Name = "utabpSubMenu"
        Me.utabpSubMenu.Size = New System.Drawing.Size(559, 464)
        '
        'ogbSceneMenu
        '
        Me.ogbSceneMenu.Controls.Add(Me.Label16)
        Me.ogbSceneMenu.Controls.Add(Me.BooleanPropertyEditor14)
        Me.ogbSceneMenu.Controls.Add(Me.epeMenuSceneCondition)
        Me.ogbSceneMenu.Controls.Add(Me.EnumPropertyEditor10)
        Me.ogbSceneMenu.Controls.Add(Me.tpeSceneMenuText)
        Me.ogbSceneMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbSceneMenu.InheritObject = False
        Me.ogbSceneMenu.Location = New System.Drawing.Point(0, 0)
        Me.ogbSceneMenu.Name = "ogbSceneMenu"
        Me.ogbSceneMenu.Size = New System.Drawing.Size(559, 464)
        Me.ogbSceneMenu.TabIndex = MaximumEnumerationMembers
        Me.ogbSceneMenu.TabStop = False
        Me.ogbSceneMenu.Text = "Menu Scene"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(309, 57)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(93, 13)
        Me.Label16.TabIndex = 67
        Me.Label16.Text = "Reverse condition"
        '
        'BooleanPropertyEditor14
        '
        Me.BooleanPropertyEditor14.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor14.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.BooleanPropertyEditor14.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor14.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor14.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor14.Location = New System.Drawing.Point(293, 51)
        Me.BooleanPropertyEditor14.Name = "BooleanPropertyEditor14"
        Me.BooleanPropertyEditor14.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor14.PropertyNameVisible = False
        Me.BooleanPropertyEditor14.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor14.TabIndex = 66
        '
        'epeMenuSceneCondition
        '
        Me.epeMenuSceneCondition.AutoResizePropertyNameInContainer = True
        Me.epeMenuSceneCondition.AutoSizeEditingControl = False
        Me.epeMenuSceneCondition.AutoSizePropertyName = False
        Me.epeMenuSceneCondition.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeMenuSceneCondition.DesignEditingControlsLeftOffset = 88
        Me.epeMenuSceneCondition.EditingControlWidth = 175
        Me.epeMenuSceneCondition.EditionBackColor = System.Drawing.Color.Empty
        Me.epeMenuSceneCondition.EditionForeColor = System.Drawing.Color.Empty
        Me.epeMenuSceneCondition.Location = New System.Drawing.Point(14, 51)
        Me.epeMenuSceneCondition.Name = "epeMenuSceneCondition"
        Me.epeMenuSceneCondition.ObjectQuery = "ConditionValue"
        Me.epeMenuSceneCondition.PropertyName = "Condition:"
        Me.epeMenuSceneCondition.Size = New System.Drawing.Size(280, 25)
        Me.epeMenuSceneCondition.TabIndex = 65
        '
        'EnumPropertyEditor10
        '
        Me.EnumPropertyEditor10.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor10.AutoSizePropertyName = False
        Me.EnumPropertyEditor10.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        EnumerationItem122.AssociatedImage = Nothing
        EnumerationItem122.CustomName = "No Timeout"
        EnumerationItem122.MemberName = "No Timeout"
        EnumerationItem122.NumericValue = 0.0R
        EnumerationItem123.AssociatedImage = Nothing
        EnumerationItem123.CustomName = "3 seconds"
        EnumerationItem123.MemberName = "3 seconds"
        EnumerationItem123.NumericValue = 3.0R
        EnumerationItem124.AssociatedImage = Nothing
        EnumerationItem124.CustomName = "5 seconds"
        EnumerationItem124.MemberName = "5 seconds"
        EnumerationItem124.NumericValue = 5.0R
        EnumerationItem125.AssociatedImage = Nothing
        EnumerationItem125.CustomName = "10 seconds"
        EnumerationItem125.MemberName = "10 seconds"
        EnumerationItem125.NumericValue = 10.0R
        EnumerationItem126.AssociatedImage = Nothing
        EnumerationItem126.CustomName = "15 seconds"
        EnumerationItem126.MemberName = "15 seconds"
        EnumerationItem126.NumericValue = 15.0R
        EnumerationItem127.AssociatedImage = Nothing
        EnumerationItem127.CustomName = "20 seconds"
        EnumerationItem127.MemberName = "20 seconds"
        EnumerationItem127.NumericValue = 20.0R
        EnumerationItem128.AssociatedImage = Nothing
        EnumerationItem128.CustomName = "25 seconds"
        EnumerationItem128.MemberName = "25 seconds"
        EnumerationItem128.NumericValue = 25.0R
        EnumerationItem129.AssociatedImage = Nothing
        EnumerationItem129.CustomName = "30 seconds"
        EnumerationItem129.MemberName = "30 seconds"
        EnumerationItem129.NumericValue = 30.0R
        EnumerationItem130.AssociatedImage = Nothing
        EnumerationItem130.CustomName = "35 seconds"
        EnumerationItem130.MemberName = "35 seconds"
        EnumerationItem130.NumericValue = 35.0R
        EnumerationItem131.AssociatedImage = Nothing
        EnumerationItem131.CustomName = "40 seconds"
        EnumerationItem131.MemberName = "40 seconds"
        EnumerationItem131.NumericValue = 40.0R
        EnumerationItem132.AssociatedImage = Nothing
        EnumerationItem132.CustomName = "45 seconds"
        EnumerationItem132.MemberName = "45 seconds"
        EnumerationItem132.NumericValue = 45.0R
        EnumerationItem133.AssociatedImage = Nothing
        EnumerationItem133.CustomName = "50 seconds"
        EnumerationItem133.MemberName = "50 seconds"
        EnumerationItem133.NumericValue = 50.0R
        EnumerationItem134.AssociatedImage = Nothing
        EnumerationItem134.CustomName = "55 seconds"
        EnumerationItem134.MemberName = "55 seconds"
        EnumerationItem134.NumericValue = 55.0R
        EnumerationItem135.AssociatedImage = Nothing
        EnumerationItem135.CustomName = "60 seconds"
        EnumerationItem135.MemberName = "60 seconds"
        EnumerationItem135.NumericValue = 60.0R
        EnumerationItem136.AssociatedImage = Nothing
        EnumerationItem136.CustomName = "3 minutes"
        EnumerationItem136.MemberName = "3 minutes"
        EnumerationItem136.NumericValue = 180.0R
        EnumerationItem137.AssociatedImage = Nothing
        EnumerationItem137.CustomName = "5 minutes"
        EnumerationItem137.MemberName = "5 minutes"
        EnumerationItem137.NumericValue = 300.0R
        EnumerationItem138.AssociatedImage = Nothing
        EnumerationItem138.CustomName = "10 minutes"
        EnumerationItem138.MemberName = "10 minutes"
        EnumerationItem138.NumericValue = 600.0R
        EnumerationItem139.AssociatedImage = Nothing
        EnumerationItem139.CustomName = "15 minutes"
        EnumerationItem139.MemberName = "15 minutes"
        EnumerationItem139.NumericValue = 900.0R
        EnumerationItem140.AssociatedImage = Nothing
        EnumerationItem140.CustomName = "20 minutes"
        EnumerationItem140.MemberName = "20 minutes"
        EnumerationItem140.NumericValue = 1200.0R
        EnumerationItem141.AssociatedImage = Nothing
        EnumerationItem141.CustomName = "25 minutes"
        EnumerationItem141.MemberName = "25 minutes"
        EnumerationItem141.NumericValue = 1500.0R
        EnumerationItem142.AssociatedImage = Nothing
        EnumerationItem142.CustomName = "30 minutes"
        EnumerationItem142.MemberName = "30 minutes"
        EnumerationItem142.NumericValue = 1800.0R
        EnumerationItem143.AssociatedImage = Nothing
        EnumerationItem143.CustomName = "35 minutes"
        EnumerationItem143.MemberName = "35 minutes"
        EnumerationItem143.NumericValue = 2100.0R
        EnumerationItem144.AssociatedImage = Nothing
        EnumerationItem144.CustomName = "40 minutes"
        EnumerationItem144.MemberName = "40 minutes"
        EnumerationItem144.NumericValue = 2400.0R
        EnumerationItem145.AssociatedImage = Nothing
        EnumerationItem145.CustomName = "45 minutes"
        EnumerationItem145.MemberName = "45 minutes"
        EnumerationItem145.NumericValue = 2700.0R
        EnumerationItem146.AssociatedImage = Nothing
        EnumerationItem146.CustomName = "50 minutes"
        EnumerationItem146.MemberName = "50 minutes"
        EnumerationItem146.NumericValue = 3000.0R
        EnumerationItem147.AssociatedImage = Nothing
        EnumerationItem147.CustomName = "55 minutes"
        EnumerationItem147.MemberName = "55 minutes"
        EnumerationItem147.NumericValue = 3300.0R
        EnumerationItem148.AssociatedImage = Nothing
        EnumerationItem148.CustomName = "60 minutes"
        EnumerationItem148.MemberName = "60 minutes"
        EnumerationItem148.NumericValue = 3600.0R
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem122)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem123)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem124)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem125)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem126)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem127)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem128)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem129)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem130)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem131)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem132)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem133)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem134)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem135)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem136)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem137)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem138)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem139)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem140)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem141)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem142)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem143)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem144)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem145)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem146)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem147)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(EnumerationItem148)
        Me.EnumPropertyEditor10.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor10.EditingControlWidth = 85
        Me.EnumPropertyEditor10.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor10.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor10.Location = New System.Drawing.Point(14, 77)
        Me.EnumPropertyEditor10.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor10.Name = "EnumPropertyEditor10"
        Me.EnumPropertyEditor10.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor10.PropertyName = "Timeout:"
        Me.EnumPropertyEditor10.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor10.TabIndex = 64
        '
        'tpeSceneMenuText
        '
        Me.tpeSceneMenuText.AllowEmptyString = True
        Me.tpeSceneMenuText.AutoResizePropertyNameInContainer = True
        Me.tpeSceneMenuText.AutoSizePropertyName = False
        Me.tpeSceneMenuText.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.tpeSceneMenuText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tpeSceneMenuText.DesignEditingControlsLeftOffset = 88
        Me.tpeSceneMenuText.EditingControlWidth = 175
        Me.tpeSceneMenuText.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeSceneMenuText.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeSceneMenuText.Location = New System.Drawing.Point(14, 26)
        Me.tpeSceneMenuText.MaxLength = 16
        Me.tpeSceneMenuText.Name = "tpeSceneMenuText"
        Me.tpeSceneMenuText.ObjectQuery = "Text"
        Me.tpeSceneMenuText.PropertyName = "Text:"
        Me.tpeSceneMenuText.Size = New System.Drawing.Size(322, 25)
        Me.tpeSceneMenuText.TabIndex = 43
        '
        'utabValueRegister
        '
        Me.utabValueRegister.Controls.Add(Me.ogbValueRegister)
        Me.utabValueRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabValueRegister.Name = "utabValueRegister"
        Me.utabValueRegister.Size = New System.Drawing.Size(559, 464)
        '
        'ogbValueRegister
        '
        Me.ogbValueRegister.Controls.Add(Me.npeValueRegisterWritePriority)
        Me.ogbValueRegister.Controls.Add(Me.epeValueRegisterBacnetObj)
        Me.ogbValueRegister.Controls.Add(Me.epeUnit)
        Me.ogbValueRegister.Controls.Add(Me.npeDefault)
        Me.ogbValueRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbValueRegister.InheritObject = False
        Me.ogbValueRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbValueRegister.Name = "ogbValueRegister"
        Me.ogbValueRegister.Size = New System.Drawing.Size(559, 464)
        Me.ogbValueRegister.TabIndex = 0
        Me.ogbValueRegister.TabStop = False
        Me.ogbValueRegister.Text = "Numeric Value"
        '
        'npeValueRegisterWritePriority
        '
        Me.npeValueRegisterWritePriority.AutoResizePropertyNameInContainer = True
        Me.npeValueRegisterWritePriority.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.npeValueRegisterWritePriority.EditingControlWidth = 60
        Me.npeValueRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
        Me.npeValueRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
        Me.npeValueRegisterWritePriority.InheritObject = False
        Me.npeValueRegisterWritePriority.Location = New System.Drawing.Point(14, 111)
        Me.npeValueRegisterWritePriority.MaximumValue = 16.0R
        Me.npeValueRegisterWritePriority.MinimumValue = 1.0R
        Me.npeValueRegisterWritePriority.Name = "npeValueRegisterWritePriority"
        Me.npeValueRegisterWritePriority.NumericFormat = "0"
        Me.npeValueRegisterWritePriority.ObjectQuery = "WritePriority"
        Me.npeValueRegisterWritePriority.PropertyName = "Write priority:"
        Me.npeValueRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
        Me.npeValueRegisterWritePriority.TabIndex = 53
        Me.npeValueRegisterWritePriority.UnitsDisplayMode = Network.Win.UnitsDisplayMode.FullName
        '
        'epeValueRegisterBacnetObj
        '
        Me.epeValueRegisterBacnetObj.AutoResizePropertyNameInContainer = True
        Me.epeValueRegisterBacnetObj.AutoSizeEditingControl = False
        Me.epeValueRegisterBacnetObj.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeValueRegisterBacnetObj.EditingControlWidth = 200
        Me.epeValueRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
        Me.epeValueRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
        Me.epeValueRegisterBacnetObj.InheritObject = False
        Me.epeValueRegisterBacnetObj.Location = New System.Drawing.Point(14, 82)
        Me.epeValueRegisterBacnetObj.Name = "epeValueRegisterBacnetObj"
        Me.epeValueRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
        Me.epeValueRegisterBacnetObj.PropertyName = "Link to BACnet object:"
        Me.epeValueRegisterBacnetObj.Size = New System.Drawing.Size(368, 25)
        Me.epeValueRegisterBacnetObj.TabIndex = 52
        '
        'epeUnit
        '
        Me.epeUnit.AutoResizePropertyNameInContainer = True
        Me.epeUnit.AutoSizeEditingControl = False
        Me.epeUnit.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeUnit.EditingControlWidth = 200
        Me.epeUnit.EditionBackColor = System.Drawing.Color.Empty
        Me.epeUnit.EditionForeColor = System.Drawing.Color.Empty
        Me.epeUnit.Location = New System.Drawing.Point(14, 26)
        Me.epeUnit.Name = "epeUnit"
        Me.epeUnit.ObjectQuery = "Unit"
        Me.epeUnit.PropertyName = "Unit:"
        Me.epeUnit.Size = New System.Drawing.Size(347, 25)
        Me.epeUnit.TabIndex = 51
        '
        'npeDefault
        '
        Me.npeDefault.AutoResizePropertyNameInContainer = True
        Me.npeDefault.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.npeDefault.EditingControlWidth = 60
        Me.npeDefault.EditionBackColor = System.Drawing.Color.Empty
        Me.npeDefault.EditionForeColor = System.Drawing.Color.Empty
        Me.npeDefault.Location = New System.Drawing.Point(14, 54)
        Me.npeDefault.MaximumValue = 3.4028234663852886E+38R
        Me.npeDefault.MinimumValue = -3.4028234663852886E+38R
        Me.npeDefault.Name = "npeDefault"
        Me.npeDefault.ObjectQuery = "DefaultValue"
        Me.npeDefault.PropertyName = "Default value:"
        Me.npeDefault.RangeVisible = False
        Me.npeDefault.Size = New System.Drawing.Size(280, 25)
        Me.npeDefault.TabIndex = 49
        Me.npeDefault.UnitsDisplayMode = Network.Win.UnitsDisplayMode.FullName
        '
        'utabEnumerations
        '
        Me.utabEnumerations.Controls.Add(Me.ogbEnumeration)
        Me.utabEnumerations.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabEnumerations.Name = "utabEnumerations"
        Me.utabEnumerations.Size = New System.Drawing.Size(559, 464)
        '
        'ogbEnumeration
        '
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
        '
        'npeStartBase
        '
        Me.npeStartBase.AutoResizePropertyNameInContainer = True
        Me.npeStartBase.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.npeStartBase.EditingControlWidth = 60
        Me.npeStartBase.EditionBackColor = System.Drawing.Color.Empty
        Me.npeStartBase.EditionForeColor = System.Drawing.Color.Empty
        Me.npeStartBase.Location = New System.Drawing.Point(14, 26)
        Me.npeStartBase.MaximumValue = 100.0R
        Me.npeStartBase.MinimumValue = -100.0R
        Me.npeStartBase.Name = "npeStartBase"
        Me.npeStartBase.NumericFormat = "0"
        Me.npeStartBase.ObjectQuery = "StartBase"
        Me.npeStartBase.PropertyName = "Start value:"
        Me.npeStartBase.Size = New System.Drawing.Size(280, 25)
        Me.npeStartBase.TabIndex = 54
        Me.npeStartBase.UnitsDisplayMode = Network.Win.UnitsDisplayMode.FullName
        '
        'dgvEnumMembers
        '
        Me.dgvEnumMembers.AllowUserToAddRows = False
        Me.dgvEnumMembers.AllowUserToDeleteRows = False
        Me.dgvEnumMembers.AllowUserToResizeColumns = False
        Me.dgvEnumMembers.AllowUserToResizeRows = False
        Me.dgvEnumMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        '
        'MemberValue
        '
        Me.MemberValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.GrayText
        Me.MemberValue.DefaultCellStyle = DataGridViewCellStyle4
        Me.MemberValue.HeaderText = "Value"
        Me.MemberValue.Name = "MemberValue"
        Me.MemberValue.ReadOnly = True
        Me.MemberValue.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MemberValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.MemberValue.Width = 85
        '
        'MemberName
        '
        Me.MemberName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.MemberName.HeaderText = "Name"
        Me.MemberName.MaxInputLength = 16
        Me.MemberName.Name = "MemberName"
        Me.MemberName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MemberName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'utabCompilationErrors
        '
        Me.utabCompilationErrors.Controls.Add(Me.gbErrorList)
        Me.utabCompilationErrors.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabCompilationErrors.Name = "utabCompilationErrors"
        Me.utabCompilationErrors.Size = New System.Drawing.Size(559, 464)
        '
        'gbErrorList
        '
        Me.gbErrorList.Controls.Add(Me.dgvCompilationErrors)
        Me.gbErrorList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbErrorList.Location = New System.Drawing.Point(0, 0)
        Me.gbErrorList.Name = "gbErrorList"
        Me.gbErrorList.Size = New System.Drawing.Size(559, 464)
        Me.gbErrorList.TabIndex = 18
        Me.gbErrorList.TabStop = False
        '
        'dgvCompilationErrors
        '
        Me.dgvCompilationErrors.AllowUserToAddRows = False
        Me.dgvCompilationErrors.AllowUserToDeleteRows = False
        Me.dgvCompilationErrors.AllowUserToResizeRows = False
        Me.dgvCompilationErrors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        '
        'Scene
        '
        Me.Scene.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Scene.HeaderText = "Object name"
        Me.Scene.Name = "Scene"
        Me.Scene.ReadOnly = True
        Me.Scene.Width = 92
        '
        'Description
        '
        Me.Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        '
        'utabConditions
        '
        Me.utabConditions.Controls.Add(Me.ogbConditions)
        Me.utabConditions.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabConditions.Name = "utabConditions"
        Me.utabConditions.Size = New System.Drawing.Size(559, 464)
        '
        'ogbConditions
        '
        Me.ogbConditions.Controls.Add(Me.Label18)
        Me.ogbConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbConditions.InheritObject = False
        Me.ogbConditions.Location = New System.Drawing.Point(0, 0)
        Me.ogbConditions.Name = "ogbConditions"
        Me.ogbConditions.Size = New System.Drawing.Size(559, 464)
        Me.ogbConditions.TabIndex = 18
        Me.ogbConditions.TabStop = False
        Me.ogbConditions.Text = "Condition"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(17, 29)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(234, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Condition objects does not require configuration."
        '
        'utabEnumRegister
        '
        Me.utabEnumRegister.Controls.Add(Me.ogbEnumRegister)
        Me.utabEnumRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabEnumRegister.Name = "utabEnumRegister"
        Me.utabEnumRegister.Size = New System.Drawing.Size(559, 464)
        '
        'ogbEnumRegister
        '
        Me.ogbEnumRegister.Controls.Add(Me.FlowLayoutPanel1)
        Me.ogbEnumRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbEnumRegister.InheritObject = False
        Me.ogbEnumRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbEnumRegister.Name = "ogbEnumRegister"
        Me.ogbEnumRegister.Size = New System.Drawing.Size(559, 464)
        Me.ogbEnumRegister.TabIndex = 1
    End Sub

End Class
