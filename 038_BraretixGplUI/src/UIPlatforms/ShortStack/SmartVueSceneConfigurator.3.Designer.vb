Namespace UIPlatforms.ShortStack
Partial Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    'NOTE: THE FOLLOWING PROCEDURE IS REQUIRED BY THE WINDOWS FORM DESIGNER
    'IT CAN BE MODIFIED USING THE WINDOWS FORM DESIGNER.  
    'DO NOT MODIFY IT USING THE CODE EDITOR.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim EnumItem1 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem2 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem3 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem4 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem5 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem6 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem7 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem8 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem9 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem10 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem11 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem12 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem13 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem14 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem15 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem16 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem17 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem18 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem19 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem20 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem21 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem22 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem23 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem24 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem25 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem26 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem27 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem28 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem29 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem30 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem31 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem32 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem33 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem34 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem35 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem36 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem37 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem38 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem39 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem40 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem41 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem42 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem43 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem44 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem45 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem46 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem47 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem48 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem49 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem50 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem51 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem52 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem53 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim EnumItem54 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        BooleanPropertyEditor1.Size = New System.Drawing.Size(19, 25)
        BooleanPropertyEditor1.TabIndex = 64
        epeSelectStringRegisters.AutoResizePropertyNameInContainer = True
        epeSelectStringRegisters.AutoSizeEditingControl = False
        epeSelectStringRegisters.AutoSizePropertyName = False
        epeSelectStringRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeSelectStringRegisters.DesignEditingControlsLeftOffset = 88
        epeSelectStringRegisters.EditingControlWidth = 175
        epeSelectStringRegisters.EditionBackColor = System.Drawing.Color.Empty
        epeSelectStringRegisters.EditionForeColor = System.Drawing.Color.Empty
        epeSelectStringRegisters.Location = New System.Drawing.Point(0, 0)
        epeSelectStringRegisters.Name = "epeSelectStringRegisters"
        epeSelectStringRegisters.ObjectQuery = "SceneValue"
        epeSelectStringRegisters.PropertyName = "Text:"
        epeSelectStringRegisters.Size = New System.Drawing.Size(280, 25)
        epeSelectStringRegisters.TabIndex = 58
        utabSelectValueEnum.Controls.Add(Me.ObjectFlowLayoutPanel1)
        utabSelectValueEnum.Controls.Add(Me.Label14)
        utabSelectValueEnum.Controls.Add(Me.BooleanPropertyEditor6)
        utabSelectValueEnum.Controls.Add(Me.epeValueEnumConditions)
        utabSelectValueEnum.Controls.Add(Me.epeValueEnumTextSection)
        utabSelectValueEnum.Controls.Add(Me.lblEditRealTimeSelectValueEnum)
        utabSelectValueEnum.Controls.Add(Me.bpeEditRealTimeSelectValueEnum)
        utabSelectValueEnum.Controls.Add(Me.Label10)
        utabSelectValueEnum.Controls.Add(Me.BooleanPropertyEditor12)
        utabSelectValueEnum.Controls.Add(Me.lblBlinkTextSelectValueEnum)
        utabSelectValueEnum.Controls.Add(Me.bpeBlinkTextSelectValueEnum)
        utabSelectValueEnum.Controls.Add(Me.tpeSelectValueEnumText)
        utabSelectValueEnum.Controls.Add(Me.epeSelectValueRegisters)
        utabSelectValueEnum.Location = New System.Drawing.Point(-10000, -10000)
        utabSelectValueEnum.Name = "utabSelectValueEnum"
        utabSelectValueEnum.Size = New System.Drawing.Size(508, 239)
        ObjectFlowLayoutPanel1.Controls.Add(Me.opnlStringValueFilter)
        ObjectFlowLayoutPanel1.Controls.Add(Me.EnumPropertyEditor8)
        ObjectFlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(0, 106)
        ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(384, 64)
        ObjectFlowLayoutPanel1.TabIndex = 99
        opnlStringValueFilter.Controls.Add(Me.btnStringValueFilter)
        opnlStringValueFilter.Controls.Add(Me.tpeValueAvailability)
        opnlStringValueFilter.Location = New System.Drawing.Point(0, 0)
        opnlStringValueFilter.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        opnlStringValueFilter.Name = "opnlStringValueFilter"
        opnlStringValueFilter.Size = New System.Drawing.Size(358, 25)
        opnlStringValueFilter.TabIndex = 97
        btnStringValueFilter.Location = New System.Drawing.Point(241, 1)
        btnStringValueFilter.Name = "btnStringValueFilter"
        btnStringValueFilter.Size = New System.Drawing.Size(24, 22)
        btnStringValueFilter.TabIndex = 96
        btnStringValueFilter.Text = "..."
        btnStringValueFilter.UseVisualStyleBackColor = True
        tpeValueAvailability.AllowEmptyString = True
        tpeValueAvailability.AutoResizePropertyNameInContainer = True
        tpeValueAvailability.AutoSizePropertyName = False
        tpeValueAvailability.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        tpeValueAvailability.DesignEditingControlsLeftOffset = 88
        tpeValueAvailability.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Standard
        tpeValueAvailability.EditingControlWidth = 148
        tpeValueAvailability.EditionBackColor = System.Drawing.Color.Empty
        tpeValueAvailability.EditionForeColor = System.Drawing.Color.Empty
        tpeValueAvailability.Location = New System.Drawing.Point(0, 0)
        tpeValueAvailability.MaxLength = 32767
        tpeValueAvailability.Name = "tpeValueAvailability"
        tpeValueAvailability.ObjectQuery = "TextFilter"
        tpeValueAvailability.PropertyName = "Filter:"
        tpeValueAvailability.Size = New System.Drawing.Size(244, 25)
        tpeValueAvailability.TabIndex = 97
        EnumPropertyEditor8.AutoResizePropertyNameInContainer = True
        EnumPropertyEditor8.AutoSizePropertyName = False
        EnumPropertyEditor8.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        EnumItem1.AssociatedImage = Nothing
        EnumItem1.CustomName = "No Timeout"
        EnumItem1.MemberName = "No Timeout"
        EnumItem1.NumericValue = CType(0R, Double)
        EnumItem2.AssociatedImage = Nothing
        EnumItem2.CustomName = "3 seconds"
        EnumItem2.MemberName = "3 seconds"
        EnumItem2.NumericValue = CType(3R, Double)
        EnumItem3.AssociatedImage = Nothing
        EnumItem3.CustomName = "5 seconds"
        EnumItem3.MemberName = "5 seconds"
        EnumItem3.NumericValue = CType(5R, Double)
        EnumItem4.AssociatedImage = Nothing
        EnumItem4.CustomName = "10 seconds"
        EnumItem4.MemberName = "10 seconds"
        EnumItem4.NumericValue = CType(10R, Double)
        EnumItem5.AssociatedImage = Nothing
        EnumItem5.CustomName = "15 seconds"
        EnumItem5.MemberName = "15 seconds"
        EnumItem5.NumericValue = CType(15R, Double)
        EnumItem6.AssociatedImage = Nothing
        EnumItem6.CustomName = "20 seconds"
        EnumItem6.MemberName = "20 seconds"
        EnumItem6.NumericValue = CType(20R, Double)
        EnumItem7.AssociatedImage = Nothing
        EnumItem7.CustomName = "25 seconds"
        EnumItem7.MemberName = "25 seconds"
        EnumItem7.NumericValue = CType(25R, Double)
        EnumItem8.AssociatedImage = Nothing
        EnumItem8.CustomName = "30 seconds"
        EnumItem8.MemberName = "30 seconds"
        EnumItem8.NumericValue = CType(30R, Double)
        EnumItem9.AssociatedImage = Nothing
        EnumItem9.CustomName = "35 seconds"
        EnumItem9.MemberName = "35 seconds"
        EnumItem9.NumericValue = CType(35R, Double)
        EnumItem10.AssociatedImage = Nothing
        EnumItem10.CustomName = "40 seconds"
        EnumItem10.MemberName = "40 seconds"
        EnumItem10.NumericValue = CType(40R, Double)
        EnumItem11.AssociatedImage = Nothing
        EnumItem11.CustomName = "45 seconds"
        EnumItem11.MemberName = "45 seconds"
        EnumItem11.NumericValue = CType(45R, Double)
        EnumItem12.AssociatedImage = Nothing
        EnumItem12.CustomName = "50 seconds"
        EnumItem12.MemberName = "50 seconds"
        EnumItem12.NumericValue = CType(50R, Double)
        EnumItem13.AssociatedImage = Nothing
        EnumItem13.CustomName = "55 seconds"
        EnumItem13.MemberName = "55 seconds"
        EnumItem13.NumericValue = CType(55R, Double)
        EnumItem14.AssociatedImage = Nothing
        EnumItem14.CustomName = "60 seconds"
        EnumItem14.MemberName = "60 seconds"
        EnumItem14.NumericValue = CType(60R, Double)
        EnumItem15.AssociatedImage = Nothing
        EnumItem15.CustomName = "3 minutes"
        EnumItem15.MemberName = "3 minutes"
        EnumItem15.NumericValue = CType(180R, Double)
        EnumItem16.AssociatedImage = Nothing
        EnumItem16.CustomName = "5 minutes"
        EnumItem16.MemberName = "5 minutes"
        EnumItem16.NumericValue = CType(300R, Double)
        EnumItem17.AssociatedImage = Nothing
        EnumItem17.CustomName = "10 minutes"
        EnumItem17.MemberName = "10 minutes"
        EnumItem17.NumericValue = CType(600R, Double)
        EnumItem18.AssociatedImage = Nothing
        EnumItem18.CustomName = "15 minutes"
        EnumItem18.MemberName = "15 minutes"
        EnumItem18.NumericValue = CType(900R, Double)
        EnumItem19.AssociatedImage = Nothing
        EnumItem19.CustomName = "20 minutes"
        EnumItem19.MemberName = "20 minutes"
        EnumItem19.NumericValue = CType(1200R, Double)
        EnumItem20.AssociatedImage = Nothing
        EnumItem20.CustomName = "25 minutes"
        EnumItem20.MemberName = "25 minutes"
        EnumItem20.NumericValue = CType(1500R, Double)
        EnumItem21.AssociatedImage = Nothing
        EnumItem21.CustomName = "30 minutes"
        EnumItem21.MemberName = "30 minutes"
        EnumItem21.NumericValue = CType(1800R, Double)
        EnumItem22.AssociatedImage = Nothing
        EnumItem22.CustomName = "35 minutes"
        EnumItem22.MemberName = "35 minutes"
        EnumItem22.NumericValue = CType(2100R, Double)
        EnumItem23.AssociatedImage = Nothing
        EnumItem23.CustomName = "40 minutes"
        EnumItem23.MemberName = "40 minutes"
        EnumItem23.NumericValue = CType(2400R, Double)
        EnumItem24.AssociatedImage = Nothing
        EnumItem24.CustomName = "45 minutes"
        EnumItem24.MemberName = "45 minutes"
        EnumItem24.NumericValue = CType(2700R, Double)
        EnumItem25.AssociatedImage = Nothing
        EnumItem25.CustomName = "50 minutes"
        EnumItem25.MemberName = "50 minutes"
        EnumItem25.NumericValue = CType(3000R, Double)
        EnumItem26.AssociatedImage = Nothing
        EnumItem26.CustomName = "55 minutes"
        EnumItem26.MemberName = "55 minutes"
        EnumItem26.NumericValue = CType(3300R, Double)
        EnumItem27.AssociatedImage = Nothing
        EnumItem27.CustomName = "60 minutes"
        EnumItem27.MemberName = "60 minutes"
        EnumItem27.NumericValue = CType(3600R, Double)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem1)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem2)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem3)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem4)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem5)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem6)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem7)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem8)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem9)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem10)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem11)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem12)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem13)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem14)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem15)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem16)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem17)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem18)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem19)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem20)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem21)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem22)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem23)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem24)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem25)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem26)
        EnumPropertyEditor8.CustomEnumItems.Add(EnumItem27)
        EnumPropertyEditor8.DesignEditingControlsLeftOffset = 88
        EnumPropertyEditor8.EditingControlWidth = 85
        EnumPropertyEditor8.EditionBackColor = System.Drawing.Color.Empty
        EnumPropertyEditor8.EditionForeColor = System.Drawing.Color.Empty
        EnumPropertyEditor8.Location = New System.Drawing.Point(0, 27)
        EnumPropertyEditor8.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        EnumPropertyEditor8.Name = "EnumPropertyEditor8"
        EnumPropertyEditor8.ObjectQuery = "Timeout"
        EnumPropertyEditor8.PropertyName = "Timeout:"
        EnumPropertyEditor8.Size = New System.Drawing.Size(229, 25)
        EnumPropertyEditor8.TabIndex = 91
        Label14.AutoSize = True
        Label14.Location = New System.Drawing.Point(298, 85)
        Label14.Name = "Label14"
        Label14.Size = New System.Drawing.Size(93, 13)
        Label14.TabIndex = 94
        Label14.Text = "Reverse condition"
        BooleanPropertyEditor6.AutoResizePropertyNameInContainer = True
        BooleanPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        BooleanPropertyEditor6.BitMask = CType(0, Long)
        BooleanPropertyEditor6.EditionBackColor = System.Drawing.Color.Empty
        BooleanPropertyEditor6.EditionForeColor = System.Drawing.Color.Empty
        BooleanPropertyEditor6.Location = New System.Drawing.Point(282, 79)
        BooleanPropertyEditor6.Name = "BooleanPropertyEditor6"
        BooleanPropertyEditor6.ObjectQuery = "ReverseCondition"
        BooleanPropertyEditor6.PropertyNameVisible = False
        BooleanPropertyEditor6.Size = New System.Drawing.Size(19, 25)
        BooleanPropertyEditor6.TabIndex = 93
        epeValueEnumConditions.AutoResizePropertyNameInContainer = True
        epeValueEnumConditions.AutoSizeEditingControl = False
        epeValueEnumConditions.AutoSizePropertyName = False
        epeValueEnumConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeValueEnumConditions.DesignEditingControlsLeftOffset = 88
        epeValueEnumConditions.EditingControlWidth = 175
        epeValueEnumConditions.EditionBackColor = System.Drawing.Color.Empty
        epeValueEnumConditions.EditionForeColor = System.Drawing.Color.Empty
        epeValueEnumConditions.Location = New System.Drawing.Point(0, 79)
        epeValueEnumConditions.Name = "epeValueEnumConditions"
        epeValueEnumConditions.ObjectQuery = "ConditionValue"
        epeValueEnumConditions.PropertyName = "Condition:"
        epeValueEnumConditions.Size = New System.Drawing.Size(280, 25)
        epeValueEnumConditions.TabIndex = 92
        epeValueEnumTextSection.AutoResizePropertyNameInContainer = True
        epeValueEnumTextSection.AutoSizeEditingControl = False
        epeValueEnumTextSection.AutoSizePropertyName = False
        epeValueEnumTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeValueEnumTextSection.DesignEditingControlsLeftOffset = 88
        epeValueEnumTextSection.EditingControlWidth = 175
        epeValueEnumTextSection.EditionBackColor = System.Drawing.Color.Empty
        epeValueEnumTextSection.EditionForeColor = System.Drawing.Color.Empty
        epeValueEnumTextSection.Location = New System.Drawing.Point(0, 0)
        epeValueEnumTextSection.Name = "epeValueEnumTextSection"
        epeValueEnumTextSection.ObjectQuery = "TextSectionData"
        epeValueEnumTextSection.PropertyName = "Text section:"
        epeValueEnumTextSection.Size = New System.Drawing.Size(280, 25)
        epeValueEnumTextSection.TabIndex = 90
        lblEditRealTimeSelectValueEnum.AutoSize = True
        lblEditRealTimeSelectValueEnum.Location = New System.Drawing.Point(375, 59)
        lblEditRealTimeSelectValueEnum.Name = "lblEditRealTimeSelectValueEnum"
        lblEditRealTimeSelectValueEnum.Size = New System.Drawing.Size(67, 13)
        lblEditRealTimeSelectValueEnum.TabIndex = 89
        lblEditRealTimeSelectValueEnum.Text = "Edit real time"
        bpeEditRealTimeSelectValueEnum.AutoResizePropertyNameInContainer = True
        bpeEditRealTimeSelectValueEnum.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        bpeEditRealTimeSelectValueEnum.BitMask = CType(0, Long)
        bpeEditRealTimeSelectValueEnum.EditionBackColor = System.Drawing.Color.Empty
        bpeEditRealTimeSelectValueEnum.EditionForeColor = System.Drawing.Color.Empty
        bpeEditRealTimeSelectValueEnum.Location = New System.Drawing.Point(360, 53)
        bpeEditRealTimeSelectValueEnum.Name = "bpeEditRealTimeSelectValueEnum"
        bpeEditRealTimeSelectValueEnum.ObjectQuery = "EditRealTime"
        bpeEditRealTimeSelectValueEnum.PropertyNameVisible = False
        bpeEditRealTimeSelectValueEnum.Size = New System.Drawing.Size(19, 25)
        bpeEditRealTimeSelectValueEnum.TabIndex = 88
        Label10.AutoSize = True
        Label10.Location = New System.Drawing.Point(298, 59)
        Label10.Name = "Label10"
        Label10.Size = New System.Drawing.Size(59, 13)
        Label10.TabIndex = 87
        Label10.Text = "Blink value"
        BooleanPropertyEditor12.AutoResizePropertyNameInContainer = True
        BooleanPropertyEditor12.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        BooleanPropertyEditor12.BitMask = CType(0, Long)
        BooleanPropertyEditor12.EditionBackColor = System.Drawing.Color.Empty
        BooleanPropertyEditor12.EditionForeColor = System.Drawing.Color.Empty
        BooleanPropertyEditor12.Location = New System.Drawing.Point(282, 53)
        BooleanPropertyEditor12.Name = "BooleanPropertyEditor12"
        BooleanPropertyEditor12.ObjectQuery = "BlinkValue"
        BooleanPropertyEditor12.PropertyNameVisible = False
        BooleanPropertyEditor12.Size = New System.Drawing.Size(19, 25)
        BooleanPropertyEditor12.TabIndex = 86
        lblBlinkTextSelectValueEnum.AutoSize = True
        lblBlinkTextSelectValueEnum.Location = New System.Drawing.Point(298, 6)
        lblBlinkTextSelectValueEnum.Name = "lblBlinkTextSelectValueEnum"
        lblBlinkTextSelectValueEnum.Size = New System.Drawing.Size(87, 13)
        lblBlinkTextSelectValueEnum.TabIndex = 85
        lblBlinkTextSelectValueEnum.Text = "Blink text section"
        bpeBlinkTextSelectValueEnum.AutoResizePropertyNameInContainer = True
        bpeBlinkTextSelectValueEnum.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        bpeBlinkTextSelectValueEnum.BitMask = CType(0, Long)
        bpeBlinkTextSelectValueEnum.EditionBackColor = System.Drawing.Color.Empty
        bpeBlinkTextSelectValueEnum.EditionForeColor = System.Drawing.Color.Empty
        bpeBlinkTextSelectValueEnum.Location = New System.Drawing.Point(282, 0)
        bpeBlinkTextSelectValueEnum.Name = "bpeBlinkTextSelectValueEnum"
        bpeBlinkTextSelectValueEnum.ObjectQuery = "BlinkString"
        bpeBlinkTextSelectValueEnum.PropertyName = "Blink"
        bpeBlinkTextSelectValueEnum.PropertyNameVisible = False
        bpeBlinkTextSelectValueEnum.Size = New System.Drawing.Size(19, 25)
        bpeBlinkTextSelectValueEnum.TabIndex = 84
        tpeSelectValueEnumText.AllowEmptyString = True
        tpeSelectValueEnumText.AutoResizePropertyNameInContainer = True
        tpeSelectValueEnumText.AutoSizePropertyName = False
        tpeSelectValueEnumText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        tpeSelectValueEnumText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        tpeSelectValueEnumText.DesignEditingControlsLeftOffset = 88
        tpeSelectValueEnumText.EditingControlWidth = 175
        tpeSelectValueEnumText.EditionBackColor = System.Drawing.Color.Empty
        tpeSelectValueEnumText.EditionForeColor = System.Drawing.Color.Empty
        tpeSelectValueEnumText.Location = New System.Drawing.Point(0, 26)
        tpeSelectValueEnumText.MaxLength = 16
        tpeSelectValueEnumText.Name = "tpeSelectValueEnumText"
        tpeSelectValueEnumText.ObjectQuery = "Text"
        tpeSelectValueEnumText.PropertyName = "Text:"
        tpeSelectValueEnumText.Size = New System.Drawing.Size(280, 25)
        tpeSelectValueEnumText.TabIndex = 71
        epeSelectValueRegisters.AutoResizePropertyNameInContainer = True
        epeSelectValueRegisters.AutoSizeEditingControl = False
        epeSelectValueRegisters.AutoSizePropertyName = False
        epeSelectValueRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeSelectValueRegisters.DesignEditingControlsLeftOffset = 88
        epeSelectValueRegisters.EditingControlWidth = 175
        epeSelectValueRegisters.EditionBackColor = System.Drawing.Color.Empty
        epeSelectValueRegisters.EditionForeColor = System.Drawing.Color.Empty
        epeSelectValueRegisters.Location = New System.Drawing.Point(0, 52)
        epeSelectValueRegisters.Name = "epeSelectValueRegisters"
        epeSelectValueRegisters.ObjectQuery = "SceneValue"
        epeSelectValueRegisters.PropertyName = "Value:"
        epeSelectValueRegisters.Size = New System.Drawing.Size(280, 25)
        epeSelectValueRegisters.TabIndex = 64
        utabSelectGroupEnum.Controls.Add(Me.btnIconFilter)
        utabSelectGroupEnum.Controls.Add(Me.tpeIconAvailability)
        utabSelectGroupEnum.Controls.Add(Me.Label15)
        utabSelectGroupEnum.Controls.Add(Me.BooleanPropertyEditor10)
        utabSelectGroupEnum.Controls.Add(Me.epeIconEnumConditions)
        utabSelectGroupEnum.Controls.Add(Me.EnumPropertyEditor9)
        utabSelectGroupEnum.Controls.Add(Me.epeGroupEnumTextSection)
        utabSelectGroupEnum.Controls.Add(Me.Label7)
        utabSelectGroupEnum.Controls.Add(Me.BooleanPropertyEditor8)
        utabSelectGroupEnum.Controls.Add(Me.Label6)
        utabSelectGroupEnum.Controls.Add(Me.BooleanPropertyEditor7)
        utabSelectGroupEnum.Controls.Add(Me.tpeGroupEnumSceneText)
        utabSelectGroupEnum.Controls.Add(Me.epeSelectIconRegisters)
        utabSelectGroupEnum.Location = New System.Drawing.Point(-10000, -10000)
        utabSelectGroupEnum.Name = "utabSelectGroupEnum"
        utabSelectGroupEnum.Size = New System.Drawing.Size(508, 239)
        btnIconFilter.Location = New System.Drawing.Point(241, 107)
        btnIconFilter.Name = "btnIconFilter"
        btnIconFilter.Size = New System.Drawing.Size(24, 22)
        btnIconFilter.TabIndex = 99
        btnIconFilter.Text = "..."
        btnIconFilter.UseVisualStyleBackColor = True
        tpeIconAvailability.AllowEmptyString = True
        tpeIconAvailability.AutoResizePropertyNameInContainer = True
        tpeIconAvailability.AutoSizePropertyName = False
        tpeIconAvailability.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        tpeIconAvailability.DesignEditingControlsLeftOffset = 88
        tpeIconAvailability.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Standard
        tpeIconAvailability.EditingControlWidth = 148
        tpeIconAvailability.EditionBackColor = System.Drawing.Color.Empty
        tpeIconAvailability.EditionForeColor = System.Drawing.Color.Empty
        tpeIconAvailability.Location = New System.Drawing.Point(0, 106)
        tpeIconAvailability.MaxLength = 32767
        tpeIconAvailability.Name = "tpeIconAvailability"
        tpeIconAvailability.ObjectQuery = "TextFilter"
        tpeIconAvailability.PropertyName = "Filter:"
        tpeIconAvailability.Size = New System.Drawing.Size(245, 25)
        tpeIconAvailability.TabIndex = 98
        Label15.AutoSize = True
        Label15.Location = New System.Drawing.Point(298, 85)
        Label15.Name = "Label15"
        Label15.Size = New System.Drawing.Size(93, 13)
        Label15.TabIndex = 97
        Label15.Text = "Reverse condition"
        BooleanPropertyEditor10.AutoResizePropertyNameInContainer = True
        BooleanPropertyEditor10.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        BooleanPropertyEditor10.BitMask = CType(0, Long)
        BooleanPropertyEditor10.EditionBackColor = System.Drawing.Color.Empty
        BooleanPropertyEditor10.EditionForeColor = System.Drawing.Color.Empty
        BooleanPropertyEditor10.Location = New System.Drawing.Point(282, 79)
        BooleanPropertyEditor10.Name = "BooleanPropertyEditor10"
        BooleanPropertyEditor10.ObjectQuery = "ReverseCondition"
        BooleanPropertyEditor10.PropertyNameVisible = False
        BooleanPropertyEditor10.Size = New System.Drawing.Size(19, 25)
        BooleanPropertyEditor10.TabIndex = 96
        epeIconEnumConditions.AutoResizePropertyNameInContainer = True
        epeIconEnumConditions.AutoSizeEditingControl = False
        epeIconEnumConditions.AutoSizePropertyName = False
        epeIconEnumConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeIconEnumConditions.DesignEditingControlsLeftOffset = 88
        epeIconEnumConditions.EditingControlWidth = 175
        epeIconEnumConditions.EditionBackColor = System.Drawing.Color.Empty
        epeIconEnumConditions.EditionForeColor = System.Drawing.Color.Empty
        epeIconEnumConditions.Location = New System.Drawing.Point(0, 79)
        epeIconEnumConditions.Name = "epeIconEnumConditions"
        epeIconEnumConditions.ObjectQuery = "ConditionValue"
        epeIconEnumConditions.PropertyName = "Condition:"
        epeIconEnumConditions.Size = New System.Drawing.Size(280, 25)
        epeIconEnumConditions.TabIndex = 95
        EnumPropertyEditor9.AutoResizePropertyNameInContainer = True
        EnumPropertyEditor9.AutoSizePropertyName = False
        EnumPropertyEditor9.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        EnumItem28.AssociatedImage = Nothing
        EnumItem28.CustomName = "No Timeout"
        EnumItem28.MemberName = "No Timeout"
        EnumItem28.NumericValue = CType(0R, Double)
        EnumItem29.AssociatedImage = Nothing
        EnumItem29.CustomName = "3 seconds"
        EnumItem29.MemberName = "3 seconds"
        EnumItem29.NumericValue = CType(3R, Double)
        EnumItem30.AssociatedImage = Nothing
        EnumItem30.CustomName = "5 seconds"
        EnumItem30.MemberName = "5 seconds"
        EnumItem30.NumericValue = CType(5R, Double)
        EnumItem31.AssociatedImage = Nothing
        EnumItem31.CustomName = "10 seconds"
        EnumItem31.MemberName = "10 seconds"
        EnumItem31.NumericValue = CType(10R, Double)
        EnumItem32.AssociatedImage = Nothing
        EnumItem32.CustomName = "15 seconds"
        EnumItem32.MemberName = "15 seconds"
        EnumItem32.NumericValue = CType(15R, Double)
        EnumItem33.AssociatedImage = Nothing
        EnumItem33.CustomName = "20 seconds"
        EnumItem33.MemberName = "20 seconds"
        EnumItem33.NumericValue = CType(20R, Double)
        EnumItem34.AssociatedImage = Nothing
        EnumItem34.CustomName = "25 seconds"
        EnumItem34.MemberName = "25 seconds"
        EnumItem34.NumericValue = CType(25R, Double)
        EnumItem35.AssociatedImage = Nothing
        EnumItem35.CustomName = "30 seconds"
        EnumItem35.MemberName = "30 seconds"
        EnumItem35.NumericValue = CType(30R, Double)
        EnumItem36.AssociatedImage = Nothing
        EnumItem36.CustomName = "35 seconds"
        EnumItem36.MemberName = "35 seconds"
        EnumItem36.NumericValue = CType(35R, Double)
        EnumItem37.AssociatedImage = Nothing
        EnumItem37.CustomName = "40 seconds"
        EnumItem37.MemberName = "40 seconds"
        EnumItem37.NumericValue = CType(40R, Double)
        EnumItem38.AssociatedImage = Nothing
        EnumItem38.CustomName = "45 seconds"
        EnumItem38.MemberName = "45 seconds"
        EnumItem38.NumericValue = CType(45R, Double)
        EnumItem39.AssociatedImage = Nothing
        EnumItem39.CustomName = "50 seconds"
        EnumItem39.MemberName = "50 seconds"
        EnumItem39.NumericValue = CType(50R, Double)
        EnumItem40.AssociatedImage = Nothing
        EnumItem40.CustomName = "55 seconds"
        EnumItem40.MemberName = "55 seconds"
        EnumItem40.NumericValue = CType(55R, Double)
        EnumItem41.AssociatedImage = Nothing
        EnumItem41.CustomName = "60 seconds"
        EnumItem41.MemberName = "60 seconds"
        EnumItem41.NumericValue = CType(60R, Double)
        EnumItem42.AssociatedImage = Nothing
        EnumItem42.CustomName = "3 minutes"
        EnumItem42.MemberName = "3 minutes"
        EnumItem42.NumericValue = CType(180R, Double)
        EnumItem43.AssociatedImage = Nothing
        EnumItem43.CustomName = "5 minutes"
        EnumItem43.MemberName = "5 minutes"
        EnumItem43.NumericValue = CType(300R, Double)
        EnumItem44.AssociatedImage = Nothing
        EnumItem44.CustomName = "10 minutes"
        EnumItem44.MemberName = "10 minutes"
        EnumItem44.NumericValue = CType(600R, Double)
        EnumItem45.AssociatedImage = Nothing
        EnumItem45.CustomName = "15 minutes"
        EnumItem45.MemberName = "15 minutes"
        EnumItem45.NumericValue = CType(900R, Double)
        EnumItem46.AssociatedImage = Nothing
        EnumItem46.CustomName = "20 minutes"
        EnumItem46.MemberName = "20 minutes"
        EnumItem46.NumericValue = CType(1200R, Double)
        EnumItem47.AssociatedImage = Nothing
        EnumItem47.CustomName = "25 minutes"
        EnumItem47.MemberName = "25 minutes"
        EnumItem47.NumericValue = CType(1500R, Double)
        EnumItem48.AssociatedImage = Nothing
        EnumItem48.CustomName = "30 minutes"
        EnumItem48.MemberName = "30 minutes"
        EnumItem48.NumericValue = CType(1800R, Double)
        EnumItem49.AssociatedImage = Nothing
        EnumItem49.CustomName = "35 minutes"
        EnumItem49.MemberName = "35 minutes"
        EnumItem49.NumericValue = CType(2100R, Double)
        EnumItem50.AssociatedImage = Nothing
        EnumItem50.CustomName = "40 minutes"
        EnumItem50.MemberName = "40 minutes"
        EnumItem50.NumericValue = CType(2400R, Double)
        EnumItem51.AssociatedImage = Nothing
        EnumItem51.CustomName = "45 minutes"
        EnumItem51.MemberName = "45 minutes"
        EnumItem51.NumericValue = CType(2700R, Double)
        EnumItem52.AssociatedImage = Nothing
        EnumItem52.CustomName = "50 minutes"
        EnumItem52.MemberName = "50 minutes"
        EnumItem52.NumericValue = CType(3000R, Double)
        EnumItem53.AssociatedImage = Nothing
        EnumItem53.CustomName = "55 minutes"
        EnumItem53.MemberName = "55 minutes"
        EnumItem53.NumericValue = CType(3300R, Double)
        EnumItem54.AssociatedImage = Nothing
        EnumItem54.CustomName = "60 minutes"
        EnumItem54.MemberName = "60 minutes"
        EnumItem54.NumericValue = CType(3600R, Double)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem28)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem29)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem30)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem31)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem32)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem33)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem34)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem35)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem36)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem37)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem38)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem39)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem40)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem41)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem42)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem43)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem44)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem45)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem46)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem47)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem48)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem49)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem50)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem51)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem52)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem53)
        EnumPropertyEditor9.CustomEnumItems.Add(EnumItem54)
        EnumPropertyEditor9.DesignEditingControlsLeftOffset = 88
        EnumPropertyEditor9.EditingControlWidth = 85
        EnumPropertyEditor9.EditionBackColor = System.Drawing.Color.Empty
        EnumPropertyEditor9.EditionForeColor = System.Drawing.Color.Empty
        EnumPropertyEditor9.Location = New System.Drawing.Point(0, 133)
        EnumPropertyEditor9.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        EnumPropertyEditor9.Name = "EnumPropertyEditor9"
        EnumPropertyEditor9.ObjectQuery = "Timeout"
        EnumPropertyEditor9.PropertyName = "Timeout:"
        EnumPropertyEditor9.Size = New System.Drawing.Size(229, 25)
        EnumPropertyEditor9.TabIndex = 85
        epeGroupEnumTextSection.AutoResizePropertyNameInContainer = True
        epeGroupEnumTextSection.AutoSizeEditingControl = False
        epeGroupEnumTextSection.AutoSizePropertyName = False
        epeGroupEnumTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeGroupEnumTextSection.DesignEditingControlsLeftOffset = 88
        epeGroupEnumTextSection.EditingControlWidth = 175
        epeGroupEnumTextSection.EditionBackColor = System.Drawing.Color.Empty
        epeGroupEnumTextSection.EditionForeColor = System.Drawing.Color.Empty
        epeGroupEnumTextSection.Location = New System.Drawing.Point(0, 0)
        epeGroupEnumTextSection.Name = "epeGroupEnumTextSection"
        epeGroupEnumTextSection.ObjectQuery = "TextSectionData"
        epeGroupEnumTextSection.PropertyName = "Text section:"
        epeGroupEnumTextSection.Size = New System.Drawing.Size(280, 25)
        epeGroupEnumTextSection.TabIndex = 84
        Label7.AutoSize = True
        Label7.Location = New System.Drawing.Point(298, 59)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(67, 13)
        Label7.TabIndex = 83
        Label7.Text = "Edit real time"
        BooleanPropertyEditor8.AutoResizePropertyNameInContainer = True
        BooleanPropertyEditor8.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        BooleanPropertyEditor8.BitMask = CType(0, Long)
        BooleanPropertyEditor8.EditionBackColor = System.Drawing.Color.Empty
        BooleanPropertyEditor8.EditionForeColor = System.Drawing.Color.Empty
        BooleanPropertyEditor8.Location = New System.Drawing.Point(282, 53)
        BooleanPropertyEditor8.Name = "BooleanPropertyEditor8"
        BooleanPropertyEditor8.ObjectQuery = "EditRealTime"
        BooleanPropertyEditor8.PropertyNameVisible = False
        BooleanPropertyEditor8.Size = New System.Drawing.Size(19, 25)
        BooleanPropertyEditor8.TabIndex = 82
        Label6.AutoSize = True
        Label6.Location = New System.Drawing.Point(298, 6)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(87, 13)
        Label6.TabIndex = 78
        Label6.Text = "Blink text section"
        BooleanPropertyEditor7.AutoResizePropertyNameInContainer = True
        BooleanPropertyEditor7.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        BooleanPropertyEditor7.BitMask = CType(0, Long)
        BooleanPropertyEditor7.EditionBackColor = System.Drawing.Color.Empty
        BooleanPropertyEditor7.EditionForeColor = System.Drawing.Color.Empty
        BooleanPropertyEditor7.Location = New System.Drawing.Point(282, 0)
        BooleanPropertyEditor7.Name = "BooleanPropertyEditor7"
        BooleanPropertyEditor7.ObjectQuery = "BlinkString"
        BooleanPropertyEditor7.PropertyName = "Blink"
        BooleanPropertyEditor7.PropertyNameVisible = False
        BooleanPropertyEditor7.Size = New System.Drawing.Size(19, 25)
        BooleanPropertyEditor7.TabIndex = 77
        tpeGroupEnumSceneText.AllowEmptyString = True
        tpeGroupEnumSceneText.AutoResizePropertyNameInContainer = True
        tpeGroupEnumSceneText.AutoSizePropertyName = False
        tpeGroupEnumSceneText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        tpeGroupEnumSceneText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        tpeGroupEnumSceneText.DesignEditingControlsLeftOffset = 88
        tpeGroupEnumSceneText.EditingControlWidth = 175
        tpeGroupEnumSceneText.EditionBackColor = System.Drawing.Color.Empty
        tpeGroupEnumSceneText.EditionForeColor = System.Drawing.Color.Empty
        tpeGroupEnumSceneText.Location = New System.Drawing.Point(0, 26)
        tpeGroupEnumSceneText.MaxLength = 16
        tpeGroupEnumSceneText.Name = "tpeGroupEnumSceneText"
        tpeGroupEnumSceneText.ObjectQuery = "Text"
        tpeGroupEnumSceneText.PropertyName = "Text:"
        tpeGroupEnumSceneText.Size = New System.Drawing.Size(280, 25)
        tpeGroupEnumSceneText.TabIndex = 76
        epeSelectIconRegisters.AutoResizePropertyNameInContainer = True
        epeSelectIconRegisters.AutoSizeEditingControl = False
        epeSelectIconRegisters.AutoSizePropertyName = False
        epeSelectIconRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeSelectIconRegisters.DesignEditingControlsLeftOffset = 88
        epeSelectIconRegisters.EditingControlWidth = 175
        epeSelectIconRegisters.EditionBackColor = System.Drawing.Color.Empty
        epeSelectIconRegisters.EditionForeColor = System.Drawing.Color.Empty
        epeSelectIconRegisters.Location = New System.Drawing.Point(0, 52)
        epeSelectIconRegisters.Name = "epeSelectIconRegisters"
        epeSelectIconRegisters.ObjectQuery = "SceneValue"
        epeSelectIconRegisters.PropertyName = "Value:"
        epeSelectIconRegisters.Size = New System.Drawing.Size(280, 25)
        epeSelectIconRegisters.TabIndex = 71
        utabEditDateTime.Controls.Add(Me.Label21)
        utabEditDateTime.Controls.Add(Me.BooleanPropertyEditor18)
        utabEditDateTime.Controls.Add(Me.epeEditDateTimeRegisters)
        utabEditDateTime.Controls.Add(Me.epeEditDateTimeFormats)
        utabEditDateTime.Controls.Add(Me.EnumPropertyEditor1)
        utabEditDateTime.Controls.Add(Me.BooleanPropertyEditor17)
        utabEditDateTime.Controls.Add(Me.Label20)
        utabEditDateTime.Controls.Add(Me.epeEditDateTimeConditions)
        utabEditDateTime.Controls.Add(Me.tpeEditDateTimeSceneText)
        utabEditDateTime.Controls.Add(Me.epeEditDateTimeTextSection)
        utabEditDateTime.Controls.Add(Me.Label19)
        utabEditDateTime.Controls.Add(Me.BooleanPropertyEditor16)
        utabEditDateTime.Location = New System.Drawing.Point(-10000, -10000)
        utabEditDateTime.Name = "utabEditDateTime"
        utabEditDateTime.Size = New System.Drawing.Size(508, 239)
        Label21.AutoSize = True
        Label21.Location = New System.Drawing.Point(298, 59)
        Label21.Name = "Label21"
        Label21.Size = New System.Drawing.Size(59, 13)
        Label21.TabIndex = 105
        Label21.Text = "Blink value"
        BooleanPropertyEditor18.AutoResizePropertyNameInContainer = True
        BooleanPropertyEditor18.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        BooleanPropertyEditor18.BitMask = CType(0, Long)
        BooleanPropertyEditor18.EditionBackColor = System.Drawing.Color.Empty
        BooleanPropertyEditor18.EditionForeColor = System.Drawing.Color.Empty
        BooleanPropertyEditor18.Location = New System.Drawing.Point(282, 53)
        BooleanPropertyEditor18.Name = "BooleanPropertyEditor18"
        BooleanPropertyEditor18.ObjectQuery = "BlinkValue"
        BooleanPropertyEditor18.PropertyNameVisible = False
        BooleanPropertyEditor18.Size = New System.Drawing.Size(19, 25)
        BooleanPropertyEditor18.TabIndex = 104
        epeEditDateTimeRegisters.AutoResizePropertyNameInContainer = True
        epeEditDateTimeRegisters.AutoSizeEditingControl = False
        epeEditDateTimeRegisters.AutoSizePropertyName = False
        epeEditDateTimeRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeEditDateTimeRegisters.DesignEditingControlsLeftOffset = 88
        epeEditDateTimeRegisters.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Readonly
        epeEditDateTimeRegisters.EditingControlWidth = 175
        epeEditDateTimeRegisters.EditionBackColor = System.Drawing.Color.Empty
        epeEditDateTimeRegisters.EditionForeColor = System.Drawing.Color.Empty
        epeEditDateTimeRegisters.Location = New System.Drawing.Point(0, 52)
        epeEditDateTimeRegisters.Name = "epeEditDateTimeRegisters"
        epeEditDateTimeRegisters.ObjectQuery = "SceneValue"
        epeEditDateTimeRegisters.PropertyName = "Value:"
        epeEditDateTimeRegisters.Size = New System.Drawing.Size(280, 25)
        epeEditDateTimeRegisters.TabIndex = 103
        epeEditDateTimeFormats.AutoResizePropertyNameInContainer = True
        epeEditDateTimeFormats.AutoSizeEditingControl = False
        epeEditDateTimeFormats.AutoSizePropertyName = False
        epeEditDateTimeFormats.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        epeEditDateTimeFormats.DesignEditingControlsLeftOffset = 88
        epeEditDateTimeFormats.EditingControlWidth = 175
        epeEditDateTimeFormats.EditionBackColor = System.Drawing.Color.Empty
        epeEditDateTimeFormats.EditionForeColor = System.Drawing.Color.Empty
        epeEditDateTimeFormats.Location = New System.Drawing.Point(0, 79)
        epeEditDateTimeFormats.Name = "epeEditDateTimeFormats"
        epeEditDateTimeFormats.ObjectQuery = "DateTimeFormat"
    End Sub

End Class
End Namespace
