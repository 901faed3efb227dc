Partial Class IPSmartVueSceneConfigurator
    Inherits Win.Controls.ScalableUserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim TimeoutEnumItem2 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem3 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem4 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem5 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem6 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem7 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem8 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem9 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem10 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem11 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem12 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem13 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem14 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem15 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem16 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem17 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem18 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem19 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem20 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem21 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem22 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem23 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem24 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem25 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem26 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem27 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem28 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem29 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem30 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem31 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem32 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem33 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem34 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem35 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem36 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem37 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem38 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem39 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem40 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem41 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem42 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem43 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem44 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem45 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem46 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem47 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem48 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem49 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem50 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem51 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem52 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem53 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem54 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem55 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem56 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem57 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem58 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem59 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem60 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem61 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem62 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem63 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem64 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem65 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem66 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem67 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem68 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem69 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem70 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem71 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem72 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem73 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem74 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem75 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem76 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem77 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem78 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem79 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem80 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem81 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim TimeoutEnumItem82 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        TimeoutEnumItem2.AssociatedImage = Nothing
        TimeoutEnumItem2.CustomName = "No Timeout"
        TimeoutEnumItem2.MemberName = "No Timeout"
        TimeoutEnumItem2.NumericValue = CType(0, Double)
        TimeoutEnumItem3.AssociatedImage = Nothing
        TimeoutEnumItem3.CustomName = "3 seconds"
        TimeoutEnumItem3.MemberName = "3 seconds"
        TimeoutEnumItem3.NumericValue = CType(3, Double)
        TimeoutEnumItem4.AssociatedImage = Nothing
        TimeoutEnumItem4.CustomName = "5 seconds"
        TimeoutEnumItem4.MemberName = "5 seconds"
        TimeoutEnumItem4.NumericValue = CType(5, Double)
        TimeoutEnumItem5.AssociatedImage = Nothing
        TimeoutEnumItem5.CustomName = "10 seconds"
        TimeoutEnumItem5.MemberName = "10 seconds"
        TimeoutEnumItem5.NumericValue = CType(10, Double)
        TimeoutEnumItem6.AssociatedImage = Nothing
        TimeoutEnumItem6.CustomName = "15 seconds"
        TimeoutEnumItem6.MemberName = "15 seconds"
        TimeoutEnumItem6.NumericValue = CType(15, Double)
        TimeoutEnumItem7.AssociatedImage = Nothing
        TimeoutEnumItem7.CustomName = "20 seconds"
        TimeoutEnumItem7.MemberName = "20 seconds"
        TimeoutEnumItem7.NumericValue = CType(20, Double)
        TimeoutEnumItem8.AssociatedImage = Nothing
        TimeoutEnumItem8.CustomName = "25 seconds"
        TimeoutEnumItem8.MemberName = "25 seconds"
        TimeoutEnumItem8.NumericValue = CType(25, Double)
        TimeoutEnumItem9.AssociatedImage = Nothing
        TimeoutEnumItem9.CustomName = "30 seconds"
        TimeoutEnumItem9.MemberName = "30 seconds"
        TimeoutEnumItem9.NumericValue = CType(30, Double)
        TimeoutEnumItem10.AssociatedImage = Nothing
        TimeoutEnumItem10.CustomName = "35 seconds"
        TimeoutEnumItem10.MemberName = "35 seconds"
        TimeoutEnumItem10.NumericValue = CType(35, Double)
        TimeoutEnumItem11.AssociatedImage = Nothing
        TimeoutEnumItem11.CustomName = "40 seconds"
        TimeoutEnumItem11.MemberName = "40 seconds"
        TimeoutEnumItem11.NumericValue = CType(40, Double)
        TimeoutEnumItem12.AssociatedImage = Nothing
        TimeoutEnumItem12.CustomName = "45 seconds"
        TimeoutEnumItem12.MemberName = "45 seconds"
        TimeoutEnumItem12.NumericValue = CType(45, Double)
        TimeoutEnumItem13.AssociatedImage = Nothing
        TimeoutEnumItem13.CustomName = "50 seconds"
        TimeoutEnumItem13.MemberName = "50 seconds"
        TimeoutEnumItem13.NumericValue = CType(50, Double)
        TimeoutEnumItem14.AssociatedImage = Nothing
        TimeoutEnumItem14.CustomName = "55 seconds"
        TimeoutEnumItem14.MemberName = "55 seconds"
        TimeoutEnumItem14.NumericValue = CType(55, Double)
        TimeoutEnumItem15.AssociatedImage = Nothing
        TimeoutEnumItem15.CustomName = "60 seconds"
        TimeoutEnumItem15.MemberName = "60 seconds"
        TimeoutEnumItem15.NumericValue = CType(60, Double)
        TimeoutEnumItem16.AssociatedImage = Nothing
        TimeoutEnumItem16.CustomName = "3 minutes"
        TimeoutEnumItem16.MemberName = "3 minutes"
        TimeoutEnumItem16.NumericValue = CType(180, Double)
        TimeoutEnumItem17.AssociatedImage = Nothing
        TimeoutEnumItem17.CustomName = "5 minutes"
        TimeoutEnumItem17.MemberName = "5 minutes"
        TimeoutEnumItem17.NumericValue = CType(300, Double)
        TimeoutEnumItem18.AssociatedImage = Nothing
        TimeoutEnumItem18.CustomName = "10 minutes"
        TimeoutEnumItem18.MemberName = "10 minutes"
        TimeoutEnumItem18.NumericValue = CType(600, Double)
        TimeoutEnumItem19.AssociatedImage = Nothing
        TimeoutEnumItem19.CustomName = "15 minutes"
        TimeoutEnumItem19.MemberName = "15 minutes"
        TimeoutEnumItem19.NumericValue = CType(900, Double)
        TimeoutEnumItem20.AssociatedImage = Nothing
        TimeoutEnumItem20.CustomName = "20 minutes"
        TimeoutEnumItem20.MemberName = "20 minutes"
        TimeoutEnumItem20.NumericValue = CType(1200, Double)
        TimeoutEnumItem21.AssociatedImage = Nothing
        TimeoutEnumItem21.CustomName = "25 minutes"
        TimeoutEnumItem21.MemberName = "25 minutes"
        TimeoutEnumItem21.NumericValue = CType(1500, Double)
        TimeoutEnumItem22.AssociatedImage = Nothing
        TimeoutEnumItem22.CustomName = "30 minutes"
        TimeoutEnumItem22.MemberName = "30 minutes"
        TimeoutEnumItem22.NumericValue = CType(1800, Double)
        TimeoutEnumItem23.AssociatedImage = Nothing
        TimeoutEnumItem23.CustomName = "35 minutes"
        TimeoutEnumItem23.MemberName = "35 minutes"
        TimeoutEnumItem23.NumericValue = CType(2100, Double)
        TimeoutEnumItem24.AssociatedImage = Nothing
        TimeoutEnumItem24.CustomName = "40 minutes"
        TimeoutEnumItem24.MemberName = "40 minutes"
        TimeoutEnumItem24.NumericValue = CType(2400, Double)
        TimeoutEnumItem25.AssociatedImage = Nothing
        TimeoutEnumItem25.CustomName = "45 minutes"
        TimeoutEnumItem25.MemberName = "45 minutes"
        TimeoutEnumItem25.NumericValue = CType(2700, Double)
        TimeoutEnumItem26.AssociatedImage = Nothing
        TimeoutEnumItem26.CustomName = "50 minutes"
        TimeoutEnumItem26.MemberName = "50 minutes"
        TimeoutEnumItem26.NumericValue = CType(3000, Double)
        TimeoutEnumItem27.AssociatedImage = Nothing
        TimeoutEnumItem27.CustomName = "55 minutes"
        TimeoutEnumItem27.MemberName = "55 minutes"
        TimeoutEnumItem27.NumericValue = CType(3300, Double)
        TimeoutEnumItem28.AssociatedImage = Nothing
        TimeoutEnumItem28.CustomName = "60 minutes"
        TimeoutEnumItem28.MemberName = "60 minutes"
        TimeoutEnumItem28.NumericValue = CType(3600, Double)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem2)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem3)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem4)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem5)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem6)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem7)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem8)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem9)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem10)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem11)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem12)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem13)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem14)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem15)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem16)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem17)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem18)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem19)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem20)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem21)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem22)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem23)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem24)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem25)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem26)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem27)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(TimeoutEnumItem28)
        Me.EnumPropertyEditor5.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor5.EditingControlWidth = 85
        Me.EnumPropertyEditor5.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor5.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor5.Location = New System.Drawing.Point(0, 79)
        Me.EnumPropertyEditor5.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor5.Name = "EnumPropertyEditor5"
        Me.EnumPropertyEditor5.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor5.PropertyName = "Timeout:"
        Me.EnumPropertyEditor5.Size = New System.Drawing.Size(266, 25)
        Me.EnumPropertyEditor5.TabIndex = 64
        '
        'epePasswordTextSection
        '
        Me.epePasswordTextSection.AutoResizePropertyNameInContainer = True
        Me.epePasswordTextSection.AutoSizeEditingControl = False
        Me.epePasswordTextSection.AutoSizePropertyName = False
        Me.epePasswordTextSection.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epePasswordTextSection.DesignEditingControlsLeftOffset = 88
        Me.epePasswordTextSection.EditingControlWidth = 175
        Me.epePasswordTextSection.EditionBackColor = System.Drawing.Color.Empty
        Me.epePasswordTextSection.EditionForeColor = System.Drawing.Color.Empty
        Me.epePasswordTextSection.Location = New System.Drawing.Point(0, 0)
        Me.epePasswordTextSection.Name = "epePasswordTextSection"
        Me.epePasswordTextSection.ObjectQuery = "TextSectionData"
        Me.epePasswordTextSection.PropertyName = "Text section:"
        Me.epePasswordTextSection.Size = New System.Drawing.Size(280, 25)
        Me.epePasswordTextSection.TabIndex = 53
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(296, 6)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 52
        Me.Label5.Text = "Blink text section"
        '
        'BooleanPropertyEditor4
        '
        Me.BooleanPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor4.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor4.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor4.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor4.Name = "BooleanPropertyEditor4"
        Me.BooleanPropertyEditor4.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor4.PropertyName = "Blink"
        Me.BooleanPropertyEditor4.PropertyNameVisible = False
        Me.BooleanPropertyEditor4.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor4.TabIndex = 51
        '
        'NumericPropertyEditor14
        '
        Me.NumericPropertyEditor14.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor14.AutoSizePropertyName = False
        Me.NumericPropertyEditor14.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.NumericPropertyEditor14.DesignEditingControlsLeftOffset = 88
        Me.NumericPropertyEditor14.EditingControlWidth = 85
        Me.NumericPropertyEditor14.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor14.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor14.Location = New System.Drawing.Point(0, 52)
        Me.NumericPropertyEditor14.MaximumValue = 19999.0R
        Me.NumericPropertyEditor14.MinimumValue = 0.0R
        Me.NumericPropertyEditor14.Name = "NumericPropertyEditor14"
        Me.NumericPropertyEditor14.NumericFormat = "0"
        Me.NumericPropertyEditor14.ObjectQuery = "Password"
        Me.NumericPropertyEditor14.PropertyName = "Password:"
        Me.NumericPropertyEditor14.Size = New System.Drawing.Size(266, 25)
        Me.NumericPropertyEditor14.TabIndex = 1
        Me.NumericPropertyEditor14.UnitsDisplayMode = Network.Win.UnitsDisplayMode.ShortName
        '
        'tpePasswordSceneText
        '
        Me.tpePasswordSceneText.AllowEmptyString = True
        Me.tpePasswordSceneText.AutoResizePropertyNameInContainer = True
        Me.tpePasswordSceneText.AutoSizePropertyName = False
        Me.tpePasswordSceneText.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.tpePasswordSceneText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tpePasswordSceneText.DesignEditingControlsLeftOffset = 88
        Me.tpePasswordSceneText.EditingControlWidth = 175
        Me.tpePasswordSceneText.EditionBackColor = System.Drawing.Color.Empty
        Me.tpePasswordSceneText.EditionForeColor = System.Drawing.Color.Empty
        Me.tpePasswordSceneText.Location = New System.Drawing.Point(0, 26)
        Me.tpePasswordSceneText.MaxLength = 16
        Me.tpePasswordSceneText.Name = "tpePasswordSceneText"
        Me.tpePasswordSceneText.ObjectQuery = "Text"
        Me.tpePasswordSceneText.PropertyName = "Text:"
        Me.tpePasswordSceneText.Size = New System.Drawing.Size(280, 25)
        Me.tpePasswordSceneText.TabIndex = 0
        '
        'utabChangeRegister
        '
        Me.utabChangeRegister.Controls.Add(Me.NumericPropertyEditor13)
        Me.utabChangeRegister.Controls.Add(Me.epeChangeRegisterValueRegisters)
        Me.utabChangeRegister.Controls.Add(Me.Label8)
        Me.utabChangeRegister.Controls.Add(Me.BooleanPropertyEditor9)
        Me.utabChangeRegister.Controls.Add(Me.epeChangeRegisterConditions)
        Me.utabChangeRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabChangeRegister.Name = "utabChangeRegister"
        Me.utabChangeRegister.Size = New System.Drawing.Size(516, 239)
        '
        'NumericPropertyEditor13
        '
        Me.NumericPropertyEditor13.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor13.AutoSizePropertyName = False
        Me.NumericPropertyEditor13.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.NumericPropertyEditor13.DesignEditingControlsLeftOffset = 88
        Me.NumericPropertyEditor13.EditingControlWidth = 85
        Me.NumericPropertyEditor13.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor13.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor13.Location = New System.Drawing.Point(0, 52)
        Me.NumericPropertyEditor13.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor13.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor13.Name = "NumericPropertyEditor13"
        Me.NumericPropertyEditor13.NumericFormat = "0"
        Me.NumericPropertyEditor13.ObjectQuery = "ChangeRegisterValue"
        Me.NumericPropertyEditor13.PropertyName = "Set value:"
        Me.NumericPropertyEditor13.Size = New System.Drawing.Size(266, 25)
        Me.NumericPropertyEditor13.TabIndex = 72
        Me.NumericPropertyEditor13.UnitsDisplayMode = Network.Win.UnitsDisplayMode.ShortName
        '
        'epeChangeRegisterValueRegisters
        '
        Me.epeChangeRegisterValueRegisters.AutoResizePropertyNameInContainer = True
        Me.epeChangeRegisterValueRegisters.AutoSizeEditingControl = False
        Me.epeChangeRegisterValueRegisters.AutoSizePropertyName = False
        Me.epeChangeRegisterValueRegisters.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeChangeRegisterValueRegisters.DesignEditingControlsLeftOffset = 88
        Me.epeChangeRegisterValueRegisters.EditingControlWidth = 175
        Me.epeChangeRegisterValueRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeChangeRegisterValueRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeChangeRegisterValueRegisters.Location = New System.Drawing.Point(0, 0)
        Me.epeChangeRegisterValueRegisters.Name = "epeChangeRegisterValueRegisters"
        Me.epeChangeRegisterValueRegisters.ObjectQuery = "SceneValue"
        Me.epeChangeRegisterValueRegisters.PropertyName = "Value:"
        Me.epeChangeRegisterValueRegisters.Size = New System.Drawing.Size(280, 25)
        Me.epeChangeRegisterValueRegisters.TabIndex = 71
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(296, 32)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(93, 13)
        Me.Label8.TabIndex = 70
        Me.Label8.Text = "Reverse condition"
        '
        'BooleanPropertyEditor9
        '
        Me.BooleanPropertyEditor9.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor9.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor9.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor9.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor9.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor9.Location = New System.Drawing.Point(280, 26)
        Me.BooleanPropertyEditor9.Name = "BooleanPropertyEditor9"
        Me.BooleanPropertyEditor9.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor9.PropertyNameVisible = False
        Me.BooleanPropertyEditor9.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor9.TabIndex = 69
        '
        'epeChangeRegisterConditions
        '
        Me.epeChangeRegisterConditions.AutoResizePropertyNameInContainer = True
        Me.epeChangeRegisterConditions.AutoSizeEditingControl = False
        Me.epeChangeRegisterConditions.AutoSizePropertyName = False
        Me.epeChangeRegisterConditions.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeChangeRegisterConditions.DesignEditingControlsLeftOffset = 88
        Me.epeChangeRegisterConditions.EditingControlWidth = 175
        Me.epeChangeRegisterConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeChangeRegisterConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeChangeRegisterConditions.Location = New System.Drawing.Point(0, 26)
        Me.epeChangeRegisterConditions.Name = "epeChangeRegisterConditions"
        Me.epeChangeRegisterConditions.ObjectQuery = "ConditionValue"
        Me.epeChangeRegisterConditions.PropertyName = "Condition:"
        Me.epeChangeRegisterConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeChangeRegisterConditions.TabIndex = 68
        '
        'utabShowHardwareInfo
        '
        Me.utabShowHardwareInfo.Controls.Add(Me.Label12)
        Me.utabShowHardwareInfo.Controls.Add(Me.BooleanPropertyEditor3)
        Me.utabShowHardwareInfo.Controls.Add(Me.epeHardwareInfoConditions)
        Me.utabShowHardwareInfo.Controls.Add(Me.EnumPropertyEditor6)
        Me.utabShowHardwareInfo.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabShowHardwareInfo.Name = "utabShowHardwareInfo"
        Me.utabShowHardwareInfo.Size = New System.Drawing.Size(516, 239)
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(296, 6)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(93, 13)
        Me.Label12.TabIndex = 67
        Me.Label12.Text = "Reverse condition"
        '
        'BooleanPropertyEditor3
        '
        Me.BooleanPropertyEditor3.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor3.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor3.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor3.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor3.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor3.PropertyNameVisible = False
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor3.TabIndex = 66
        '
        'epeHardwareInfoConditions
        '
        Me.epeHardwareInfoConditions.AutoResizePropertyNameInContainer = True
        Me.epeHardwareInfoConditions.AutoSizeEditingControl = False
        Me.epeHardwareInfoConditions.AutoSizePropertyName = False
        Me.epeHardwareInfoConditions.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeHardwareInfoConditions.DesignEditingControlsLeftOffset = 88
        Me.epeHardwareInfoConditions.EditingControlWidth = 175
        Me.epeHardwareInfoConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeHardwareInfoConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeHardwareInfoConditions.Location = New System.Drawing.Point(0, 0)
        Me.epeHardwareInfoConditions.Name = "epeHardwareInfoConditions"
        Me.epeHardwareInfoConditions.ObjectQuery = "ConditionValue"
        Me.epeHardwareInfoConditions.PropertyName = "Condition:"
        Me.epeHardwareInfoConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeHardwareInfoConditions.TabIndex = 65
        '
        'EnumPropertyEditor6
        '
        Me.EnumPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor6.AutoSizePropertyName = False
        Me.EnumPropertyEditor6.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        TimeoutEnumItem29.AssociatedImage = Nothing
        TimeoutEnumItem29.CustomName = "No Timeout"
        TimeoutEnumItem29.MemberName = "No Timeout"
        TimeoutEnumItem29.NumericValue = CType(0, Double)
        TimeoutEnumItem30.AssociatedImage = Nothing
        TimeoutEnumItem30.CustomName = "3 seconds"
        TimeoutEnumItem30.MemberName = "3 seconds"
        TimeoutEnumItem30.NumericValue = CType(3, Double)
        TimeoutEnumItem31.AssociatedImage = Nothing
        TimeoutEnumItem31.CustomName = "5 seconds"
        TimeoutEnumItem31.MemberName = "5 seconds"
        TimeoutEnumItem31.NumericValue = CType(5, Double)
        TimeoutEnumItem32.AssociatedImage = Nothing
        TimeoutEnumItem32.CustomName = "10 seconds"
        TimeoutEnumItem32.MemberName = "10 seconds"
        TimeoutEnumItem32.NumericValue = CType(10, Double)
        TimeoutEnumItem33.AssociatedImage = Nothing
        TimeoutEnumItem33.CustomName = "15 seconds"
        TimeoutEnumItem33.MemberName = "15 seconds"
        TimeoutEnumItem33.NumericValue = CType(15, Double)
        TimeoutEnumItem34.AssociatedImage = Nothing
        TimeoutEnumItem34.CustomName = "20 seconds"
        TimeoutEnumItem34.MemberName = "20 seconds"
        TimeoutEnumItem34.NumericValue = CType(20, Double)
        TimeoutEnumItem35.AssociatedImage = Nothing
        TimeoutEnumItem35.CustomName = "25 seconds"
        TimeoutEnumItem35.MemberName = "25 seconds"
        TimeoutEnumItem35.NumericValue = CType(25, Double)
        TimeoutEnumItem36.AssociatedImage = Nothing
        TimeoutEnumItem36.CustomName = "30 seconds"
        TimeoutEnumItem36.MemberName = "30 seconds"
        TimeoutEnumItem36.NumericValue = CType(30, Double)
        TimeoutEnumItem37.AssociatedImage = Nothing
        TimeoutEnumItem37.CustomName = "35 seconds"
        TimeoutEnumItem37.MemberName = "35 seconds"
        TimeoutEnumItem37.NumericValue = CType(35, Double)
        TimeoutEnumItem38.AssociatedImage = Nothing
        TimeoutEnumItem38.CustomName = "40 seconds"
        TimeoutEnumItem38.MemberName = "40 seconds"
        TimeoutEnumItem38.NumericValue = CType(40, Double)
        TimeoutEnumItem39.AssociatedImage = Nothing
        TimeoutEnumItem39.CustomName = "45 seconds"
        TimeoutEnumItem39.MemberName = "45 seconds"
        TimeoutEnumItem39.NumericValue = CType(45, Double)
        TimeoutEnumItem40.AssociatedImage = Nothing
        TimeoutEnumItem40.CustomName = "50 seconds"
        TimeoutEnumItem40.MemberName = "50 seconds"
        TimeoutEnumItem40.NumericValue = CType(50, Double)
        TimeoutEnumItem41.AssociatedImage = Nothing
        TimeoutEnumItem41.CustomName = "55 seconds"
        TimeoutEnumItem41.MemberName = "55 seconds"
        TimeoutEnumItem41.NumericValue = CType(55, Double)
        TimeoutEnumItem42.AssociatedImage = Nothing
        TimeoutEnumItem42.CustomName = "60 seconds"
        TimeoutEnumItem42.MemberName = "60 seconds"
        TimeoutEnumItem42.NumericValue = CType(60, Double)
        TimeoutEnumItem43.AssociatedImage = Nothing
        TimeoutEnumItem43.CustomName = "3 minutes"
        TimeoutEnumItem43.MemberName = "3 minutes"
        TimeoutEnumItem43.NumericValue = CType(180, Double)
        TimeoutEnumItem44.AssociatedImage = Nothing
        TimeoutEnumItem44.CustomName = "5 minutes"
        TimeoutEnumItem44.MemberName = "5 minutes"
        TimeoutEnumItem44.NumericValue = CType(300, Double)
        TimeoutEnumItem45.AssociatedImage = Nothing
        TimeoutEnumItem45.CustomName = "10 minutes"
        TimeoutEnumItem45.MemberName = "10 minutes"
        TimeoutEnumItem45.NumericValue = CType(600, Double)
        TimeoutEnumItem46.AssociatedImage = Nothing
        TimeoutEnumItem46.CustomName = "15 minutes"
        TimeoutEnumItem46.MemberName = "15 minutes"
        TimeoutEnumItem46.NumericValue = CType(900, Double)
        TimeoutEnumItem47.AssociatedImage = Nothing
        TimeoutEnumItem47.CustomName = "20 minutes"
        TimeoutEnumItem47.MemberName = "20 minutes"
        TimeoutEnumItem47.NumericValue = CType(1200, Double)
        TimeoutEnumItem48.AssociatedImage = Nothing
        TimeoutEnumItem48.CustomName = "25 minutes"
        TimeoutEnumItem48.MemberName = "25 minutes"
        TimeoutEnumItem48.NumericValue = CType(1500, Double)
        TimeoutEnumItem49.AssociatedImage = Nothing
        TimeoutEnumItem49.CustomName = "30 minutes"
        TimeoutEnumItem49.MemberName = "30 minutes"
        TimeoutEnumItem49.NumericValue = CType(1800, Double)
        TimeoutEnumItem50.AssociatedImage = Nothing
        TimeoutEnumItem50.CustomName = "35 minutes"
        TimeoutEnumItem50.MemberName = "35 minutes"
        TimeoutEnumItem50.NumericValue = CType(2100, Double)
        TimeoutEnumItem51.AssociatedImage = Nothing
        TimeoutEnumItem51.CustomName = "40 minutes"
        TimeoutEnumItem51.MemberName = "40 minutes"
        TimeoutEnumItem51.NumericValue = CType(2400, Double)
        TimeoutEnumItem52.AssociatedImage = Nothing
        TimeoutEnumItem52.CustomName = "45 minutes"
        TimeoutEnumItem52.MemberName = "45 minutes"
        TimeoutEnumItem52.NumericValue = CType(2700, Double)
        TimeoutEnumItem53.AssociatedImage = Nothing
        TimeoutEnumItem53.CustomName = "50 minutes"
        TimeoutEnumItem53.MemberName = "50 minutes"
        TimeoutEnumItem53.NumericValue = CType(3000, Double)
        TimeoutEnumItem54.AssociatedImage = Nothing
        TimeoutEnumItem54.CustomName = "55 minutes"
        TimeoutEnumItem54.MemberName = "55 minutes"
        TimeoutEnumItem54.NumericValue = CType(3300, Double)
        TimeoutEnumItem55.AssociatedImage = Nothing
        TimeoutEnumItem55.CustomName = "60 minutes"
        TimeoutEnumItem55.MemberName = "60 minutes"
        TimeoutEnumItem55.NumericValue = CType(3600, Double)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem29)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem30)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem31)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem32)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem33)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem34)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem35)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem36)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem37)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem38)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem39)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem40)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem41)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem42)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem43)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem44)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem45)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem46)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem47)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem48)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem49)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem50)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem51)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem52)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem53)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem54)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(TimeoutEnumItem55)
        Me.EnumPropertyEditor6.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor6.EditingControlWidth = 85
        Me.EnumPropertyEditor6.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor6.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor6.Location = New System.Drawing.Point(0, 26)
        Me.EnumPropertyEditor6.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor6.Name = "EnumPropertyEditor6"
        Me.EnumPropertyEditor6.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor6.PropertyName = "Timeout:"
        Me.EnumPropertyEditor6.Size = New System.Drawing.Size(227, 25)
        Me.EnumPropertyEditor6.TabIndex = 64
        '
        'utabSelectStringEnum
        '
        Me.utabSelectStringEnum.Controls.Add(Me.btnStringFilter)
        Me.utabSelectStringEnum.Controls.Add(Me.tpeStringAvailability)
        Me.utabSelectStringEnum.Controls.Add(Me.Label17)
        Me.utabSelectStringEnum.Controls.Add(Me.BooleanPropertyEditor15)
        Me.utabSelectStringEnum.Controls.Add(Me.tpeStringEnumValue)
        Me.utabSelectStringEnum.Controls.Add(Me.Label13)
        Me.utabSelectStringEnum.Controls.Add(Me.BooleanPropertyEditor5)
        Me.utabSelectStringEnum.Controls.Add(Me.epeStringEnumConditions)
        Me.utabSelectStringEnum.Controls.Add(Me.EnumPropertyEditor7)
        Me.utabSelectStringEnum.Controls.Add(Me.Label4)
        Me.utabSelectStringEnum.Controls.Add(Me.BooleanPropertyEditor2)
        Me.utabSelectStringEnum.Controls.Add(Me.Label3)
        Me.utabSelectStringEnum.Controls.Add(Me.BooleanPropertyEditor1)
        Me.utabSelectStringEnum.Controls.Add(Me.epeSelectStringRegisters)
        Me.utabSelectStringEnum.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabSelectStringEnum.Name = "utabSelectStringEnum"
        Me.utabSelectStringEnum.Size = New System.Drawing.Size(516, 239)
        '
        'btnStringFilter
        '
        Me.btnStringFilter.Location = New System.Drawing.Point(240, 80)
        Me.btnStringFilter.Name = "btnStringFilter"
        Me.btnStringFilter.Size = New System.Drawing.Size(24, 22)
        Me.btnStringFilter.TabIndex = 91
        Me.btnStringFilter.Text = "..."
        Me.btnStringFilter.UseVisualStyleBackColor = True
        '
        'tpeStringAvailability
        '
        Me.tpeStringAvailability.AllowEmptyString = True
        Me.tpeStringAvailability.AutoResizePropertyNameInContainer = True
        Me.tpeStringAvailability.AutoSizePropertyName = False
        Me.tpeStringAvailability.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.tpeStringAvailability.DesignEditingControlsLeftOffset = 88
        Me.tpeStringAvailability.DisplayMode = Network.Win.PropertyEditorDisplayMode.Standard
        Me.tpeStringAvailability.EditingControlWidth = 148
        Me.tpeStringAvailability.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeStringAvailability.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeStringAvailability.Location = New System.Drawing.Point(0, 79)
        Me.tpeStringAvailability.MaxLength = 32767
        Me.tpeStringAvailability.Name = "tpeStringAvailability"
        Me.tpeStringAvailability.ObjectQuery = "TextFilter"
        Me.tpeStringAvailability.PropertyName = "Filter:"
        Me.tpeStringAvailability.Size = New System.Drawing.Size(246, 25)
        Me.tpeStringAvailability.TabIndex = 90
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(296, 32)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(59, 13)
        Me.Label17.TabIndex = 89
        Me.Label17.Text = "Blink value"
        '
        'BooleanPropertyEditor15
        '
        Me.BooleanPropertyEditor15.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor15.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor15.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor15.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor15.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor15.Location = New System.Drawing.Point(280, 26)
        Me.BooleanPropertyEditor15.Name = "BooleanPropertyEditor15"
        Me.BooleanPropertyEditor15.ObjectQuery = "BlinkValue"
        Me.BooleanPropertyEditor15.PropertyNameVisible = False
        Me.BooleanPropertyEditor15.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor15.TabIndex = 88
        '
        'tpeStringEnumValue
        '
        Me.tpeStringEnumValue.AllowEmptyString = True
        Me.tpeStringEnumValue.AutoResizePropertyNameInContainer = True
        Me.tpeStringEnumValue.AutoSizePropertyName = False
        Me.tpeStringEnumValue.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.tpeStringEnumValue.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tpeStringEnumValue.DesignEditingControlsLeftOffset = 88
        Me.tpeStringEnumValue.EditingControlWidth = 175
        Me.tpeStringEnumValue.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeStringEnumValue.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeStringEnumValue.Location = New System.Drawing.Point(0, 26)
        Me.tpeStringEnumValue.MaxLength = 16
        Me.tpeStringEnumValue.Name = "tpeStringEnumValue"
        Me.tpeStringEnumValue.ObjectQuery = "Text"
        Me.tpeStringEnumValue.PropertyName = "Value:"
        Me.tpeStringEnumValue.Size = New System.Drawing.Size(280, 25)
        Me.tpeStringEnumValue.TabIndex = 72
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(296, 58)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(93, 13)
        Me.Label13.TabIndex = 71
        Me.Label13.Text = "Reverse condition"
        '
        'BooleanPropertyEditor5
        '
        Me.BooleanPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor5.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor5.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor5.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor5.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor5.Location = New System.Drawing.Point(280, 52)
        Me.BooleanPropertyEditor5.Name = "BooleanPropertyEditor5"
        Me.BooleanPropertyEditor5.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor5.PropertyNameVisible = False
        Me.BooleanPropertyEditor5.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor5.TabIndex = 70
        '
        'epeStringEnumConditions
        '
        Me.epeStringEnumConditions.AutoResizePropertyNameInContainer = True
        Me.epeStringEnumConditions.AutoSizeEditingControl = False
        Me.epeStringEnumConditions.AutoSizePropertyName = False
        Me.epeStringEnumConditions.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeStringEnumConditions.DesignEditingControlsLeftOffset = 88
        Me.epeStringEnumConditions.EditingControlWidth = 175
        Me.epeStringEnumConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeStringEnumConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeStringEnumConditions.Location = New System.Drawing.Point(0, 52)
        Me.epeStringEnumConditions.Name = "epeStringEnumConditions"
        Me.epeStringEnumConditions.ObjectQuery = "ConditionValue"
        Me.epeStringEnumConditions.PropertyName = "Condition:"
        Me.epeStringEnumConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeStringEnumConditions.TabIndex = 69
        '
        'EnumPropertyEditor7
        '
        Me.EnumPropertyEditor7.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor7.AutoSizePropertyName = False
        Me.EnumPropertyEditor7.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        TimeoutEnumItem56.AssociatedImage = Nothing
        TimeoutEnumItem56.CustomName = "No Timeout"
        TimeoutEnumItem56.MemberName = "No Timeout"
        TimeoutEnumItem56.NumericValue = CType(0, Double)
        TimeoutEnumItem57.AssociatedImage = Nothing
        TimeoutEnumItem57.CustomName = "3 seconds"
        TimeoutEnumItem57.MemberName = "3 seconds"
        TimeoutEnumItem57.NumericValue = CType(3, Double)
        TimeoutEnumItem58.AssociatedImage = Nothing
        TimeoutEnumItem58.CustomName = "5 seconds"
        TimeoutEnumItem58.MemberName = "5 seconds"
        TimeoutEnumItem58.NumericValue = CType(5, Double)
        TimeoutEnumItem59.AssociatedImage = Nothing
        TimeoutEnumItem59.CustomName = "10 seconds"
        TimeoutEnumItem59.MemberName = "10 seconds"
        TimeoutEnumItem59.NumericValue = CType(10, Double)
        TimeoutEnumItem60.AssociatedImage = Nothing
        TimeoutEnumItem60.CustomName = "15 seconds"
        TimeoutEnumItem60.MemberName = "15 seconds"
        TimeoutEnumItem60.NumericValue = CType(15, Double)
        TimeoutEnumItem61.AssociatedImage = Nothing
        TimeoutEnumItem61.CustomName = "20 seconds"
        TimeoutEnumItem61.MemberName = "20 seconds"
        TimeoutEnumItem61.NumericValue = CType(20, Double)
        TimeoutEnumItem62.AssociatedImage = Nothing
        TimeoutEnumItem62.CustomName = "25 seconds"
        TimeoutEnumItem62.MemberName = "25 seconds"
        TimeoutEnumItem62.NumericValue = CType(25, Double)
        TimeoutEnumItem63.AssociatedImage = Nothing
        TimeoutEnumItem63.CustomName = "30 seconds"
        TimeoutEnumItem63.MemberName = "30 seconds"
        TimeoutEnumItem63.NumericValue = CType(30, Double)
        TimeoutEnumItem64.AssociatedImage = Nothing
        TimeoutEnumItem64.CustomName = "35 seconds"
        TimeoutEnumItem64.MemberName = "35 seconds"
        TimeoutEnumItem64.NumericValue = CType(35, Double)
        TimeoutEnumItem65.AssociatedImage = Nothing
        TimeoutEnumItem65.CustomName = "40 seconds"
        TimeoutEnumItem65.MemberName = "40 seconds"
        TimeoutEnumItem65.NumericValue = CType(40, Double)
        TimeoutEnumItem66.AssociatedImage = Nothing
        TimeoutEnumItem66.CustomName = "45 seconds"
        TimeoutEnumItem66.MemberName = "45 seconds"
        TimeoutEnumItem66.NumericValue = CType(45, Double)
        TimeoutEnumItem67.AssociatedImage = Nothing
        TimeoutEnumItem67.CustomName = "50 seconds"
        TimeoutEnumItem67.MemberName = "50 seconds"
        TimeoutEnumItem67.NumericValue = CType(50, Double)
        TimeoutEnumItem68.AssociatedImage = Nothing
        TimeoutEnumItem68.CustomName = "55 seconds"
        TimeoutEnumItem68.MemberName = "55 seconds"
        TimeoutEnumItem68.NumericValue = CType(55, Double)
        TimeoutEnumItem69.AssociatedImage = Nothing
        TimeoutEnumItem69.CustomName = "60 seconds"
        TimeoutEnumItem69.MemberName = "60 seconds"
        TimeoutEnumItem69.NumericValue = CType(60, Double)
        TimeoutEnumItem70.AssociatedImage = Nothing
        TimeoutEnumItem70.CustomName = "3 minutes"
        TimeoutEnumItem70.MemberName = "3 minutes"
        TimeoutEnumItem70.NumericValue = CType(180, Double)
        TimeoutEnumItem71.AssociatedImage = Nothing
        TimeoutEnumItem71.CustomName = "5 minutes"
        TimeoutEnumItem71.MemberName = "5 minutes"
        TimeoutEnumItem71.NumericValue = CType(300, Double)
        TimeoutEnumItem72.AssociatedImage = Nothing
        TimeoutEnumItem72.CustomName = "10 minutes"
        TimeoutEnumItem72.MemberName = "10 minutes"
        TimeoutEnumItem72.NumericValue = CType(600, Double)
        TimeoutEnumItem73.AssociatedImage = Nothing
        TimeoutEnumItem73.CustomName = "15 minutes"
        TimeoutEnumItem73.MemberName = "15 minutes"
        TimeoutEnumItem73.NumericValue = CType(900, Double)
        TimeoutEnumItem74.AssociatedImage = Nothing
        TimeoutEnumItem74.CustomName = "20 minutes"
        TimeoutEnumItem74.MemberName = "20 minutes"
        TimeoutEnumItem74.NumericValue = CType(1200, Double)
        TimeoutEnumItem75.AssociatedImage = Nothing
        TimeoutEnumItem75.CustomName = "25 minutes"
        TimeoutEnumItem75.MemberName = "25 minutes"
        TimeoutEnumItem75.NumericValue = CType(1500, Double)
        TimeoutEnumItem76.AssociatedImage = Nothing
        TimeoutEnumItem76.CustomName = "30 minutes"
        TimeoutEnumItem76.MemberName = "30 minutes"
        TimeoutEnumItem76.NumericValue = CType(1800, Double)
        TimeoutEnumItem77.AssociatedImage = Nothing
        TimeoutEnumItem77.CustomName = "35 minutes"
        TimeoutEnumItem77.MemberName = "35 minutes"
        TimeoutEnumItem77.NumericValue = CType(2100, Double)
        TimeoutEnumItem78.AssociatedImage = Nothing
        TimeoutEnumItem78.CustomName = "40 minutes"
        TimeoutEnumItem78.MemberName = "40 minutes"
        TimeoutEnumItem78.NumericValue = CType(2400, Double)
        TimeoutEnumItem79.AssociatedImage = Nothing
        TimeoutEnumItem79.CustomName = "45 minutes"
        TimeoutEnumItem79.MemberName = "45 minutes"
        TimeoutEnumItem79.NumericValue = CType(2700, Double)
        TimeoutEnumItem80.AssociatedImage = Nothing
        TimeoutEnumItem80.CustomName = "50 minutes"
        TimeoutEnumItem80.MemberName = "50 minutes"
        TimeoutEnumItem80.NumericValue = CType(3000, Double)
        TimeoutEnumItem81.AssociatedImage = Nothing
        TimeoutEnumItem81.CustomName = "55 minutes"
        TimeoutEnumItem81.MemberName = "55 minutes"
        TimeoutEnumItem81.NumericValue = CType(3300, Double)
        TimeoutEnumItem82.AssociatedImage = Nothing
        TimeoutEnumItem82.CustomName = "60 minutes"
        TimeoutEnumItem82.MemberName = "60 minutes"
        TimeoutEnumItem82.NumericValue = CType(3600, Double)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem56)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem57)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem58)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem59)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem60)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem61)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem62)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem63)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem64)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem65)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem66)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem67)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem68)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem69)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem70)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem71)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem72)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem73)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem74)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem75)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem76)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem77)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem78)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem79)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem80)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem81)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(TimeoutEnumItem82)
        Me.EnumPropertyEditor7.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor7.EditingControlWidth = 85
        Me.EnumPropertyEditor7.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor7.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor7.Location = New System.Drawing.Point(0, 105)
        Me.EnumPropertyEditor7.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor7.Name = "EnumPropertyEditor7"
        Me.EnumPropertyEditor7.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor7.PropertyName = "Timeout:"
        Me.EnumPropertyEditor7.Size = New System.Drawing.Size(246, 25)
        Me.EnumPropertyEditor7.TabIndex = 68
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(414, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "Edit real time"
        '
        'BooleanPropertyEditor2
        '
        Me.BooleanPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor2.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor2.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(398, 0)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "EditRealTime"
        Me.BooleanPropertyEditor2.PropertyNameVisible = False
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor2.TabIndex = 66
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(296, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 65
        Me.Label3.Text = "Blink text section"
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor1.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor1.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "BlinkString"
    End Sub

End Class
