Namespace UIPlatforms.ShortStack
Partial Public Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim CustomEnumItem73 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem74 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem75 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem76 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem77 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem78 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem79 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem80 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem81 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem82 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem83 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem84 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem85 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem86 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem87 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem88 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem89 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem90 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem91 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem92 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem93 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem94 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem95 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem96 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem97 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem98 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem99 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem100 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem101 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem102 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem103 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem104 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem105 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem106 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem107 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem108 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem109 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem110 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem111 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem112 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem113 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem114 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem115 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem116 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem117 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem118 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem119 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem120 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem121 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem122 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem123 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem124 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem125 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem126 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem127 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem128 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem129 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem130 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem131 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem132 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem133 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem134 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem135 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem136 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem137 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem138 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem139 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem140 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem141 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem142 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem143 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem144 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem145 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem146 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem147 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem148 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem149 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem150 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem151 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem152 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem153 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        CustomEnumItem73.AssociatedImage = Nothing
        CustomEnumItem73.CustomName = "No Timeout"
        CustomEnumItem73.MemberName = "No Timeout"
        CustomEnumItem73.NumericValue = 0R
        CustomEnumItem74.AssociatedImage = Nothing
        CustomEnumItem74.CustomName = "3 seconds"
        CustomEnumItem74.MemberName = "3 seconds"
        CustomEnumItem74.NumericValue = 3R
        CustomEnumItem75.AssociatedImage = Nothing
        CustomEnumItem75.CustomName = "5 seconds"
        CustomEnumItem75.MemberName = "5 seconds"
        CustomEnumItem75.NumericValue = 5R
        CustomEnumItem76.AssociatedImage = Nothing
        CustomEnumItem76.CustomName = "10 seconds"
        CustomEnumItem76.MemberName = "10 seconds"
        CustomEnumItem76.NumericValue = 10R
        CustomEnumItem77.AssociatedImage = Nothing
        CustomEnumItem77.CustomName = "15 seconds"
        CustomEnumItem77.MemberName = "15 seconds"
        CustomEnumItem77.NumericValue = 15R
        CustomEnumItem78.AssociatedImage = Nothing
        CustomEnumItem78.CustomName = "20 seconds"
        CustomEnumItem78.MemberName = "20 seconds"
        CustomEnumItem78.NumericValue = 20R
        CustomEnumItem79.AssociatedImage = Nothing
        CustomEnumItem79.CustomName = "25 seconds"
        CustomEnumItem79.MemberName = "25 seconds"
        CustomEnumItem79.NumericValue = 25R
        CustomEnumItem80.AssociatedImage = Nothing
        CustomEnumItem80.CustomName = "30 seconds"
        CustomEnumItem80.MemberName = "30 seconds"
        CustomEnumItem80.NumericValue = 30R
        CustomEnumItem81.AssociatedImage = Nothing
        CustomEnumItem81.CustomName = "35 seconds"
        CustomEnumItem81.MemberName = "35 seconds"
        CustomEnumItem81.NumericValue = 35R
        CustomEnumItem82.AssociatedImage = Nothing
        CustomEnumItem82.CustomName = "40 seconds"
        CustomEnumItem82.MemberName = "40 seconds"
        CustomEnumItem82.NumericValue = 40R
        CustomEnumItem83.AssociatedImage = Nothing
        CustomEnumItem83.CustomName = "45 seconds"
        CustomEnumItem83.MemberName = "45 seconds"
        CustomEnumItem83.NumericValue = 45R
        CustomEnumItem84.AssociatedImage = Nothing
        CustomEnumItem84.CustomName = "50 seconds"
        CustomEnumItem84.MemberName = "50 seconds"
        CustomEnumItem84.NumericValue = 50R
        CustomEnumItem85.AssociatedImage = Nothing
        CustomEnumItem85.CustomName = "55 seconds"
        CustomEnumItem85.MemberName = "55 seconds"
        CustomEnumItem85.NumericValue = 55R
        CustomEnumItem86.AssociatedImage = Nothing
        CustomEnumItem86.CustomName = "60 seconds"
        CustomEnumItem86.MemberName = "60 seconds"
        CustomEnumItem86.NumericValue = 60R
        CustomEnumItem87.AssociatedImage = Nothing
        CustomEnumItem87.CustomName = "3 minutes"
        CustomEnumItem87.MemberName = "3 minutes"
        CustomEnumItem87.NumericValue = 180R
        CustomEnumItem88.AssociatedImage = Nothing
        CustomEnumItem88.CustomName = "5 minutes"
        CustomEnumItem88.MemberName = "5 minutes"
        CustomEnumItem88.NumericValue = 300R
        CustomEnumItem89.AssociatedImage = Nothing
        CustomEnumItem89.CustomName = "10 minutes"
        CustomEnumItem89.MemberName = "10 minutes"
        CustomEnumItem89.NumericValue = 600R
        CustomEnumItem90.AssociatedImage = Nothing
        CustomEnumItem90.CustomName = "15 minutes"
        CustomEnumItem90.MemberName = "15 minutes"
        CustomEnumItem90.NumericValue = 900R
        CustomEnumItem91.AssociatedImage = Nothing
        CustomEnumItem91.CustomName = "20 minutes"
        CustomEnumItem91.MemberName = "20 minutes"
        CustomEnumItem91.NumericValue = 1200R
        CustomEnumItem92.AssociatedImage = Nothing
        CustomEnumItem92.CustomName = "25 minutes"
        CustomEnumItem92.MemberName = "25 minutes"
        CustomEnumItem92.NumericValue = 1500R
        CustomEnumItem93.AssociatedImage = Nothing
        CustomEnumItem93.CustomName = "30 minutes"
        CustomEnumItem93.MemberName = "30 minutes"
        CustomEnumItem93.NumericValue = 1800R
        CustomEnumItem94.AssociatedImage = Nothing
        CustomEnumItem94.CustomName = "35 minutes"
        CustomEnumItem94.MemberName = "35 minutes"
        CustomEnumItem94.NumericValue = 2100R
        CustomEnumItem95.AssociatedImage = Nothing
        CustomEnumItem95.CustomName = "40 minutes"
        CustomEnumItem95.MemberName = "40 minutes"
        CustomEnumItem95.NumericValue = 2400R
        CustomEnumItem96.AssociatedImage = Nothing
        CustomEnumItem96.CustomName = "45 minutes"
        CustomEnumItem96.MemberName = "45 minutes"
        CustomEnumItem96.NumericValue = 2700R
        CustomEnumItem97.AssociatedImage = Nothing
        CustomEnumItem97.CustomName = "50 minutes"
        CustomEnumItem97.MemberName = "50 minutes"
        CustomEnumItem97.NumericValue = 3000R
        CustomEnumItem98.AssociatedImage = Nothing
        CustomEnumItem98.CustomName = "55 minutes"
        CustomEnumItem98.MemberName = "55 minutes"
        CustomEnumItem98.NumericValue = 3300R
        CustomEnumItem99.AssociatedImage = Nothing
        CustomEnumItem99.CustomName = "60 minutes"
        CustomEnumItem99.MemberName = "60 minutes"
        CustomEnumItem99.NumericValue = 3600R
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem73)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem74)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem75)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem76)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem77)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem78)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem79)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem80)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem81)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem82)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem83)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem84)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem85)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem86)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem87)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem88)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem89)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem90)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem91)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem92)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem93)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem94)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem95)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem96)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem97)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem98)
        Me.EnumPropertyEditor5.CustomEnumItems.Add(CustomEnumItem99)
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
        Me.epePasswordTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.Label5.Location = New System.Drawing.Point(298, 6)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 52
        Me.Label5.Text = "Blink text section"
        Me.BooleanPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.BooleanPropertyEditor4.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor4.Location = New System.Drawing.Point(282, 0)
        Me.BooleanPropertyEditor4.Name = "BooleanPropertyEditor4"
        Me.BooleanPropertyEditor4.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor4.PropertyName = "Blink"
        Me.BooleanPropertyEditor4.PropertyNameVisible = False
        Me.BooleanPropertyEditor4.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor4.TabIndex = 51
        Me.NumericPropertyEditor14.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor14.AutoSizePropertyName = False
        Me.NumericPropertyEditor14.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.NumericPropertyEditor14.DesignEditingControlsLeftOffset = 88
        Me.NumericPropertyEditor14.EditingControlWidth = 85
        Me.NumericPropertyEditor14.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor14.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor14.Location = New System.Drawing.Point(0, 52)
        Me.NumericPropertyEditor14.MaximumValue = 19999.0R
        Me.NumericPropertyEditor14.MinimumValue = 0R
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
        Me.tpePasswordSceneText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.utabChangeRegister.Size = New System.Drawing.Size(508, 239)
        Me.NumericPropertyEditor13.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor13.AutoSizePropertyName = False
        Me.NumericPropertyEditor13.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.NumericPropertyEditor13.DesignEditingControlsLeftOffset = 88
        Me.NumericPropertyEditor13.EditingControlWidth = 85
        Me.NumericPropertyEditor13.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor13.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor13.Location = New System.Drawing.Point(0, 52)
        Me.NumericPropertyEditor13.MaximumValue = 126.0R
        Me.NumericPropertyEditor13.MinimumValue = 0R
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
        Me.epeChangeRegisterValueRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.Label8.Location = New System.Drawing.Point(298, 32)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(93, 13)
        Me.Label8.TabIndex = 70
        Me.Label8.Text = "Reverse condition"
        Me.BooleanPropertyEditor9.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor9.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.BooleanPropertyEditor9.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor9.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor9.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor9.Location = New System.Drawing.Point(282, 26)
        Me.BooleanPropertyEditor9.Name = "BooleanPropertyEditor9"
        Me.BooleanPropertyEditor9.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor9.PropertyNameVisible = False
        Me.BooleanPropertyEditor9.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor9.TabIndex = 69
        Me.epeChangeRegisterConditions.AutoResizePropertyNameInContainer = True
        Me.epeChangeRegisterConditions.AutoSizeEditingControl = False
        Me.epeChangeRegisterConditions.AutoSizePropertyName = False
        Me.epeChangeRegisterConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.utabShowHardwareInfo.Size = New System.Drawing.Size(508, 239)
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(298, 6)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(93, 13)
        Me.Label12.TabIndex = 67
        Me.Label12.Text = "Reverse condition"
        Me.BooleanPropertyEditor3.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor3.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.BooleanPropertyEditor3.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor3.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor3.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(282, 0)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor3.PropertyNameVisible = False
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor3.TabIndex = 66
        Me.epeHardwareInfoConditions.AutoResizePropertyNameInContainer = True
        Me.epeHardwareInfoConditions.AutoSizeEditingControl = False
        Me.epeHardwareInfoConditions.AutoSizePropertyName = False
        Me.epeHardwareInfoConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.EnumPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        CustomEnumItem100.AssociatedImage = Nothing
        CustomEnumItem100.CustomName = "No Timeout"
        CustomEnumItem100.MemberName = "No Timeout"
        CustomEnumItem100.NumericValue = 0R
        CustomEnumItem101.AssociatedImage = Nothing
        CustomEnumItem101.CustomName = "3 seconds"
        CustomEnumItem101.MemberName = "3 seconds"
        CustomEnumItem101.NumericValue = 3R
        CustomEnumItem102.AssociatedImage = Nothing
        CustomEnumItem102.CustomName = "5 seconds"
        CustomEnumItem102.MemberName = "5 seconds"
        CustomEnumItem102.NumericValue = 5R
        CustomEnumItem103.AssociatedImage = Nothing
        CustomEnumItem103.CustomName = "10 seconds"
        CustomEnumItem103.MemberName = "10 seconds"
        CustomEnumItem103.NumericValue = 10R
        CustomEnumItem104.AssociatedImage = Nothing
        CustomEnumItem104.CustomName = "15 seconds"
        CustomEnumItem104.MemberName = "15 seconds"
        CustomEnumItem104.NumericValue = 15R
        CustomEnumItem105.AssociatedImage = Nothing
        CustomEnumItem105.CustomName = "20 seconds"
        CustomEnumItem105.MemberName = "20 seconds"
        CustomEnumItem105.NumericValue = 20R
        CustomEnumItem106.AssociatedImage = Nothing
        CustomEnumItem106.CustomName = "25 seconds"
        CustomEnumItem106.MemberName = "25 seconds"
        CustomEnumItem106.NumericValue = 25R
        CustomEnumItem107.AssociatedImage = Nothing
        CustomEnumItem107.CustomName = "30 seconds"
        CustomEnumItem107.MemberName = "30 seconds"
        CustomEnumItem107.NumericValue = 30R
        CustomEnumItem108.AssociatedImage = Nothing
        CustomEnumItem108.CustomName = "35 seconds"
        CustomEnumItem108.MemberName = "35 seconds"
        CustomEnumItem108.NumericValue = 35R
        CustomEnumItem109.AssociatedImage = Nothing
        CustomEnumItem109.CustomName = "40 seconds"
        CustomEnumItem109.MemberName = "40 seconds"
        CustomEnumItem109.NumericValue = 40R
        CustomEnumItem110.AssociatedImage = Nothing
        CustomEnumItem110.CustomName = "45 seconds"
        CustomEnumItem110.MemberName = "45 seconds"
        CustomEnumItem110.NumericValue = 45R
        CustomEnumItem111.AssociatedImage = Nothing
        CustomEnumItem111.CustomName = "50 seconds"
        CustomEnumItem111.MemberName = "50 seconds"
        CustomEnumItem111.NumericValue = 50R
        CustomEnumItem112.AssociatedImage = Nothing
        CustomEnumItem112.CustomName = "55 seconds"
        CustomEnumItem112.MemberName = "55 seconds"
        CustomEnumItem112.NumericValue = 55R
        CustomEnumItem113.AssociatedImage = Nothing
        CustomEnumItem113.CustomName = "60 seconds"
        CustomEnumItem113.MemberName = "60 seconds"
        CustomEnumItem113.NumericValue = 60R
        CustomEnumItem114.AssociatedImage = Nothing
        CustomEnumItem114.CustomName = "3 minutes"
        CustomEnumItem114.MemberName = "3 minutes"
        CustomEnumItem114.NumericValue = 180R
        CustomEnumItem115.AssociatedImage = Nothing
        CustomEnumItem115.CustomName = "5 minutes"
        CustomEnumItem115.MemberName = "5 minutes"
        CustomEnumItem115.NumericValue = 300R
        CustomEnumItem116.AssociatedImage = Nothing
        CustomEnumItem116.CustomName = "10 minutes"
        CustomEnumItem116.MemberName = "10 minutes"
        CustomEnumItem116.NumericValue = 600R
        CustomEnumItem117.AssociatedImage = Nothing
        CustomEnumItem117.CustomName = "15 minutes"
        CustomEnumItem117.MemberName = "15 minutes"
        CustomEnumItem117.NumericValue = 900R
        CustomEnumItem118.AssociatedImage = Nothing
        CustomEnumItem118.CustomName = "20 minutes"
        CustomEnumItem118.MemberName = "20 minutes"
        CustomEnumItem118.NumericValue = 1200R
        CustomEnumItem119.AssociatedImage = Nothing
        CustomEnumItem119.CustomName = "25 minutes"
        CustomEnumItem119.MemberName = "25 minutes"
        CustomEnumItem119.NumericValue = 1500R
        CustomEnumItem120.AssociatedImage = Nothing
        CustomEnumItem120.CustomName = "30 minutes"
        CustomEnumItem120.MemberName = "30 minutes"
        CustomEnumItem120.NumericValue = 1800R
        CustomEnumItem121.AssociatedImage = Nothing
        CustomEnumItem121.CustomName = "35 minutes"
        CustomEnumItem121.MemberName = "35 minutes"
        CustomEnumItem121.NumericValue = 2100R
        CustomEnumItem122.AssociatedImage = Nothing
        CustomEnumItem122.CustomName = "40 minutes"
        CustomEnumItem122.MemberName = "40 minutes"
        CustomEnumItem122.NumericValue = 2400R
        CustomEnumItem123.AssociatedImage = Nothing
        CustomEnumItem123.CustomName = "45 minutes"
        CustomEnumItem123.MemberName = "45 minutes"
        CustomEnumItem123.NumericValue = 2700R
        CustomEnumItem124.AssociatedImage = Nothing
        CustomEnumItem124.CustomName = "50 minutes"
        CustomEnumItem124.MemberName = "50 minutes"
        CustomEnumItem124.NumericValue = 3000R
        CustomEnumItem125.AssociatedImage = Nothing
        CustomEnumItem125.CustomName = "55 minutes"
        CustomEnumItem125.MemberName = "55 minutes"
        CustomEnumItem125.NumericValue = 3300R
        CustomEnumItem126.AssociatedImage = Nothing
        CustomEnumItem126.CustomName = "60 minutes"
        CustomEnumItem126.MemberName = "60 minutes"
        CustomEnumItem126.NumericValue = 3600R
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem100)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem101)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem102)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem103)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem104)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem105)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem106)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem107)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem108)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem109)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem110)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem111)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem112)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem113)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem114)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem115)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem116)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem117)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem118)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem119)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem120)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem121)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem122)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem123)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem124)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem125)
        Me.EnumPropertyEditor6.CustomEnumItems.Add(CustomEnumItem126)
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
        Me.utabSelectStringEnum.Size = New System.Drawing.Size(508, 239)
        Me.btnStringFilter.Location = New System.Drawing.Point(240, 80)
        Me.btnStringFilter.Name = "btnStringFilter"
        Me.btnStringFilter.Size = New System.Drawing.Size(24, 22)
        Me.btnStringFilter.TabIndex = 91
        Me.btnStringFilter.Text = "..."
        Me.btnStringFilter.UseVisualStyleBackColor = True
        Me.tpeStringAvailability.AllowEmptyString = True
        Me.tpeStringAvailability.AutoResizePropertyNameInContainer = True
        Me.tpeStringAvailability.AutoSizePropertyName = False
        Me.tpeStringAvailability.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.Label17.Location = New System.Drawing.Point(298, 32)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(59, 13)
        Me.Label17.TabIndex = 89
        Me.Label17.Text = "Blink value"
        Me.BooleanPropertyEditor15.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor15.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.BooleanPropertyEditor15.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor15.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor15.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor15.Location = New System.Drawing.Point(282, 26)
        Me.BooleanPropertyEditor15.Name = "BooleanPropertyEditor15"
        Me.BooleanPropertyEditor15.ObjectQuery = "BlinkValue"
        Me.BooleanPropertyEditor15.PropertyNameVisible = False
        Me.BooleanPropertyEditor15.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor15.TabIndex = 88
        Me.tpeStringEnumValue.AllowEmptyString = True
        Me.tpeStringEnumValue.AutoResizePropertyNameInContainer = True
        Me.tpeStringEnumValue.AutoSizePropertyName = False
        Me.tpeStringEnumValue.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.Label13.Location = New System.Drawing.Point(298, 58)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(93, 13)
        Me.Label13.TabIndex = 71
        Me.Label13.Text = "Reverse condition"
        Me.BooleanPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor5.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.BooleanPropertyEditor5.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor5.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor5.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor5.Location = New System.Drawing.Point(282, 52)
        Me.BooleanPropertyEditor5.Name = "BooleanPropertyEditor5"
        Me.BooleanPropertyEditor5.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor5.PropertyNameVisible = False
        Me.BooleanPropertyEditor5.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor5.TabIndex = 70
        Me.epeStringEnumConditions.AutoResizePropertyNameInContainer = True
        Me.epeStringEnumConditions.AutoSizeEditingControl = False
        Me.epeStringEnumConditions.AutoSizePropertyName = False
        Me.epeStringEnumConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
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
        Me.EnumPropertyEditor7.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        CustomEnumItem127.AssociatedImage = Nothing
        CustomEnumItem127.CustomName = "No Timeout"
        CustomEnumItem127.MemberName = "No Timeout"
        CustomEnumItem127.NumericValue = 0R
        CustomEnumItem128.AssociatedImage = Nothing
        CustomEnumItem128.CustomName = "3 seconds"
        CustomEnumItem128.MemberName = "3 seconds"
        CustomEnumItem128.NumericValue = 3R
        CustomEnumItem129.AssociatedImage = Nothing
        CustomEnumItem129.CustomName = "5 seconds"
        CustomEnumItem129.MemberName = "5 seconds"
        CustomEnumItem129.NumericValue = 5R
        CustomEnumItem130.AssociatedImage = Nothing
        CustomEnumItem130.CustomName = "10 seconds"
        CustomEnumItem130.MemberName = "10 seconds"
        CustomEnumItem130.NumericValue = 10R
        CustomEnumItem131.AssociatedImage = Nothing
        CustomEnumItem131.CustomName = "15 seconds"
        CustomEnumItem131.MemberName = "15 seconds"
        CustomEnumItem131.NumericValue = 15R
        CustomEnumItem132.AssociatedImage = Nothing
        CustomEnumItem132.CustomName = "20 seconds"
        CustomEnumItem132.MemberName = "20 seconds"
        CustomEnumItem132.NumericValue = 20R
        CustomEnumItem133.AssociatedImage = Nothing
        CustomEnumItem133.CustomName = "25 seconds"
        CustomEnumItem133.MemberName = "25 seconds"
        CustomEnumItem133.NumericValue = 25R
        CustomEnumItem134.AssociatedImage = Nothing
        CustomEnumItem134.CustomName = "30 seconds"
        CustomEnumItem134.MemberName = "30 seconds"
        CustomEnumItem134.NumericValue = 30R
        CustomEnumItem135.AssociatedImage = Nothing
        CustomEnumItem135.CustomName = "35 seconds"
        CustomEnumItem135.MemberName = "35 seconds"
        CustomEnumItem135.NumericValue = 35R
        CustomEnumItem136.AssociatedImage = Nothing
        CustomEnumItem136.CustomName = "40 seconds"
        CustomEnumItem136.MemberName = "40 seconds"
        CustomEnumItem136.NumericValue = 40R
        CustomEnumItem137.AssociatedImage = Nothing
        CustomEnumItem137.CustomName = "45 seconds"
        CustomEnumItem137.MemberName = "45 seconds"
        CustomEnumItem137.NumericValue = 45R
        CustomEnumItem138.AssociatedImage = Nothing
        CustomEnumItem138.CustomName = "50 seconds"
        CustomEnumItem138.MemberName = "50 seconds"
        CustomEnumItem138.NumericValue = 50R
        CustomEnumItem139.AssociatedImage = Nothing
        CustomEnumItem139.CustomName = "55 seconds"
        CustomEnumItem139.MemberName = "55 seconds"
        CustomEnumItem139.NumericValue = 55R
        CustomEnumItem140.AssociatedImage = Nothing
        CustomEnumItem140.CustomName = "60 seconds"
        CustomEnumItem140.MemberName = "60 seconds"
        CustomEnumItem140.NumericValue = 60R
        CustomEnumItem141.AssociatedImage = Nothing
        CustomEnumItem141.CustomName = "3 minutes"
        CustomEnumItem141.MemberName = "3 minutes"
        CustomEnumItem141.NumericValue = 180R
        CustomEnumItem142.AssociatedImage = Nothing
        CustomEnumItem142.CustomName = "5 minutes"
        CustomEnumItem142.MemberName = "5 minutes"
        CustomEnumItem142.NumericValue = 300R
        CustomEnumItem143.AssociatedImage = Nothing
        CustomEnumItem143.CustomName = "10 minutes"
        CustomEnumItem143.MemberName = "10 minutes"
        CustomEnumItem143.NumericValue = 600R
        CustomEnumItem144.AssociatedImage = Nothing
        CustomEnumItem144.CustomName = "15 minutes"
        CustomEnumItem144.MemberName = "15 minutes"
        CustomEnumItem144.NumericValue = 900R
        CustomEnumItem145.AssociatedImage = Nothing
        CustomEnumItem145.CustomName = "20 minutes"
        CustomEnumItem145.MemberName = "20 minutes"
        CustomEnumItem145.NumericValue = 1200R
        CustomEnumItem146.AssociatedImage = Nothing
        CustomEnumItem146.CustomName = "25 minutes"
        CustomEnumItem146.MemberName = "25 minutes"
        CustomEnumItem146.NumericValue = 1500R
        CustomEnumItem147.AssociatedImage = Nothing
        CustomEnumItem147.CustomName = "30 minutes"
        CustomEnumItem147.MemberName = "30 minutes"
        CustomEnumItem147.NumericValue = 1800R
        CustomEnumItem148.AssociatedImage = Nothing
        CustomEnumItem148.CustomName = "35 minutes"
        CustomEnumItem148.MemberName = "35 minutes"
        CustomEnumItem148.NumericValue = 2100R
        CustomEnumItem149.AssociatedImage = Nothing
        CustomEnumItem149.CustomName = "40 minutes"
        CustomEnumItem149.MemberName = "40 minutes"
        CustomEnumItem149.NumericValue = 2400R
        CustomEnumItem150.AssociatedImage = Nothing
        CustomEnumItem150.CustomName = "45 minutes"
        CustomEnumItem150.MemberName = "45 minutes"
        CustomEnumItem150.NumericValue = 2700R
        CustomEnumItem151.AssociatedImage = Nothing
        CustomEnumItem151.CustomName = "50 minutes"
        CustomEnumItem151.MemberName = "50 minutes"
        CustomEnumItem151.NumericValue = 3000R
        CustomEnumItem152.AssociatedImage = Nothing
        CustomEnumItem152.CustomName = "55 minutes"
        CustomEnumItem152.MemberName = "55 minutes"
        CustomEnumItem152.NumericValue = 3300R
        CustomEnumItem153.AssociatedImage = Nothing
        CustomEnumItem153.CustomName = "60 minutes"
        CustomEnumItem153.MemberName = "60 minutes"
        CustomEnumItem153.NumericValue = 3600R
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem127)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem128)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem129)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem130)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem131)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem132)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem133)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem134)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem135)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem136)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem137)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem138)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem139)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem140)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem141)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem142)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem143)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem144)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem145)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem146)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem147)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem148)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem149)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem150)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem151)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem152)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem153)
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
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(416, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "Edit real time"
        Me.BooleanPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.BooleanPropertyEditor2.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(400, 0)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "EditRealTime"
        Me.BooleanPropertyEditor2.PropertyNameVisible = False
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor2.TabIndex = 66
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(298, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 65
        Me.Label3.Text = "Blink text section"
        Me.BooleanPropertyEditor1.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Hidden
        Me.BooleanPropertyEditor1.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(282, 0)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor1.PropertyName = "Blink"
        Me.BooleanPropertyEditor1.PropertyNameVisible = False
    End Sub

End Class
End Namespace
