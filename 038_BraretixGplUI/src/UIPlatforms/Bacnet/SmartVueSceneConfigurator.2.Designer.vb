Namespace UIPlatforms.Bacnet
Partial Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl


    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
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
        Dim CustomEnumItem53 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem54 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem55 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem56 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem57 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem58 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem59 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem60 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem61 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem62 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem63 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem64 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem65 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem66 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem67 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem68 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem69 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem70 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem71 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem72 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem73 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem74 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem75 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem76 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem77 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem78 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem79 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem80 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem81 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Me.epeConditions.AutoSizePropertyName = False
        Me.epeConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeConditions.DesignEditingControlsLeftOffset = 88
        Me.epeConditions.EditingControlWidth = 175
        Me.epeConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeConditions.Location = New System.Drawing.Point(0, 79)
        Me.epeConditions.Name = "epeConditions"
        Me.epeConditions.ObjectQuery = "ConditionValue"
        Me.epeConditions.PropertyName = "Condition:"
        Me.epeConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeConditions.TabIndex = 46
        Me.epeSceneRegisters.AutoResizePropertyNameInContainer = True
        Me.epeSceneRegisters.AutoSizeEditingControl = False
        Me.epeSceneRegisters.AutoSizePropertyName = False
        Me.epeSceneRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.epeSceneRegisters.DesignEditingControlsLeftOffset = 88
        Me.epeSceneRegisters.EditingControlWidth = 175
        Me.epeSceneRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeSceneRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeSceneRegisters.Location = New System.Drawing.Point(0, 52)
        Me.epeSceneRegisters.Name = "epeSceneRegisters"
        Me.epeSceneRegisters.ObjectQuery = "SceneValue"
        Me.epeSceneRegisters.PropertyName = "Value:"
        Me.epeSceneRegisters.Size = New System.Drawing.Size(280, 25)
        Me.epeSceneRegisters.TabIndex = 44
        Me.tpeSceneRegisters.AutoResizePropertyNameInContainer = True
        Me.tpeSceneRegisters.AutoSizePropertyName = False
        Me.tpeSceneRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.tpeSceneRegisters.DesignEditingControlsLeftOffset = 88
        Me.tpeSceneRegisters.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Label
        Me.tpeSceneRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeSceneRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeSceneRegisters.InheritObject = False
        Me.tpeSceneRegisters.Location = New System.Drawing.Point(0, 52)
        Me.tpeSceneRegisters.MaxLength = 32767
        Me.tpeSceneRegisters.Name = "tpeSceneRegisters"
        Me.tpeSceneRegisters.PropertyName = "Value"
        Me.tpeSceneRegisters.Size = New System.Drawing.Size(279, 25)
        Me.tpeSceneRegisters.TabIndex = 66
        Me.utabPasswordValidation.Controls.Add(Me.EnumPropertyEditor5)
        Me.utabPasswordValidation.Controls.Add(Me.epePasswordTextSection)
        Me.utabPasswordValidation.Controls.Add(Me.Label5)
        Me.utabPasswordValidation.Controls.Add(Me.BooleanPropertyEditor4)
        Me.utabPasswordValidation.Controls.Add(Me.NumericPropertyEditor14)
        Me.utabPasswordValidation.Controls.Add(Me.tpePasswordSceneText)
        Me.utabPasswordValidation.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabPasswordValidation.Name = "utabPasswordValidation"
        Me.utabPasswordValidation.Size = New System.Drawing.Size(516, 239)
        Me.EnumPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor5.AutoSizePropertyName = False
        Me.EnumPropertyEditor5.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        CustomEnumItem28.AssociatedImage = Nothing
        CustomEnumItem28.CustomName = "No Timeout"
        CustomEnumItem28.MemberName = "No Timeout"
        CustomEnumItem28.NumericValue = CType(0.0R, Double)
        CustomEnumItem29.AssociatedImage = Nothing
        CustomEnumItem29.CustomName = "3 seconds"
        CustomEnumItem29.MemberName = "3 seconds"
        CustomEnumItem29.NumericValue = CType(3.0R, Double)
        CustomEnumItem30.AssociatedImage = Nothing
        CustomEnumItem30.CustomName = "5 seconds"
        CustomEnumItem30.MemberName = "5 seconds"
        CustomEnumItem30.NumericValue = CType(5.0R, Double)
        CustomEnumItem31.AssociatedImage = Nothing
        CustomEnumItem31.CustomName = "10 seconds"
        CustomEnumItem31.MemberName = "10 seconds"
        CustomEnumItem31.NumericValue = CType(10.0R, Double)
        CustomEnumItem32.AssociatedImage = Nothing
        CustomEnumItem32.CustomName = "15 seconds"
        CustomEnumItem32.MemberName = "15 seconds"
        CustomEnumItem32.NumericValue = CType(15.0R, Double)
        CustomEnumItem33.AssociatedImage = Nothing
        CustomEnumItem33.CustomName = "20 seconds"
        CustomEnumItem33.MemberName = "20 seconds"
        CustomEnumItem33.NumericValue = CType(20.0R, Double)
        CustomEnumItem34.AssociatedImage = Nothing
        CustomEnumItem34.CustomName = "25 seconds"
        CustomEnumItem34.MemberName = "25 seconds"
        CustomEnumItem34.NumericValue = CType(25.0R, Double)
        CustomEnumItem35.AssociatedImage = Nothing
        CustomEnumItem35.CustomName = "30 seconds"
        CustomEnumItem35.MemberName = "30 seconds"
        CustomEnumItem35.NumericValue = CType(30.0R, Double)
        CustomEnumItem36.AssociatedImage = Nothing
        CustomEnumItem36.CustomName = "35 seconds"
        CustomEnumItem36.MemberName = "35 seconds"
        CustomEnumItem36.NumericValue = CType(35.0R, Double)
        CustomEnumItem37.AssociatedImage = Nothing
        CustomEnumItem37.CustomName = "40 seconds"
        CustomEnumItem37.MemberName = "40 seconds"
        CustomEnumItem37.NumericValue = CType(40.0R, Double)
        CustomEnumItem38.AssociatedImage = Nothing
        CustomEnumItem38.CustomName = "45 seconds"
        CustomEnumItem38.MemberName = "45 seconds"
        CustomEnumItem38.NumericValue = CType(45.0R, Double)
        CustomEnumItem39.AssociatedImage = Nothing
        CustomEnumItem39.CustomName = "50 seconds"
        CustomEnumItem39.MemberName = "50 seconds"
        CustomEnumItem39.NumericValue = CType(50.0R, Double)
        CustomEnumItem40.AssociatedImage = Nothing
        CustomEnumItem40.CustomName = "55 seconds"
        CustomEnumItem40.MemberName = "55 seconds"
        CustomEnumItem40.NumericValue = CType(55.0R, Double)
        CustomEnumItem41.AssociatedImage = Nothing
        CustomEnumItem41.CustomName = "60 seconds"
        CustomEnumItem41.MemberName = "60 seconds"
        CustomEnumItem41.NumericValue = CType(60.0R, Double)
        CustomEnumItem42.AssociatedImage = Nothing
        CustomEnumItem42.CustomName = "3 minutes"
        CustomEnumItem42.MemberName = "3 minutes"
        CustomEnumItem42.NumericValue = CType(180.0R, Double)
        CustomEnumItem43.AssociatedImage = Nothing
        CustomEnumItem43.CustomName = "5 minutes"
        CustomEnumItem43.MemberName = "5 minutes"
        CustomEnumItem43.NumericValue = CType(300.0R, Double)
        CustomEnumItem44.AssociatedImage = Nothing
        CustomEnumItem44.CustomName = "10 minutes"
        CustomEnumItem44.MemberName = "10 minutes"
        CustomEnumItem44.NumericValue = CType(600.0R, Double)
        CustomEnumItem45.AssociatedImage = Nothing
        CustomEnumItem45.CustomName = "15 minutes"
        CustomEnumItem45.MemberName = "15 minutes"
        CustomEnumItem45.NumericValue = CType(900.0R, Double)
        CustomEnumItem46.AssociatedImage = Nothing
        CustomEnumItem46.CustomName = "20 minutes"
        CustomEnumItem46.MemberName = "20 minutes"
        CustomEnumItem46.NumericValue = CType(1200.0R, Double)
        CustomEnumItem47.AssociatedImage = Nothing
        CustomEnumItem47.CustomName = "25 minutes"
        CustomEnumItem47.MemberName = "25 minutes"
        CustomEnumItem47.NumericValue = CType(1500.0R, Double)
        CustomEnumItem48.AssociatedImage = Nothing
        CustomEnumItem48.CustomName = "30 minutes"
        CustomEnumItem48.MemberName = "30 minutes"
        CustomEnumItem48.NumericValue = CType(1800.0R, Double)
        CustomEnumItem49.AssociatedImage = Nothing
        CustomEnumItem49.CustomName = "35 minutes"
        CustomEnumItem49.MemberName = "35 minutes"
        CustomEnumItem49.NumericValue = CType(2100.0R, Double)
        CustomEnumItem50.AssociatedImage = Nothing
        CustomEnumItem50.CustomName = "40 minutes"
        CustomEnumItem50.MemberName = "40 minutes"
        CustomEnumItem50.NumericValue = CType(2400.0R, Double)
        CustomEnumItem51.AssociatedImage = Nothing
        CustomEnumItem51.CustomName = "45 minutes"
        CustomEnumItem51.MemberName = "45 minutes"
        CustomEnumItem51.NumericValue = CType(2700.0R, Double)
        CustomEnumItem52.AssociatedImage = Nothing
        CustomEnumItem52.CustomName = "50 minutes"
        CustomEnumItem52.MemberName = "50 minutes"
        CustomEnumItem52.NumericValue = CType(3000.0R, Double)
        CustomEnumItem53.AssociatedImage = Nothing
        CustomEnumItem53.CustomName = "55 minutes"
        CustomEnumItem53.MemberName = "55 minutes"
        CustomEnumItem53.NumericValue = CType(3300.0R, Double)
        CustomEnumItem54.AssociatedImage = Nothing
        CustomEnumItem54.CustomName = "60 minutes"
        CustomEnumItem54.MemberName = "60 minutes"
        CustomEnumItem54.NumericValue = CType(3600.0R, Double)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem28)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem29)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem30)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem31)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem32)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem33)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem34)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem35)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem36)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem37)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem38)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem39)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem40)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem41)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem42)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem43)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem44)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem45)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem46)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem47)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem48)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem49)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem50)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem51)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem52)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem53)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem54)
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
        Me.epePasswordTextSection.AutoResizePropertyNameInContainer = True
        Me.epePasswordTextSection.AutoSizeEditingControl = False
        Me.epePasswordTextSection.AutoSizePropertyName = False
        Me.epePasswordTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(296, 6)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 52
        Me.Label5.Text = "Blink text section"
        Me.BooleanPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor4.BitMask = 0
        Me.BooleanPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor4.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor4.Name = "BooleanPropertyEditor4"
        Me.BooleanPropertyEditor4.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor4.PropertyName = "Blink"
        Me.BooleanPropertyEditor4.PropertyNameVisible = False
        Me.BooleanPropertyEditor4.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor4.TabIndex = 51
        Me.NumericPropertyEditor14.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor14.AutoSizePropertyName = False
        Me.NumericPropertyEditor14.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.NumericPropertyEditor14.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        Me.tpePasswordSceneText.AllowEmptyString = True
        Me.tpePasswordSceneText.AutoResizePropertyNameInContainer = True
        Me.tpePasswordSceneText.AutoSizePropertyName = False
        Me.tpePasswordSceneText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.utabChangeRegister.Controls.Add(Me.NumericPropertyEditor13)
        Me.utabChangeRegister.Controls.Add(Me.epeChangeRegisterValueRegisters)
        Me.utabChangeRegister.Controls.Add(Me.Label8)
        Me.utabChangeRegister.Controls.Add(Me.BooleanPropertyEditor9)
        Me.utabChangeRegister.Controls.Add(Me.epeChangeRegisterConditions)
        Me.utabChangeRegister.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabChangeRegister.Name = "utabChangeRegister"
        Me.utabChangeRegister.Size = New System.Drawing.Size(516, 239)
        Me.NumericPropertyEditor13.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor13.AutoSizePropertyName = False
        Me.NumericPropertyEditor13.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.NumericPropertyEditor13.DesignEditingControlsLeftOffset = 88
        Me.NumericPropertyEditor13.EditingControlWidth = 85
        Me.NumericPropertyEditor13.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor13.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor13.Location = New System.Drawing.Point(0, 52)
        Me.NumericPropertyEditor13.MaximumValue = 126.0R
        Me.NumericPropertyEditor13.MinimumValue = 0.0R
        Me.NumericPropertyEditor13.Name = "NumericPropertyEditor13"
        Me.NumericPropertyEditor13.NumericFormat = "0"
        Me.NumericPropertyEditor13.ObjectQuery = "ChangeRegisterValue"
        Me.NumericPropertyEditor13.PropertyName = "Set value:"
        Me.NumericPropertyEditor13.Size = New System.Drawing.Size(266, 25)
        Me.NumericPropertyEditor13.TabIndex = 72
        Me.NumericPropertyEditor13.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        Me.epeChangeRegisterValueRegisters.AutoResizePropertyNameInContainer = True
        Me.epeChangeRegisterValueRegisters.AutoSizeEditingControl = False
        Me.epeChangeRegisterValueRegisters.AutoSizePropertyName = False
        Me.epeChangeRegisterValueRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(296, 32)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(93, 13)
        Me.Label8.TabIndex = 70
        Me.Label8.Text = "Reverse condition"
        Me.BooleanPropertyEditor9.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor9.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor9.BitMask = 0
        Me.BooleanPropertyEditor9.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor9.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor9.Location = New System.Drawing.Point(280, 26)
        Me.BooleanPropertyEditor9.Name = "BooleanPropertyEditor9"
        Me.BooleanPropertyEditor9.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor9.PropertyNameVisible = False
        Me.BooleanPropertyEditor9.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor9.TabIndex = 69
        Me.epeChangeRegisterConditions.AutoResizePropertyNameInContainer = True
        Me.epeChangeRegisterConditions.AutoSizeEditingControl = False
        Me.epeChangeRegisterConditions.AutoSizePropertyName = False
        Me.epeChangeRegisterConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.utabShowHardwareInfo.Controls.Add(Me.Label12)
        Me.utabShowHardwareInfo.Controls.Add(Me.BooleanPropertyEditor3)
        Me.utabShowHardwareInfo.Controls.Add(Me.epeHardwareInfoConditions)
        Me.utabShowHardwareInfo.Controls.Add(Me.EnumPropertyEditor6)
        Me.utabShowHardwareInfo.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabShowHardwareInfo.Name = "utabShowHardwareInfo"
        Me.utabShowHardwareInfo.Size = New System.Drawing.Size(516, 239)
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(296, 6)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(93, 13)
        Me.Label12.TabIndex = 67
        Me.Label12.Text = "Reverse condition"
        Me.BooleanPropertyEditor3.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor3.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor3.BitMask = 0
        Me.BooleanPropertyEditor3.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor3.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor3.PropertyNameVisible = False
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor3.TabIndex = 66
        Me.epeHardwareInfoConditions.AutoResizePropertyNameInContainer = True
        Me.epeHardwareInfoConditions.AutoSizeEditingControl = False
        Me.epeHardwareInfoConditions.AutoSizePropertyName = False
        Me.epeHardwareInfoConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.EnumPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor6.AutoSizePropertyName = False
        Me.EnumPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        CustomEnumItem55.AssociatedImage = Nothing
        CustomEnumItem55.CustomName = "No Timeout"
        CustomEnumItem55.MemberName = "No Timeout"
        CustomEnumItem55.NumericValue = CType(0.0R, Double)
        CustomEnumItem56.AssociatedImage = Nothing
        CustomEnumItem56.CustomName = "3 seconds"
        CustomEnumItem56.MemberName = "3 seconds"
        CustomEnumItem56.NumericValue = CType(3.0R, Double)
        CustomEnumItem57.AssociatedImage = Nothing
        CustomEnumItem57.CustomName = "5 seconds"
        CustomEnumItem57.MemberName = "5 seconds"
        CustomEnumItem57.NumericValue = CType(5.0R, Double)
        CustomEnumItem58.AssociatedImage = Nothing
        CustomEnumItem58.CustomName = "10 seconds"
        CustomEnumItem58.MemberName = "10 seconds"
        CustomEnumItem58.NumericValue = CType(10.0R, Double)
        CustomEnumItem59.AssociatedImage = Nothing
        CustomEnumItem59.CustomName = "15 seconds"
        CustomEnumItem59.MemberName = "15 seconds"
        CustomEnumItem59.NumericValue = CType(15.0R, Double)
        CustomEnumItem60.AssociatedImage = Nothing
        CustomEnumItem60.CustomName = "20 seconds"
        CustomEnumItem60.MemberName = "20 seconds"
        CustomEnumItem60.NumericValue = CType(20.0R, Double)
        CustomEnumItem61.AssociatedImage = Nothing
        CustomEnumItem61.CustomName = "25 seconds"
        CustomEnumItem61.MemberName = "25 seconds"
        CustomEnumItem61.NumericValue = CType(25.0R, Double)
        CustomEnumItem62.AssociatedImage = Nothing
        CustomEnumItem62.CustomName = "30 seconds"
        CustomEnumItem62.MemberName = "30 seconds"
        CustomEnumItem62.NumericValue = CType(30.0R, Double)
        CustomEnumItem63.AssociatedImage = Nothing
        CustomEnumItem63.CustomName = "35 seconds"
        CustomEnumItem63.MemberName = "35 seconds"
        CustomEnumItem63.NumericValue = CType(35.0R, Double)
        CustomEnumItem64.AssociatedImage = Nothing
        CustomEnumItem64.CustomName = "40 seconds"
        CustomEnumItem64.MemberName = "40 seconds"
        CustomEnumItem64.NumericValue = CType(40.0R, Double)
        CustomEnumItem65.AssociatedImage = Nothing
        CustomEnumItem65.CustomName = "45 seconds"
        CustomEnumItem65.MemberName = "45 seconds"
        CustomEnumItem65.NumericValue = CType(45.0R, Double)
        CustomEnumItem66.AssociatedImage = Nothing
        CustomEnumItem66.CustomName = "50 seconds"
        CustomEnumItem66.MemberName = "50 seconds"
        CustomEnumItem66.NumericValue = CType(50.0R, Double)
        CustomEnumItem67.AssociatedImage = Nothing
        CustomEnumItem67.CustomName = "55 seconds"
        CustomEnumItem67.MemberName = "55 seconds"
        CustomEnumItem67.NumericValue = CType(55.0R, Double)
        CustomEnumItem68.AssociatedImage = Nothing
        CustomEnumItem68.CustomName = "60 seconds"
        CustomEnumItem68.MemberName = "60 seconds"
        CustomEnumItem68.NumericValue = CType(60.0R, Double)
        CustomEnumItem69.AssociatedImage = Nothing
        CustomEnumItem69.CustomName = "3 minutes"
        CustomEnumItem69.MemberName = "3 minutes"
        CustomEnumItem69.NumericValue = CType(180.0R, Double)
        CustomEnumItem70.AssociatedImage = Nothing
        CustomEnumItem70.CustomName = "5 minutes"
        CustomEnumItem70.MemberName = "5 minutes"
        CustomEnumItem70.NumericValue = CType(300.0R, Double)
        CustomEnumItem71.AssociatedImage = Nothing
        CustomEnumItem71.CustomName = "10 minutes"
        CustomEnumItem71.MemberName = "10 minutes"
        CustomEnumItem71.NumericValue = CType(600.0R, Double)
        CustomEnumItem72.AssociatedImage = Nothing
        CustomEnumItem72.CustomName = "15 minutes"
        CustomEnumItem72.MemberName = "15 minutes"
        CustomEnumItem72.NumericValue = CType(900.0R, Double)
        CustomEnumItem73.AssociatedImage = Nothing
        CustomEnumItem73.CustomName = "20 minutes"
        CustomEnumItem73.MemberName = "20 minutes"
        CustomEnumItem73.NumericValue = CType(1200.0R, Double)
        CustomEnumItem74.AssociatedImage = Nothing
        CustomEnumItem74.CustomName = "25 minutes"
        CustomEnumItem74.MemberName = "25 minutes"
        CustomEnumItem74.NumericValue = CType(1500.0R, Double)
        CustomEnumItem75.AssociatedImage = Nothing
        CustomEnumItem75.CustomName = "30 minutes"
        CustomEnumItem75.MemberName = "30 minutes"
        CustomEnumItem75.NumericValue = CType(1800.0R, Double)
        CustomEnumItem76.AssociatedImage = Nothing
        CustomEnumItem76.CustomName = "35 minutes"
        CustomEnumItem76.MemberName = "35 minutes"
        CustomEnumItem76.NumericValue = CType(2100.0R, Double)
        CustomEnumItem77.AssociatedImage = Nothing
        CustomEnumItem77.CustomName = "40 minutes"
        CustomEnumItem77.MemberName = "40 minutes"
        CustomEnumItem77.NumericValue = CType(2400.0R, Double)
        CustomEnumItem78.AssociatedImage = Nothing
        CustomEnumItem78.CustomName = "45 minutes"
        CustomEnumItem78.MemberName = "45 minutes"
        CustomEnumItem78.NumericValue = CType(2700.0R, Double)
        CustomEnumItem79.AssociatedImage = Nothing
        CustomEnumItem79.CustomName = "50 minutes"
        CustomEnumItem79.MemberName = "50 minutes"
        CustomEnumItem79.NumericValue = CType(3000.0R, Double)
        CustomEnumItem80.AssociatedImage = Nothing
        CustomEnumItem80.CustomName = "55 minutes"
        CustomEnumItem80.MemberName = "55 minutes"
        CustomEnumItem80.NumericValue = CType(3300.0R, Double)
        CustomEnumItem81.AssociatedImage = Nothing
        CustomEnumItem81.CustomName = "60 minutes"
        CustomEnumItem81.MemberName = "60 minutes"
        CustomEnumItem81.NumericValue = CType(3600.0R, Double)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem55)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem56)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem57)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem58)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem59)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem60)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem61)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem62)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem63)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem64)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem65)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem66)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem67)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem68)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem69)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem70)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem71)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem72)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem73)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem74)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem75)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem76)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem77)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem78)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem79)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem80)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem81)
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
        Me.btnStringFilter.Location = New System.Drawing.Point(240, 80)
        Me.btnStringFilter.Name = "btnStringFilter"
        Me.btnStringFilter.Size = New System.Drawing.Size(24, 22)
        Me.btnStringFilter.TabIndex = 91
        Me.btnStringFilter.Text = "..."
        Me.btnStringFilter.UseVisualStyleBackColor = True
        Me.tpeStringAvailability.AllowEmptyString = True
        Me.tpeStringAvailability.AutoResizePropertyNameInContainer = True
        Me.tpeStringAvailability.AutoSizePropertyName = False
        Me.tpeStringAvailability.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.tpeStringAvailability.DesignEditingControlsLeftOffset = 88
        Me.tpeStringAvailability.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Standard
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
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(296, 32)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(59, 13)
        Me.Label17.TabIndex = 89
        Me.Label17.Text = "Blink value"
        Me.BooleanPropertyEditor15.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor15.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor15.BitMask = 0
        Me.BooleanPropertyEditor15.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor15.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor15.Location = New System.Drawing.Point(280, 26)
        Me.BooleanPropertyEditor15.Name = "BooleanPropertyEditor15"
        Me.BooleanPropertyEditor15.ObjectQuery = "BlinkValue"
        Me.BooleanPropertyEditor15.PropertyNameVisible = False
        Me.BooleanPropertyEditor15.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor15.TabIndex = 88
        Me.tpeStringEnumValue.AllowEmptyString = True
        Me.tpeStringEnumValue.AutoResizePropertyNameInContainer = True
        Me.tpeStringEnumValue.AutoSizePropertyName = False
        Me.tpeStringEnumValue.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(296, 58)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(93, 13)
        Me.Label13.TabIndex = 71
        Me.Label13.Text = "Reverse condition"
        Me.BooleanPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor5.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
        Me.BooleanPropertyEditor5.BitMask = 0
        Me.BooleanPropertyEditor5.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor5.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor5.Location = New System.Drawing.Point(280, 52)
        Me.BooleanPropertyEditor5.Name = "BooleanPropertyEditor5"
        Me.BooleanPropertyEditor5.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor5.PropertyNameVisible = False
        Me.BooleanPropertyEditor5.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor5.TabIndex = 70
        Me.epeStringEnumConditions.AutoResizePropertyNameInContainer = True
        Me.epeStringEnumConditions.AutoSizeEditingControl = False
        Me.epeStringEnumConditions.AutoSizePropertyName = False
        Me.epeStringEnumConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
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
        Me.EnumPropertyEditor7.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor7.AutoSizePropertyName = False
        Me.EnumPropertyEditor7.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Right
    End Sub

End Class
End Namespace
