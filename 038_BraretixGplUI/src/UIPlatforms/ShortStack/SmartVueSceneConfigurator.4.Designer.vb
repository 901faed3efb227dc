Namespace UIPlatforms.ShortStack
Partial Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim CustomEnumItem1 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem2 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem3 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem4 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem5 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem6 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem7 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem8 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem9 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem10 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem11 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem12 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem13 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem14 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem15 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem16 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem17 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem18 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem19 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem20 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem21 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem22 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem23 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem24 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem25 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem26 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem27 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.epeEditDateTimeFormats.PropertyName = "Edit:"
        Me.epeEditDateTimeFormats.Size = New System.Drawing.Size(280, 25)
        Me.epeEditDateTimeFormats.TabIndex = 102
        Me.EnumPropertyEditor1.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor1.AutoSizePropertyName = False
        Me.EnumPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        CustomEnumItem1.AssociatedImage = Nothing
        CustomEnumItem1.CustomName = "No Timeout"
        CustomEnumItem1.MemberName = "No Timeout"
        CustomEnumItem1.NumericValue = CType(0, Double)
        CustomEnumItem2.AssociatedImage = Nothing
        CustomEnumItem2.CustomName = "3 seconds"
        CustomEnumItem2.MemberName = "3 seconds"
        CustomEnumItem2.NumericValue = CType(3, Double)
        CustomEnumItem3.AssociatedImage = Nothing
        CustomEnumItem3.CustomName = "5 seconds"
        CustomEnumItem3.MemberName = "5 seconds"
        CustomEnumItem3.NumericValue = CType(5, Double)
        CustomEnumItem4.AssociatedImage = Nothing
        CustomEnumItem4.CustomName = "10 seconds"
        CustomEnumItem4.MemberName = "10 seconds"
        CustomEnumItem4.NumericValue = CType(10, Double)
        CustomEnumItem5.AssociatedImage = Nothing
        CustomEnumItem5.CustomName = "15 seconds"
        CustomEnumItem5.MemberName = "15 seconds"
        CustomEnumItem5.NumericValue = CType(15, Double)
        CustomEnumItem6.AssociatedImage = Nothing
        CustomEnumItem6.CustomName = "20 seconds"
        CustomEnumItem6.MemberName = "20 seconds"
        CustomEnumItem6.NumericValue = CType(20, Double)
        CustomEnumItem7.AssociatedImage = Nothing
        CustomEnumItem7.CustomName = "25 seconds"
        CustomEnumItem7.MemberName = "25 seconds"
        CustomEnumItem7.NumericValue = CType(25, Double)
        CustomEnumItem8.AssociatedImage = Nothing
        CustomEnumItem8.CustomName = "30 seconds"
        CustomEnumItem8.MemberName = "30 seconds"
        CustomEnumItem8.NumericValue = CType(30, Double)
        CustomEnumItem9.AssociatedImage = Nothing
        CustomEnumItem9.CustomName = "35 seconds"
        CustomEnumItem9.MemberName = "35 seconds"
        CustomEnumItem9.NumericValue = CType(35, Double)
        CustomEnumItem10.AssociatedImage = Nothing
        CustomEnumItem10.CustomName = "40 seconds"
        CustomEnumItem10.MemberName = "40 seconds"
        CustomEnumItem10.NumericValue = CType(40, Double)
        CustomEnumItem11.AssociatedImage = Nothing
        CustomEnumItem11.CustomName = "45 seconds"
        CustomEnumItem11.MemberName = "45 seconds"
        CustomEnumItem11.NumericValue = CType(45, Double)
        CustomEnumItem12.AssociatedImage = Nothing
        CustomEnumItem12.CustomName = "50 seconds"
        CustomEnumItem12.MemberName = "50 seconds"
        CustomEnumItem12.NumericValue = CType(50, Double)
        CustomEnumItem13.AssociatedImage = Nothing
        CustomEnumItem13.CustomName = "55 seconds"
        CustomEnumItem13.MemberName = "55 seconds"
        CustomEnumItem13.NumericValue = CType(55, Double)
        CustomEnumItem14.AssociatedImage = Nothing
        CustomEnumItem14.CustomName = "60 seconds"
        CustomEnumItem14.MemberName = "60 seconds"
        CustomEnumItem14.NumericValue = CType(60, Double)
        CustomEnumItem15.AssociatedImage = Nothing
        CustomEnumItem15.CustomName = "3 minutes"
        CustomEnumItem15.MemberName = "3 minutes"
        CustomEnumItem15.NumericValue = CType(180, Double)
        CustomEnumItem16.AssociatedImage = Nothing
        CustomEnumItem16.CustomName = "5 minutes"
        CustomEnumItem16.MemberName = "5 minutes"
        CustomEnumItem16.NumericValue = CType(300, Double)
        CustomEnumItem17.AssociatedImage = Nothing
        CustomEnumItem17.CustomName = "10 minutes"
        CustomEnumItem17.MemberName = "10 minutes"
        CustomEnumItem17.NumericValue = CType(600, Double)
        CustomEnumItem18.AssociatedImage = Nothing
        CustomEnumItem18.CustomName = "15 minutes"
        CustomEnumItem18.MemberName = "15 minutes"
        CustomEnumItem18.NumericValue = CType(900, Double)
        CustomEnumItem19.AssociatedImage = Nothing
        CustomEnumItem19.CustomName = "20 minutes"
        CustomEnumItem19.MemberName = "20 minutes"
        CustomEnumItem19.NumericValue = CType(1200, Double)
        CustomEnumItem20.AssociatedImage = Nothing
        CustomEnumItem20.CustomName = "25 minutes"
        CustomEnumItem20.MemberName = "25 minutes"
        CustomEnumItem20.NumericValue = CType(1500, Double)
        CustomEnumItem21.AssociatedImage = Nothing
        CustomEnumItem21.CustomName = "30 minutes"
        CustomEnumItem21.MemberName = "30 minutes"
        CustomEnumItem21.NumericValue = CType(1800, Double)
        CustomEnumItem22.AssociatedImage = Nothing
        CustomEnumItem22.CustomName = "35 minutes"
        CustomEnumItem22.MemberName = "35 minutes"
        CustomEnumItem22.NumericValue = CType(2100, Double)
        CustomEnumItem23.AssociatedImage = Nothing
        CustomEnumItem23.CustomName = "40 minutes"
        CustomEnumItem23.MemberName = "40 minutes"
        CustomEnumItem23.NumericValue = CType(2400, Double)
        CustomEnumItem24.AssociatedImage = Nothing
        CustomEnumItem24.CustomName = "45 minutes"
        CustomEnumItem24.MemberName = "45 minutes"
        CustomEnumItem24.NumericValue = CType(2700, Double)
        CustomEnumItem25.AssociatedImage = Nothing
        CustomEnumItem25.CustomName = "50 minutes"
        CustomEnumItem25.MemberName = "50 minutes"
        CustomEnumItem25.NumericValue = CType(3000, Double)
        CustomEnumItem26.AssociatedImage = Nothing
        CustomEnumItem26.CustomName = "55 minutes"
        CustomEnumItem26.MemberName = "55 minutes"
        CustomEnumItem26.NumericValue = CType(3300, Double)
        CustomEnumItem27.AssociatedImage = Nothing
        CustomEnumItem27.CustomName = "60 minutes"
        CustomEnumItem27.MemberName = "60 minutes"
        CustomEnumItem27.NumericValue = CType(3600, Double)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem1)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem2)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem3)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem4)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem5)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem6)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem7)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem8)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem9)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem10)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem11)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem12)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem13)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem14)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem15)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem16)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem17)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem18)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem19)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem20)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem21)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem22)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem23)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem24)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem25)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem26)
        Me.EnumPropertyEditor1.CustomEnumItems.Add(CustomEnumItem27)
        Me.EnumPropertyEditor1.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor1.EditingControlWidth = 85
        Me.EnumPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor1.Location = New System.Drawing.Point(0, 133)
        Me.EnumPropertyEditor1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor1.Name = "EnumPropertyEditor1"
        Me.EnumPropertyEditor1.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor1.PropertyName = "Timeout:"
        Me.EnumPropertyEditor1.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor1.TabIndex = 101
        Me.BooleanPropertyEditor17.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor17.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.BooleanPropertyEditor17.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor17.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor17.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor17.Location = New System.Drawing.Point(282, 106)
        Me.BooleanPropertyEditor17.Name = "BooleanPropertyEditor17"
        Me.BooleanPropertyEditor17.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor17.PropertyNameVisible = False
        Me.BooleanPropertyEditor17.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor17.TabIndex = 100
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(298, 112)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(93, 13)
        Me.Label20.TabIndex = 99
        Me.Label20.Text = "Reverse condition"
        '
        'epeEditDateTimeConditions
        '
        Me.epeEditDateTimeConditions.AutoResizePropertyNameInContainer = True
        Me.epeEditDateTimeConditions.AutoSizeEditingControl = False
        Me.epeEditDateTimeConditions.AutoSizePropertyName = False
        Me.epeEditDateTimeConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEditDateTimeConditions.DesignEditingControlsLeftOffset = 88
        Me.epeEditDateTimeConditions.EditingControlWidth = 175
        Me.epeEditDateTimeConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeConditions.Location = New System.Drawing.Point(0, 106)
        Me.epeEditDateTimeConditions.Name = "epeEditDateTimeConditions"
        Me.epeEditDateTimeConditions.ObjectQuery = "ConditionValue"
        Me.epeEditDateTimeConditions.PropertyName = "Condition:"
        Me.epeEditDateTimeConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeEditDateTimeConditions.TabIndex = 98
        '
        'tpeEditDateTimeSceneText
        '
        Me.tpeEditDateTimeSceneText.AllowEmptyString = True
        Me.tpeEditDateTimeSceneText.AutoResizePropertyNameInContainer = True
        Me.tpeEditDateTimeSceneText.AutoSizePropertyName = False
        Me.tpeEditDateTimeSceneText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.tpeEditDateTimeSceneText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tpeEditDateTimeSceneText.DesignEditingControlsLeftOffset = 88
        Me.tpeEditDateTimeSceneText.EditingControlWidth = 175
        Me.tpeEditDateTimeSceneText.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeEditDateTimeSceneText.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeEditDateTimeSceneText.Location = New System.Drawing.Point(0, 26)
        Me.tpeEditDateTimeSceneText.MaxLength = 16
        Me.tpeEditDateTimeSceneText.Name = "tpeEditDateTimeSceneText"
        Me.tpeEditDateTimeSceneText.ObjectQuery = "Text"
        Me.tpeEditDateTimeSceneText.PropertyName = "Text:"
        Me.tpeEditDateTimeSceneText.Size = New System.Drawing.Size(280, 23)
        Me.tpeEditDateTimeSceneText.TabIndex = 88
        '
        'epeEditDateTimeTextSection
        '
        Me.epeEditDateTimeTextSection.AutoResizePropertyNameInContainer = True
        Me.epeEditDateTimeTextSection.AutoSizeEditingControl = False
        Me.epeEditDateTimeTextSection.AutoSizePropertyName = False
        Me.epeEditDateTimeTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEditDateTimeTextSection.DesignEditingControlsLeftOffset = 88
        Me.epeEditDateTimeTextSection.EditingControlWidth = 175
        Me.epeEditDateTimeTextSection.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeTextSection.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEditDateTimeTextSection.Location = New System.Drawing.Point(0, 0)
        Me.epeEditDateTimeTextSection.Name = "epeEditDateTimeTextSection"
        Me.epeEditDateTimeTextSection.ObjectQuery = "TextSectionData"
        Me.epeEditDateTimeTextSection.PropertyName = "Text section:"
        Me.epeEditDateTimeTextSection.Size = New System.Drawing.Size(280, 25)
        Me.epeEditDateTimeTextSection.TabIndex = 87
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(298, 6)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(87, 13)
        Me.Label19.TabIndex = 86
        Me.Label19.Text = "Blink text section"
        '
        'BooleanPropertyEditor16
        '
        Me.BooleanPropertyEditor16.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor16.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.BooleanPropertyEditor16.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor16.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor16.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor16.Location = New System.Drawing.Point(282, 0)
        Me.BooleanPropertyEditor16.Name = "BooleanPropertyEditor16"
        Me.BooleanPropertyEditor16.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor16.PropertyName = "Blink"
        Me.BooleanPropertyEditor16.PropertyNameVisible = False
        Me.BooleanPropertyEditor16.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor16.TabIndex = 85
        '
        'utabpScene
        '
        Me.utabpScene.Controls.Add(Me.ogbIconsSelection)
        Me.utabpScene.Controls.Add(Me.ogbSceneParameters)
        Me.utabpScene.Location = New System.Drawing.Point(0, 0)
        Me.utabpScene.Name = "utabpScene"
        Me.utabpScene.Size = New System.Drawing.Size(556, 466)
        '
        'ogbIconsSelection
        '
        Me.ogbIconsSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbIconsSelection.Controls.Add(Me.SmartVueIconSelection)
        Me.ogbIconsSelection.InheritObject = False
        Me.ogbIconsSelection.Location = New System.Drawing.Point(0, 282)
        Me.ogbIconsSelection.Name = "ogbIconsSelection"
        Me.ogbIconsSelection.Size = New System.Drawing.Size(553, 184)
        Me.ogbIconsSelection.TabIndex = 15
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
        Me.ogbSceneParameters.Size = New System.Drawing.Size(553, 274)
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
        Me.utabFunction.Size = New System.Drawing.Size(508, 239)
        Me.utabFunction.Style = CType(8, Infragistics.Win.UltraWinTabControl.UltraTabControlStyle)
        Me.utabFunction.TabIndex = 36
        UltraTab1.TabPage = Me.utabDisplayOrEdit
        UltraTab1.Text = "tab1"
        UltraTab2.TabPage = Me.utabPasswordValidation
        UltraTab2.Text = "tab4"
        UltraTab3.TabPage = Me.utabChangeRegister
        UltraTab3.Text = "tab6"
        UltraTab4.TabPage = Me.utabShowHardwareInfo
        UltraTab4.Text = "tab7"
        UltraTab5.TabPage = Me.utabSelectStringEnum
        UltraTab5.Text = "tab8"
        UltraTab6.TabPage = Me.utabSelectValueEnum
        UltraTab6.Text = "tab9"
        UltraTab7.TabPage = Me.utabSelectGroupEnum
        UltraTab7.Text = "tab10"
        UltraTab8.TabPage = Me.utabEditDateTime
        UltraTab8.Text = "tab2"
        Me.utabFunction.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6, UltraTab7, UltraTab8})
        '
        'UltraTabSharedControlsPage2
        '
        Me.UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
        Me.UltraTabSharedControlsPage2.Size = New System.Drawing.Size(508, 239)
        '
        'utabpSubMenu
        '
        Me.utabpSubMenu.Controls.Add(Me.ogbSceneMenu)
        Me.utabpSubMenu.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabpSubMenu.Name = "utabpSubMenu"
        Me.utabpSubMenu.Size = New System.Drawing.Size(556, 466)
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
        Me.ogbSceneMenu.Size = New System.Drawing.Size(556, 466)
        Me.ogbSceneMenu.TabIndex = 15
        Me.ogbSceneMenu.TabStop = False
        Me.ogbSceneMenu.Text = "Menu Scene"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(311, 57)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(93, 13)
        Me.Label16.TabIndex = 67
        Me.Label16.Text = "Reverse condition"
        '
        'BooleanPropertyEditor14
        '
        Me.BooleanPropertyEditor14.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor14.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.BooleanPropertyEditor14.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor14.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor14.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor14.Location = New System.Drawing.Point(295, 51)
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
        Me.epeMenuSceneCondition.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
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
        Me.EnumPropertyEditor10.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        CustomEnumItem28.AssociatedImage = Nothing
        CustomEnumItem28.CustomName = "No Timeout"
        CustomEnumItem28.MemberName = "No Timeout"
        CustomEnumItem28.NumericValue = CType(0, Double)
        CustomEnumItem29.AssociatedImage = Nothing
        CustomEnumItem29.CustomName = "3 seconds"
        CustomEnumItem29.MemberName = "3 seconds"
        CustomEnumItem29.NumericValue = CType(3, Double)
        CustomEnumItem30.AssociatedImage = Nothing
        CustomEnumItem30.CustomName = "5 seconds"
        CustomEnumItem30.MemberName = "5 seconds"
        CustomEnumItem30.NumericValue = CType(5, Double)
        CustomEnumItem31.AssociatedImage = Nothing
        CustomEnumItem31.CustomName = "10 seconds"
        CustomEnumItem31.MemberName = "10 seconds"
        CustomEnumItem31.NumericValue = CType(10, Double)
        CustomEnumItem32.AssociatedImage = Nothing
        CustomEnumItem32.CustomName = "15 seconds"
        CustomEnumItem32.MemberName = "15 seconds"
        CustomEnumItem32.NumericValue = CType(15, Double)
        CustomEnumItem33.AssociatedImage = Nothing
        CustomEnumItem33.CustomName = "20 seconds"
        CustomEnumItem33.MemberName = "20 seconds"
        CustomEnumItem33.NumericValue = CType(20, Double)
        CustomEnumItem34.AssociatedImage = Nothing
        CustomEnumItem34.CustomName = "25 seconds"
        CustomEnumItem34.MemberName = "25 seconds"
        CustomEnumItem34.NumericValue = CType(25, Double)
        CustomEnumItem35.AssociatedImage = Nothing
        CustomEnumItem35.CustomName = "30 seconds"
        CustomEnumItem35.MemberName = "30 seconds"
        CustomEnumItem35.NumericValue = CType(30, Double)
        CustomEnumItem36.AssociatedImage = Nothing
        CustomEnumItem36.CustomName = "35 seconds"
        CustomEnumItem36.MemberName = "35 seconds"
        CustomEnumItem36.NumericValue = CType(35, Double)
        CustomEnumItem37.AssociatedImage = Nothing
        CustomEnumItem37.CustomName = "40 seconds"
        CustomEnumItem37.MemberName = "40 seconds"
        CustomEnumItem37.NumericValue = CType(40, Double)
        CustomEnumItem38.AssociatedImage = Nothing
        CustomEnumItem38.CustomName = "45 seconds"
        CustomEnumItem38.MemberName = "45 seconds"
        CustomEnumItem38.NumericValue = CType(45, Double)
        CustomEnumItem39.AssociatedImage = Nothing
        CustomEnumItem39.CustomName = "50 seconds"
        CustomEnumItem39.MemberName = "50 seconds"
        CustomEnumItem39.NumericValue = CType(50, Double)
        CustomEnumItem40.AssociatedImage = Nothing
        CustomEnumItem40.CustomName = "55 seconds"
        CustomEnumItem40.MemberName = "55 seconds"
        CustomEnumItem40.NumericValue = CType(55, Double)
        CustomEnumItem41.AssociatedImage = Nothing
        CustomEnumItem41.CustomName = "60 seconds"
        CustomEnumItem41.MemberName = "60 seconds"
        CustomEnumItem41.NumericValue = CType(60, Double)
        CustomEnumItem42.AssociatedImage = Nothing
        CustomEnumItem42.CustomName = "3 minutes"
        CustomEnumItem42.MemberName = "3 minutes"
        CustomEnumItem42.NumericValue = CType(180, Double)
        CustomEnumItem43.AssociatedImage = Nothing
        CustomEnumItem43.CustomName = "5 minutes"
        CustomEnumItem43.MemberName = "5 minutes"
        CustomEnumItem43.NumericValue = CType(300, Double)
        CustomEnumItem44.AssociatedImage = Nothing
        CustomEnumItem44.CustomName = "10 minutes"
        CustomEnumItem44.MemberName = "10 minutes"
        CustomEnumItem44.NumericValue = CType(600, Double)
        CustomEnumItem45.AssociatedImage = Nothing
        CustomEnumItem45.CustomName = "15 minutes"
        CustomEnumItem45.MemberName = "15 minutes"
        CustomEnumItem45.NumericValue = CType(900, Double)
        CustomEnumItem46.AssociatedImage = Nothing
        CustomEnumItem46.CustomName = "20 minutes"
        CustomEnumItem46.MemberName = "20 minutes"
        CustomEnumItem46.NumericValue = CType(1200, Double)
        CustomEnumItem47.AssociatedImage = Nothing
        CustomEnumItem47.CustomName = "25 minutes"
        CustomEnumItem47.MemberName = "25 minutes"
        CustomEnumItem47.NumericValue = CType(1500, Double)
        CustomEnumItem48.AssociatedImage = Nothing
        CustomEnumItem48.CustomName = "30 minutes"
        CustomEnumItem48.MemberName = "30 minutes"
        CustomEnumItem48.NumericValue = CType(1800, Double)
        CustomEnumItem49.AssociatedImage = Nothing
        CustomEnumItem49.CustomName = "35 minutes"
        CustomEnumItem49.MemberName = "35 minutes"
        CustomEnumItem49.NumericValue = CType(2100, Double)
        CustomEnumItem50.AssociatedImage = Nothing
        CustomEnumItem50.CustomName = "40 minutes"
        CustomEnumItem50.MemberName = "40 minutes"
        CustomEnumItem50.NumericValue = CType(2400, Double)
        CustomEnumItem51.AssociatedImage = Nothing
        CustomEnumItem51.CustomName = "45 minutes"
        CustomEnumItem51.MemberName = "45 minutes"
        CustomEnumItem51.NumericValue = CType(2700, Double)
        CustomEnumItem52.AssociatedImage = Nothing
        CustomEnumItem52.CustomName = "50 minutes"
        CustomEnumItem52.MemberName = "50 minutes"
        CustomEnumItem52.NumericValue = CType(3000, Double)
        CustomEnumItem53.AssociatedImage = Nothing
        CustomEnumItem53.CustomName = "55 minutes"
        CustomEnumItem53.MemberName = "55 minutes"
        CustomEnumItem53.NumericValue = CType(3300, Double)
        CustomEnumItem54.AssociatedImage = Nothing
        CustomEnumItem54.CustomName = "60 minutes"
        CustomEnumItem54.MemberName = "60 minutes"
        CustomEnumItem54.NumericValue = CType(3600, Double)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem28)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem29)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem30)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem31)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem32)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem33)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem34)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem35)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem36)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem37)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem38)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem39)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem40)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem41)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem42)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem43)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem44)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem45)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem46)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem47)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem48)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem49)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem50)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem51)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem52)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem53)
        Me.EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem54)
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
        Me.tpeSceneMenuText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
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
        Me.utabValueRegister.Size = New System.Drawing.Size(556, 466)
        '
        'ogbValueRegister
        '
        Me.ogbValueRegister.Controls.Add(Me.valueRegisterLonworksObject)
        Me.ogbValueRegister.Controls.Add(Me.epeUnit)
        Me.ogbValueRegister.Controls.Add(Me.npeDefault)
        Me.ogbValueRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbValueRegister.InheritObject = False
        Me.ogbValueRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbValueRegister.Name = "ogbValueRegister"
        Me.ogbValueRegister.Size = New System.Drawing.Size(556, 466)
        Me.ogbValueRegister.TabIndex = 0
        Me.ogbValueRegister.TabStop = False
        Me.ogbValueRegister.Text = "Numeric Value"
        '
        'valueRegisterLonworksObject
        '
        Me.valueRegisterLonworksObject.AutoResizePropertyNameInContainer = True
        Me.valueRegisterLonworksObject.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.valueRegisterLonworksObject.EditionBackColor = System.Drawing.Color.Empty
        Me.valueRegisterLonworksObject.EditionForeColor = System.Drawing.Color.Empty
        Me.valueRegisterLonworksObject.InheritObject = False
        Me.valueRegisterLonworksObject.Location = New System.Drawing.Point(14, 82)
        Me.valueRegisterLonworksObject.Name = "valueRegisterLonworksObject"
        Me.valueRegisterLonworksObject.ObjectQuery = "ResourceIdentifier"
        Me.valueRegisterLonworksObject.PropertyName = "Link to LonWorks object:"
        Me.valueRegisterLonworksObject.Size = New System.Drawing.Size(503, 23)
        Me.valueRegisterLonworksObject.TabIndex = 53
        '
        'epeUnit
        '
        Me.epeUnit.AutoResizePropertyNameInContainer = True
        Me.epeUnit.AutoSizeEditingControl = False
        Me.epeUnit.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeUnit.EditingControlWidth = 250
        Me.epeUnit.EditionBackColor = System.Drawing.Color.Empty
        Me.epeUnit.EditionForeColor = System.Drawing.Color.Empty
        Me.epeUnit.Location = New System.Drawing.Point(14, 26)
        Me.epeUnit.Name = "epeUnit"
        Me.epeUnit.ObjectQuery = "Unit"
        Me.epeUnit.PropertyName = "Unit:"
        Me.epeUnit.Size = New System.Drawing.Size(503, 25)
        Me.epeUnit.TabIndex = 51
        '
        'npeDefault
        '
        Me.npeDefault.AutoResizePropertyNameInContainer = True
        Me.npeDefault.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.npeDefault.EditingControlWidth = 60
        Me.npeDefault.EditionBackColor = System.Drawing.Color.Empty
        Me.npeDefault.EditionForeColor = System.Drawing.Color.Empty
        Me.npeDefault.Location = New System.Drawing.Point(14, 54)
        Me.npeDefault.MaximumValue = 3.4028234663852886E+38
        Me.npeDefault.MinimumValue = -3.4028234663852886E+38
        Me.npeDefault.Name = "npeDefault"
        Me.npeDefault.ObjectQuery = "DefaultValue"
        Me.npeDefault.PropertyName = "Default value:"
        Me.npeDefault.RangeVisible = False
        Me.npeDefault.Size = New System.Drawing.Size(280, 25)
        Me.npeDefault.TabIndex = 49
        Me.npeDefault.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'utabEnumerations
        '
        Me.utabEnumerations.Controls.Add(Me.ogbEnumeration)
        Me.utabEnumerations.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabEnumerations.Name = "utabEnumerations"
        Me.utabEnumerations.Size = New System.Drawing.Size(556, 466)
        '
        'ogbEnumeration
        '
        Me.ogbEnumeration.Controls.Add(Me.npeStartBase)
        Me.ogbEnumeration.Controls.Add(Me.dgvEnumMembers)
        Me.ogbEnumeration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbEnumeration.InheritObject = False
        Me.ogbEnumeration.Location = New System.Drawing.Point(0, 0)
        Me.ogbEnumeration.Name = "ogbEnumeration"
        Me.ogbEnumeration.Size = New System.Drawing.Size(556, 466)
        Me.ogbEnumeration.TabIndex = 17
        Me.ogbEnumeration.TabStop = False
        Me.ogbEnumeration.Text = "Enumeration"
        '
        'npeStartBase
        '
        Me.npeStartBase.AutoResizePropertyNameInContainer = True
        Me.npeStartBase.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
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
        Me.npeStartBase.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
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
        Me.dgvEnumMembers.Size = New System.Drawing.Size(527, 351)
        Me.dgvEnumMembers.TabIndex = 44
        '
        'MemberValue
        '
        Me.MemberValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.GrayText
        Me.MemberValue.DefaultCellStyle = DataGridViewCellStyle1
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
        Me.utabCompilationErrors.Size = New System.Drawing.Size(556, 466)
        '
        'gbErrorList
        '
        Me.gbErrorList.Controls.Add(Me.dgvCompilationErrors)
        Me.gbErrorList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbErrorList.Location = New System.Drawing.Point(0, 0)
        Me.gbErrorList.Name = "gbErrorList"
        Me.gbErrorList.Size = New System.Drawing.Size(556, 466)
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
        Me.dgvCompilationErrors.Size = New System.Drawing.Size(530, 417)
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
        Me.utabConditions.Size = New System.Drawing.Size(556, 466)
        '
        'ogbConditions
        '
        Me.ogbConditions.Controls.Add(Me.Label18)
        Me.ogbConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbConditions.InheritObject = False
        Me.ogbConditions.Location = New System.Drawing.Point(0, 0)
        Me.ogbConditions.Name = "ogbConditions"
        Me.ogbConditions.Size = New System.Drawing.Size(556, 466)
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
        Me.utabEnumRegister.Size = New System.Drawing.Size(556, 466)
        '
        'ogbEnumRegister
        '
        Me.ogbEnumRegister.Controls.Add(Me.FlowLayoutPanel1)
        Me.ogbEnumRegister.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbEnumRegister.InheritObject = False
        Me.ogbEnumRegister.Location = New System.Drawing.Point(0, 0)
        Me.ogbEnumRegister.Name = "ogbEnumRegister"
        Me.ogbEnumRegister.Size = New System.Drawing.Size(556, 466)
        Me.ogbEnumRegister.TabIndex = 1
        Me.ogbEnumRegister.TabStop = False
        Me.ogbEnumRegister.Text = "Enumeration Value"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.epeEnumRegisterDefault)
        Me.FlowLayoutPanel1.Controls.Add(Me.epeEnum)
        Me.FlowLayoutPanel1.Controls.Add(Me.enumRegisterLonworksObject)
        Me.FlowLayoutPanel1.Controls.Add(Me.epeUnitRegisterSelection)
        Me.FlowLayoutPanel1.Controls.Add(Me.npeIconStartBase)
        Me.FlowLayoutPanel1.Controls.Add(Me.dgvIconMembers)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(14, 23)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(506, 437)
        Me.FlowLayoutPanel1.TabIndex = 62
        '
        'epeEnumRegisterDefault
        '
        Me.epeEnumRegisterDefault.AutoResizePropertyNameInContainer = True
        Me.epeEnumRegisterDefault.AutoSizeEditingControl = False
        Me.epeEnumRegisterDefault.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEnumRegisterDefault.EditingControlWidth = 250
        Me.epeEnumRegisterDefault.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEnumRegisterDefault.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEnumRegisterDefault.Location = New System.Drawing.Point(0, 3)
        Me.epeEnumRegisterDefault.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.epeEnumRegisterDefault.Name = "epeEnumRegisterDefault"
        Me.epeEnumRegisterDefault.ObjectQuery = "DefaultValue"
        Me.epeEnumRegisterDefault.PropertyName = "Default value:"
        Me.epeEnumRegisterDefault.Size = New System.Drawing.Size(450, 25)
        Me.epeEnumRegisterDefault.TabIndex = 58
        '
        'epeEnum
        '
        Me.epeEnum.AutoResizePropertyNameInContainer = True
        Me.epeEnum.AutoSizeEditingControl = False
        Me.epeEnum.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        Me.epeEnum.EditingControlWidth = 250
        Me.epeEnum.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEnum.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEnum.Location = New System.Drawing.Point(0, 31)
        Me.epeEnum.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.epeEnum.Name = "epeEnum"
        Me.epeEnum.ObjectQuery = "EnumerationValue"
        Me.epeEnum.PropertyName = "Enumeration:"
        Me.epeEnum.Size = New System.Drawing.Size(450, 25)
        Me.epeEnum.TabIndex = 55
        '
        'enumRegisterLonworksObject
        '
        Me.enumRegisterLonworksObject.AutoResizePropertyNameInContainer = True
    End Sub

End Class
End Namespace
