Imports Braretix.Network.Win

Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form. 
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim CustomEnumItem1 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem2 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem3 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem4 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem5 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem6 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem7 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem8 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem9 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem10 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem11 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem12 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem13 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem14 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem15 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem16 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem17 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem18 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem19 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem20 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem21 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem22 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem23 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem24 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem25 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem26 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem27 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem28 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem29 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem30 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem31 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem32 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem33 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem34 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem35 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem36 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem37 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem38 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem39 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem40 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem41 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem42 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem43 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem44 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem45 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem46 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem47 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem48 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem49 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem50 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem51 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem52 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem53 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Dim CustomEnumItem54 As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem()
        Me.BooleanPropertyEditor1.PropertyName = "Blink"
        Me.BooleanPropertyEditor1.PropertyNameVisible = False
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor1.TabIndex = 64
        Me.epeSelectStringRegisters.AutoResizePropertyNameInContainer = True
        Me.epeSelectStringRegisters.AutoSizeEditingControl = False
        Me.epeSelectStringRegisters.AutoSizePropertyName = False
        Me.epeSelectStringRegisters.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeSelectStringRegisters.DesignEditingControlsLeftOffset = 88
        Me.epeSelectStringRegisters.EditingControlWidth = 175
        Me.epeSelectStringRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeSelectStringRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeSelectStringRegisters.Location = New System.Drawing.Point(0, 0)
        Me.epeSelectStringRegisters.Name = "epeSelectStringRegisters"
        Me.epeSelectStringRegisters.ObjectQuery = "SceneValue"
        Me.epeSelectStringRegisters.PropertyName = "Text:"
        Me.epeSelectStringRegisters.Size = New System.Drawing.Size(280, 25)
        Me.epeSelectStringRegisters.TabIndex = 58
        '
        'utabSelectValueEnum
        '
        Me.utabSelectValueEnum.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.utabSelectValueEnum.Controls.Add(Me.Label14)
        Me.utabSelectValueEnum.Controls.Add(Me.BooleanPropertyEditor6)
        Me.utabSelectValueEnum.Controls.Add(Me.epeValueEnumConditions)
        Me.utabSelectValueEnum.Controls.Add(Me.epeValueEnumTextSection)
        Me.utabSelectValueEnum.Controls.Add(Me.lblEditRealTimeSelectValueEnum)
        Me.utabSelectValueEnum.Controls.Add(Me.bpeEditRealTimeSelectValueEnum)
        Me.utabSelectValueEnum.Controls.Add(Me.Label10)
        Me.utabSelectValueEnum.Controls.Add(Me.BooleanPropertyEditor12)
        Me.utabSelectValueEnum.Controls.Add(Me.lblBlinkTextSelectValueEnum)
        Me.utabSelectValueEnum.Controls.Add(Me.bpeBlinkTextSelectValueEnum)
        Me.utabSelectValueEnum.Controls.Add(Me.tpeSelectValueEnumText)
        Me.utabSelectValueEnum.Controls.Add(Me.epeSelectValueRegisters)
        Me.utabSelectValueEnum.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabSelectValueEnum.Name = "utabSelectValueEnum"
        Me.utabSelectValueEnum.Size = New System.Drawing.Size(516, 239)
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.opnlStringValueFilter)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.EnumPropertyEditor8)
        Me.ObjectFlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(0, 106)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(384, 64)
        Me.ObjectFlowLayoutPanel1.TabIndex = 99
        '
        'opnlStringValueFilter
        '
        Me.opnlStringValueFilter.Controls.Add(Me.btnStringValueFilter)
        Me.opnlStringValueFilter.Controls.Add(Me.tpeValueAvailability)
        Me.opnlStringValueFilter.Location = New System.Drawing.Point(0, 0)
        Me.opnlStringValueFilter.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.opnlStringValueFilter.Name = "opnlStringValueFilter"
        Me.opnlStringValueFilter.Size = New System.Drawing.Size(358, 25)
        Me.opnlStringValueFilter.TabIndex = 97
        '
        'btnStringValueFilter
        '
        Me.btnStringValueFilter.Location = New System.Drawing.Point(241, 1)
        Me.btnStringValueFilter.Name = "btnStringValueFilter"
        Me.btnStringValueFilter.Size = New System.Drawing.Size(24, 22)
        Me.btnStringValueFilter.TabIndex = 96
        Me.btnStringValueFilter.Text = "..."
        Me.btnStringValueFilter.UseVisualStyleBackColor = True
        '
        'tpeValueAvailability
        '
        Me.tpeValueAvailability.AllowEmptyString = True
        Me.tpeValueAvailability.AutoResizePropertyNameInContainer = True
        Me.tpeValueAvailability.AutoSizePropertyName = False
        Me.tpeValueAvailability.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.tpeValueAvailability.DesignEditingControlsLeftOffset = 88
        Me.tpeValueAvailability.DisplayMode = Network.Win.PropertyEditorDisplayMode.Standard
        Me.tpeValueAvailability.EditingControlWidth = 148
        Me.tpeValueAvailability.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeValueAvailability.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeValueAvailability.Location = New System.Drawing.Point(0, 0)
        Me.tpeValueAvailability.MaxLength = 32767
        Me.tpeValueAvailability.Name = "tpeValueAvailability"
        Me.tpeValueAvailability.ObjectQuery = "TextFilter"
        Me.tpeValueAvailability.PropertyName = "Filter:"
        Me.tpeValueAvailability.Size = New System.Drawing.Size(244, 25)
        Me.tpeValueAvailability.TabIndex = 97
        '
        'EnumPropertyEditor8
        '
        Me.EnumPropertyEditor8.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor8.AutoSizePropertyName = False
        Me.EnumPropertyEditor8.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem1.AssociatedImage = Nothing
        CustomEnumItem1.CustomName = "No Timeout"
        CustomEnumItem1.MemberName = "No Timeout"
        CustomEnumItem1.NumericValue = 0.0R
        CustomEnumItem2.AssociatedImage = Nothing
        CustomEnumItem2.CustomName = "3 seconds"
        CustomEnumItem2.MemberName = "3 seconds"
        CustomEnumItem2.NumericValue = 3.0R
        CustomEnumItem3.AssociatedImage = Nothing
        CustomEnumItem3.CustomName = "5 seconds"
        CustomEnumItem3.MemberName = "5 seconds"
        CustomEnumItem3.NumericValue = 5.0R
        CustomEnumItem4.AssociatedImage = Nothing
        CustomEnumItem4.CustomName = "10 seconds"
        CustomEnumItem4.MemberName = "10 seconds"
        CustomEnumItem4.NumericValue = 10.0R
        CustomEnumItem5.AssociatedImage = Nothing
        CustomEnumItem5.CustomName = "15 seconds"
        CustomEnumItem5.MemberName = "15 seconds"
        CustomEnumItem5.NumericValue = 15.0R
        CustomEnumItem6.AssociatedImage = Nothing
        CustomEnumItem6.CustomName = "20 seconds"
        CustomEnumItem6.MemberName = "20 seconds"
        CustomEnumItem6.NumericValue = 20.0R
        CustomEnumItem7.AssociatedImage = Nothing
        CustomEnumItem7.CustomName = "25 seconds"
        CustomEnumItem7.MemberName = "25 seconds"
        CustomEnumItem7.NumericValue = 25.0R
        CustomEnumItem8.AssociatedImage = Nothing
        CustomEnumItem8.CustomName = "30 seconds"
        CustomEnumItem8.MemberName = "30 seconds"
        CustomEnumItem8.NumericValue = 30.0R
        CustomEnumItem9.AssociatedImage = Nothing
        CustomEnumItem9.CustomName = "35 seconds"
        CustomEnumItem9.MemberName = "35 seconds"
        CustomEnumItem9.NumericValue = 35.0R
        CustomEnumItem10.AssociatedImage = Nothing
        CustomEnumItem10.CustomName = "40 seconds"
        CustomEnumItem10.MemberName = "40 seconds"
        CustomEnumItem10.NumericValue = 40.0R
        CustomEnumItem11.AssociatedImage = Nothing
        CustomEnumItem11.CustomName = "45 seconds"
        CustomEnumItem11.MemberName = "45 seconds"
        CustomEnumItem11.NumericValue = 45.0R
        CustomEnumItem12.AssociatedImage = Nothing
        CustomEnumItem12.CustomName = "50 seconds"
        CustomEnumItem12.MemberName = "50 seconds"
        CustomEnumItem12.NumericValue = 50.0R
        CustomEnumItem13.AssociatedImage = Nothing
        CustomEnumItem13.CustomName = "55 seconds"
        CustomEnumItem13.MemberName = "55 seconds"
        CustomEnumItem13.NumericValue = 55.0R
        CustomEnumItem14.AssociatedImage = Nothing
        CustomEnumItem14.CustomName = "60 seconds"
        CustomEnumItem14.MemberName = "60 seconds"
        CustomEnumItem14.NumericValue = 60.0R
        CustomEnumItem15.AssociatedImage = Nothing
        CustomEnumItem15.CustomName = "3 minutes"
        CustomEnumItem15.MemberName = "3 minutes"
        CustomEnumItem15.NumericValue = 180.0R
        CustomEnumItem16.AssociatedImage = Nothing
        CustomEnumItem16.CustomName = "5 minutes"
        CustomEnumItem16.MemberName = "5 minutes"
        CustomEnumItem16.NumericValue = 300.0R
        CustomEnumItem17.AssociatedImage = Nothing
        CustomEnumItem17.CustomName = "10 minutes"
        CustomEnumItem17.MemberName = "10 minutes"
        CustomEnumItem17.NumericValue = 600.0R
        CustomEnumItem18.AssociatedImage = Nothing
        CustomEnumItem18.CustomName = "15 minutes"
        CustomEnumItem18.MemberName = "15 minutes"
        CustomEnumItem18.NumericValue = 900.0R
        CustomEnumItem19.AssociatedImage = Nothing
        CustomEnumItem19.CustomName = "20 minutes"
        CustomEnumItem19.MemberName = "20 minutes"
        CustomEnumItem19.NumericValue = 1200.0R
        CustomEnumItem20.AssociatedImage = Nothing
        CustomEnumItem20.CustomName = "25 minutes"
        CustomEnumItem20.MemberName = "25 minutes"
        CustomEnumItem20.NumericValue = 1500.0R
        CustomEnumItem21.AssociatedImage = Nothing
        CustomEnumItem21.CustomName = "30 minutes"
        CustomEnumItem21.MemberName = "30 minutes"
        CustomEnumItem21.NumericValue = 1800.0R
        CustomEnumItem22.AssociatedImage = Nothing
        CustomEnumItem22.CustomName = "35 minutes"
        CustomEnumItem22.MemberName = "35 minutes"
        CustomEnumItem22.NumericValue = 2100.0R
        CustomEnumItem23.AssociatedImage = Nothing
        CustomEnumItem23.CustomName = "40 minutes"
        CustomEnumItem23.MemberName = "40 minutes"
        CustomEnumItem23.NumericValue = 2400.0R
        CustomEnumItem24.AssociatedImage = Nothing
        CustomEnumItem24.CustomName = "45 minutes"
        CustomEnumItem24.MemberName = "45 minutes"
        CustomEnumItem24.NumericValue = 2700.0R
        CustomEnumItem25.AssociatedImage = Nothing
        CustomEnumItem25.CustomName = "50 minutes"
        CustomEnumItem25.MemberName = "50 minutes"
        CustomEnumItem25.NumericValue = 3000.0R
        CustomEnumItem26.AssociatedImage = Nothing
        CustomEnumItem26.CustomName = "55 minutes"
        CustomEnumItem26.MemberName = "55 minutes"
        CustomEnumItem26.NumericValue = 3300.0R
        CustomEnumItem27.AssociatedImage = Nothing
        CustomEnumItem27.CustomName = "60 minutes"
        CustomEnumItem27.MemberName = "60 minutes"
        CustomEnumItem27.NumericValue = 3600.0R
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem1)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem2)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem3)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem4)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem5)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem6)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem7)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem8)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem9)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem10)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem11)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem12)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem13)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem14)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem15)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem16)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem17)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem18)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem19)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem20)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem21)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem22)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem23)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem24)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem25)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem26)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem27)
        Me.EnumPropertyEditor8.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor8.EditingControlWidth = 85
        Me.EnumPropertyEditor8.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor8.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor8.Location = New System.Drawing.Point(0, 27)
        Me.EnumPropertyEditor8.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor8.Name = "EnumPropertyEditor8"
        Me.EnumPropertyEditor8.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor8.PropertyName = "Timeout:"
        Me.EnumPropertyEditor8.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor8.TabIndex = 91
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(296, 85)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(93, 13)
        Me.Label14.TabIndex = 94
        Me.Label14.Text = "Reverse condition"
        '
        'BooleanPropertyEditor6
        '
        Me.BooleanPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor6.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor6.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor6.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor6.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor6.Location = New System.Drawing.Point(280, 79)
        Me.BooleanPropertyEditor6.Name = "BooleanPropertyEditor6"
        Me.BooleanPropertyEditor6.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor6.PropertyNameVisible = False
        Me.BooleanPropertyEditor6.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor6.TabIndex = 93
        '
        'epeValueEnumConditions
        '
        Me.epeValueEnumConditions.AutoResizePropertyNameInContainer = True
        Me.epeValueEnumConditions.AutoSizeEditingControl = False
        Me.epeValueEnumConditions.AutoSizePropertyName = False
        Me.epeValueEnumConditions.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeValueEnumConditions.DesignEditingControlsLeftOffset = 88
        Me.epeValueEnumConditions.EditingControlWidth = 175
        Me.epeValueEnumConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeValueEnumConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeValueEnumConditions.Location = New System.Drawing.Point(0, 79)
        Me.epeValueEnumConditions.Name = "epeValueEnumConditions"
        Me.epeValueEnumConditions.ObjectQuery = "ConditionValue"
        Me.epeValueEnumConditions.PropertyName = "Condition:"
        Me.epeValueEnumConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeValueEnumConditions.TabIndex = 92
        '
        'epeValueEnumTextSection
        '
        Me.epeValueEnumTextSection.AutoResizePropertyNameInContainer = True
        Me.epeValueEnumTextSection.AutoSizeEditingControl = False
        Me.epeValueEnumTextSection.AutoSizePropertyName = False
        Me.epeValueEnumTextSection.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeValueEnumTextSection.DesignEditingControlsLeftOffset = 88
        Me.epeValueEnumTextSection.EditingControlWidth = 175
        Me.epeValueEnumTextSection.EditionBackColor = System.Drawing.Color.Empty
        Me.epeValueEnumTextSection.EditionForeColor = System.Drawing.Color.Empty
        Me.epeValueEnumTextSection.Location = New System.Drawing.Point(0, 0)
        Me.epeValueEnumTextSection.Name = "epeValueEnumTextSection"
        Me.epeValueEnumTextSection.ObjectQuery = "TextSectionData"
        Me.epeValueEnumTextSection.PropertyName = "Text section:"
        Me.epeValueEnumTextSection.Size = New System.Drawing.Size(280, 25)
        Me.epeValueEnumTextSection.TabIndex = 90
        '
        'lblEditRealTimeSelectValueEnum
        '
        Me.lblEditRealTimeSelectValueEnum.AutoSize = True
        Me.lblEditRealTimeSelectValueEnum.Location = New System.Drawing.Point(374, 59)
        Me.lblEditRealTimeSelectValueEnum.Name = "lblEditRealTimeSelectValueEnum"
        Me.lblEditRealTimeSelectValueEnum.Size = New System.Drawing.Size(67, 13)
        Me.lblEditRealTimeSelectValueEnum.TabIndex = 89
        Me.lblEditRealTimeSelectValueEnum.Text = "Edit real time"
        '
        'bpeEditRealTimeSelectValueEnum
        '
        Me.bpeEditRealTimeSelectValueEnum.AutoResizePropertyNameInContainer = True
        Me.bpeEditRealTimeSelectValueEnum.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.bpeEditRealTimeSelectValueEnum.BitMask = CType(0, Long)
        Me.bpeEditRealTimeSelectValueEnum.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeEditRealTimeSelectValueEnum.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeEditRealTimeSelectValueEnum.Location = New System.Drawing.Point(358, 53)
        Me.bpeEditRealTimeSelectValueEnum.Name = "bpeEditRealTimeSelectValueEnum"
        Me.bpeEditRealTimeSelectValueEnum.ObjectQuery = "EditRealTime"
        Me.bpeEditRealTimeSelectValueEnum.PropertyNameVisible = False
        Me.bpeEditRealTimeSelectValueEnum.Size = New System.Drawing.Size(19, 25)
        Me.bpeEditRealTimeSelectValueEnum.TabIndex = 88
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(296, 59)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(59, 13)
        Me.Label10.TabIndex = 87
        Me.Label10.Text = "Blink value"
        '
        'BooleanPropertyEditor12
        '
        Me.BooleanPropertyEditor12.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor12.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor12.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor12.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor12.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor12.Location = New System.Drawing.Point(280, 53)
        Me.BooleanPropertyEditor12.Name = "BooleanPropertyEditor12"
        Me.BooleanPropertyEditor12.ObjectQuery = "BlinkValue"
        Me.BooleanPropertyEditor12.PropertyNameVisible = False
        Me.BooleanPropertyEditor12.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor12.TabIndex = 86
        '
        'lblBlinkTextSelectValueEnum
        '
        Me.lblBlinkTextSelectValueEnum.AutoSize = True
        Me.lblBlinkTextSelectValueEnum.Location = New System.Drawing.Point(296, 6)
        Me.lblBlinkTextSelectValueEnum.Name = "lblBlinkTextSelectValueEnum"
        Me.lblBlinkTextSelectValueEnum.Size = New System.Drawing.Size(87, 13)
        Me.lblBlinkTextSelectValueEnum.TabIndex = 85
        Me.lblBlinkTextSelectValueEnum.Text = "Blink text section"
        '
        'bpeBlinkTextSelectValueEnum
        '
        Me.bpeBlinkTextSelectValueEnum.AutoResizePropertyNameInContainer = True
        Me.bpeBlinkTextSelectValueEnum.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.bpeBlinkTextSelectValueEnum.BitMask = CType(0, Long)
        Me.bpeBlinkTextSelectValueEnum.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeBlinkTextSelectValueEnum.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeBlinkTextSelectValueEnum.Location = New System.Drawing.Point(280, 0)
        Me.bpeBlinkTextSelectValueEnum.Name = "bpeBlinkTextSelectValueEnum"
        Me.bpeBlinkTextSelectValueEnum.ObjectQuery = "BlinkString"
        Me.bpeBlinkTextSelectValueEnum.PropertyName = "Blink"
        Me.bpeBlinkTextSelectValueEnum.PropertyNameVisible = False
        Me.bpeBlinkTextSelectValueEnum.Size = New System.Drawing.Size(19, 25)
        Me.bpeBlinkTextSelectValueEnum.TabIndex = 84
        '
        'tpeSelectValueEnumText
        '
        Me.tpeSelectValueEnumText.AllowEmptyString = True
        Me.tpeSelectValueEnumText.AutoResizePropertyNameInContainer = True
        Me.tpeSelectValueEnumText.AutoSizePropertyName = False
        Me.tpeSelectValueEnumText.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.tpeSelectValueEnumText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tpeSelectValueEnumText.DesignEditingControlsLeftOffset = 88
        Me.tpeSelectValueEnumText.EditingControlWidth = 175
        Me.tpeSelectValueEnumText.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeSelectValueEnumText.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeSelectValueEnumText.Location = New System.Drawing.Point(0, 26)
        Me.tpeSelectValueEnumText.MaxLength = 16
        Me.tpeSelectValueEnumText.Name = "tpeSelectValueEnumText"
        Me.tpeSelectValueEnumText.ObjectQuery = "Text"
        Me.tpeSelectValueEnumText.PropertyName = "Text:"
        Me.tpeSelectValueEnumText.Size = New System.Drawing.Size(280, 25)
        Me.tpeSelectValueEnumText.TabIndex = 71
        '
        'epeSelectValueRegisters
        '
        Me.epeSelectValueRegisters.AutoResizePropertyNameInContainer = True
        Me.epeSelectValueRegisters.AutoSizeEditingControl = False
        Me.epeSelectValueRegisters.AutoSizePropertyName = False
        Me.epeSelectValueRegisters.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeSelectValueRegisters.DesignEditingControlsLeftOffset = 88
        Me.epeSelectValueRegisters.EditingControlWidth = 175
        Me.epeSelectValueRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeSelectValueRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeSelectValueRegisters.Location = New System.Drawing.Point(0, 52)
        Me.epeSelectValueRegisters.Name = "epeSelectValueRegisters"
        Me.epeSelectValueRegisters.ObjectQuery = "SceneValue"
        Me.epeSelectValueRegisters.PropertyName = "Value:"
        Me.epeSelectValueRegisters.Size = New System.Drawing.Size(280, 25)
        Me.epeSelectValueRegisters.TabIndex = 64
        '
        'utabSelectGroupEnum
        '
        Me.utabSelectGroupEnum.Controls.Add(Me.btnIconFilter)
        Me.utabSelectGroupEnum.Controls.Add(Me.tpeIconAvailability)
        Me.utabSelectGroupEnum.Controls.Add(Me.Label15)
        Me.utabSelectGroupEnum.Controls.Add(Me.BooleanPropertyEditor10)
        Me.utabSelectGroupEnum.Controls.Add(Me.epeIconEnumConditions)
        Me.utabSelectGroupEnum.Controls.Add(Me.EnumPropertyEditor9)
        Me.utabSelectGroupEnum.Controls.Add(Me.epeGroupEnumTextSection)
        Me.utabSelectGroupEnum.Controls.Add(Me.Label7)
        Me.utabSelectGroupEnum.Controls.Add(Me.BooleanPropertyEditor8)
        Me.utabSelectGroupEnum.Controls.Add(Me.Label6)
        Me.utabSelectGroupEnum.Controls.Add(Me.BooleanPropertyEditor7)
        Me.utabSelectGroupEnum.Controls.Add(Me.tpeGroupEnumSceneText)
        Me.utabSelectGroupEnum.Controls.Add(Me.epeSelectIconRegisters)
        Me.utabSelectGroupEnum.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabSelectGroupEnum.Name = "utabSelectGroupEnum"
        Me.utabSelectGroupEnum.Size = New System.Drawing.Size(516, 239)
        '
        'btnIconFilter
        '
        Me.btnIconFilter.Location = New System.Drawing.Point(241, 107)
        Me.btnIconFilter.Name = "btnIconFilter"
        Me.btnIconFilter.Size = New System.Drawing.Size(24, 22)
        Me.btnIconFilter.TabIndex = 99
        Me.btnIconFilter.Text = "..."
        Me.btnIconFilter.UseVisualStyleBackColor = True
        '
        'tpeIconAvailability
        '
        Me.tpeIconAvailability.AllowEmptyString = True
        Me.tpeIconAvailability.AutoResizePropertyNameInContainer = True
        Me.tpeIconAvailability.AutoSizePropertyName = False
        Me.tpeIconAvailability.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.tpeIconAvailability.DesignEditingControlsLeftOffset = 88
        Me.tpeIconAvailability.DisplayMode = Network.Win.PropertyEditorDisplayMode.Standard
        Me.tpeIconAvailability.EditingControlWidth = 148
        Me.tpeIconAvailability.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeIconAvailability.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeIconAvailability.Location = New System.Drawing.Point(0, 106)
        Me.tpeIconAvailability.MaxLength = 32767
        Me.tpeIconAvailability.Name = "tpeIconAvailability"
        Me.tpeIconAvailability.ObjectQuery = "TextFilter"
        Me.tpeIconAvailability.PropertyName = "Filter:"
        Me.tpeIconAvailability.Size = New System.Drawing.Size(245, 25)
        Me.tpeIconAvailability.TabIndex = 98
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(296, 85)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(93, 13)
        Me.Label15.TabIndex = 97
        Me.Label15.Text = "Reverse condition"
        '
        'BooleanPropertyEditor10
        '
        Me.BooleanPropertyEditor10.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor10.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor10.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor10.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor10.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor10.Location = New System.Drawing.Point(280, 79)
        Me.BooleanPropertyEditor10.Name = "BooleanPropertyEditor10"
        Me.BooleanPropertyEditor10.ObjectQuery = "ReverseCondition"
        Me.BooleanPropertyEditor10.PropertyNameVisible = False
        Me.BooleanPropertyEditor10.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor10.TabIndex = 96
        '
        'epeIconEnumConditions
        '
        Me.epeIconEnumConditions.AutoResizePropertyNameInContainer = True
        Me.epeIconEnumConditions.AutoSizeEditingControl = False
        Me.epeIconEnumConditions.AutoSizePropertyName = False
        Me.epeIconEnumConditions.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeIconEnumConditions.DesignEditingControlsLeftOffset = 88
        Me.epeIconEnumConditions.EditingControlWidth = 175
        Me.epeIconEnumConditions.EditionBackColor = System.Drawing.Color.Empty
        Me.epeIconEnumConditions.EditionForeColor = System.Drawing.Color.Empty
        Me.epeIconEnumConditions.Location = New System.Drawing.Point(0, 79)
        Me.epeIconEnumConditions.Name = "epeIconEnumConditions"
        Me.epeIconEnumConditions.ObjectQuery = "ConditionValue"
        Me.epeIconEnumConditions.PropertyName = "Condition:"
        Me.epeIconEnumConditions.Size = New System.Drawing.Size(280, 25)
        Me.epeIconEnumConditions.TabIndex = 95
        '
        'EnumPropertyEditor9
        '
        Me.EnumPropertyEditor9.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor9.AutoSizePropertyName = False
        Me.EnumPropertyEditor9.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem28.AssociatedImage = Nothing
        CustomEnumItem28.CustomName = "No Timeout"
        CustomEnumItem28.MemberName = "No Timeout"
        CustomEnumItem28.NumericValue = 0.0R
        CustomEnumItem29.AssociatedImage = Nothing
        CustomEnumItem29.CustomName = "3 seconds"
        CustomEnumItem29.MemberName = "3 seconds"
        CustomEnumItem29.NumericValue = 3.0R
        CustomEnumItem30.AssociatedImage = Nothing
        CustomEnumItem30.CustomName = "5 seconds"
        CustomEnumItem30.MemberName = "5 seconds"
        CustomEnumItem30.NumericValue = 5.0R
        CustomEnumItem31.AssociatedImage = Nothing
        CustomEnumItem31.CustomName = "10 seconds"
        CustomEnumItem31.MemberName = "10 seconds"
        CustomEnumItem31.NumericValue = 10.0R
        CustomEnumItem32.AssociatedImage = Nothing
        CustomEnumItem32.CustomName = "15 seconds"
        CustomEnumItem32.MemberName = "15 seconds"
        CustomEnumItem32.NumericValue = 15.0R
        CustomEnumItem33.AssociatedImage = Nothing
        CustomEnumItem33.CustomName = "20 seconds"
        CustomEnumItem33.MemberName = "20 seconds"
        CustomEnumItem33.NumericValue = 20.0R
        CustomEnumItem34.AssociatedImage = Nothing
        CustomEnumItem34.CustomName = "25 seconds"
        CustomEnumItem34.MemberName = "25 seconds"
        CustomEnumItem34.NumericValue = 25.0R
        CustomEnumItem35.AssociatedImage = Nothing
        CustomEnumItem35.CustomName = "30 seconds"
        CustomEnumItem35.MemberName = "30 seconds"
        CustomEnumItem35.NumericValue = 30.0R
        CustomEnumItem36.AssociatedImage = Nothing
        CustomEnumItem36.CustomName = "35 seconds"
        CustomEnumItem36.MemberName = "35 seconds"
        CustomEnumItem36.NumericValue = 35.0R
        CustomEnumItem37.AssociatedImage = Nothing
        CustomEnumItem37.CustomName = "40 seconds"
        CustomEnumItem37.MemberName = "40 seconds"
        CustomEnumItem37.NumericValue = 40.0R
        CustomEnumItem38.AssociatedImage = Nothing
        CustomEnumItem38.CustomName = "45 seconds"
        CustomEnumItem38.MemberName = "45 seconds"
        CustomEnumItem38.NumericValue = 45.0R
        CustomEnumItem39.AssociatedImage = Nothing
        CustomEnumItem39.CustomName = "50 seconds"
        CustomEnumItem39.MemberName = "50 seconds"
        CustomEnumItem39.NumericValue = 50.0R
        CustomEnumItem40.AssociatedImage = Nothing
        CustomEnumItem40.CustomName = "55 seconds"
        CustomEnumItem40.MemberName = "55 seconds"
        CustomEnumItem40.NumericValue = 55.0R
        CustomEnumItem41.AssociatedImage = Nothing
        CustomEnumItem41.CustomName = "60 seconds"
        CustomEnumItem41.MemberName = "60 seconds"
        CustomEnumItem41.NumericValue = 60.0R
        CustomEnumItem42.AssociatedImage = Nothing
        CustomEnumItem42.CustomName = "3 minutes"
        CustomEnumItem42.MemberName = "3 minutes"
        CustomEnumItem42.NumericValue = 180.0R
        CustomEnumItem43.AssociatedImage = Nothing
        CustomEnumItem43.CustomName = "5 minutes"
        CustomEnumItem43.MemberName = "5 minutes"
        CustomEnumItem43.NumericValue = 300.0R
        CustomEnumItem44.AssociatedImage = Nothing
        CustomEnumItem44.CustomName = "10 minutes"
        CustomEnumItem44.MemberName = "10 minutes"
        CustomEnumItem44.NumericValue = 600.0R
        CustomEnumItem45.AssociatedImage = Nothing
        CustomEnumItem45.CustomName = "15 minutes"
        CustomEnumItem45.MemberName = "15 minutes"
        CustomEnumItem45.NumericValue = 900.0R
        CustomEnumItem46.AssociatedImage = Nothing
        CustomEnumItem46.CustomName = "20 minutes"
        CustomEnumItem46.MemberName = "20 minutes"
        CustomEnumItem46.NumericValue = 1200.0R
        CustomEnumItem47.AssociatedImage = Nothing
        CustomEnumItem47.CustomName = "25 minutes"
        CustomEnumItem47.MemberName = "25 minutes"
        CustomEnumItem47.NumericValue = 1500.0R
        CustomEnumItem48.AssociatedImage = Nothing
        CustomEnumItem48.CustomName = "30 minutes"
        CustomEnumItem48.MemberName = "30 minutes"
        CustomEnumItem48.NumericValue = 1800.0R
        CustomEnumItem49.AssociatedImage = Nothing
        CustomEnumItem49.CustomName = "35 minutes"
        CustomEnumItem49.MemberName = "35 minutes"
        CustomEnumItem49.NumericValue = 2100.0R
        CustomEnumItem50.AssociatedImage = Nothing
        CustomEnumItem50.CustomName = "40 minutes"
        CustomEnumItem50.MemberName = "40 minutes"
        CustomEnumItem50.NumericValue = 2400.0R
        CustomEnumItem51.AssociatedImage = Nothing
        CustomEnumItem51.CustomName = "45 minutes"
        CustomEnumItem51.MemberName = "45 minutes"
        CustomEnumItem51.NumericValue = 2700.0R
        CustomEnumItem52.AssociatedImage = Nothing
        CustomEnumItem52.CustomName = "50 minutes"
        CustomEnumItem52.MemberName = "50 minutes"
        CustomEnumItem52.NumericValue = 3000.0R
        CustomEnumItem53.AssociatedImage = Nothing
        CustomEnumItem53.CustomName = "55 minutes"
        CustomEnumItem53.MemberName = "55 minutes"
        CustomEnumItem53.NumericValue = 3300.0R
        CustomEnumItem54.AssociatedImage = Nothing
        CustomEnumItem54.CustomName = "60 minutes"
        CustomEnumItem54.MemberName = "60 minutes"
        CustomEnumItem54.NumericValue = 3600.0R
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem28)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem29)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem30)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem31)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem32)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem33)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem34)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem35)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem36)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem37)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem38)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem39)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem40)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem41)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem42)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem43)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem44)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem45)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem46)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem47)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem48)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem49)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem50)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem51)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem52)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem53)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem54)
        Me.EnumPropertyEditor9.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor9.EditingControlWidth = 85
        Me.EnumPropertyEditor9.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor9.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor9.Location = New System.Drawing.Point(0, 133)
        Me.EnumPropertyEditor9.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor9.Name = "EnumPropertyEditor9"
        Me.EnumPropertyEditor9.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor9.PropertyName = "Timeout:"
        Me.EnumPropertyEditor9.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor9.TabIndex = 85
        '
        'epeGroupEnumTextSection
        '
        Me.epeGroupEnumTextSection.AutoResizePropertyNameInContainer = True
        Me.epeGroupEnumTextSection.AutoSizeEditingControl = False
        Me.epeGroupEnumTextSection.AutoSizePropertyName = False
        Me.epeGroupEnumTextSection.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeGroupEnumTextSection.DesignEditingControlsLeftOffset = 88
        Me.epeGroupEnumTextSection.EditingControlWidth = 175
        Me.epeGroupEnumTextSection.EditionBackColor = System.Drawing.Color.Empty
        Me.epeGroupEnumTextSection.EditionForeColor = System.Drawing.Color.Empty
        Me.epeGroupEnumTextSection.Location = New System.Drawing.Point(0, 0)
        Me.epeGroupEnumTextSection.Name = "epeGroupEnumTextSection"
        Me.epeGroupEnumTextSection.ObjectQuery = "TextSectionData"
        Me.epeGroupEnumTextSection.PropertyName = "Text section:"
        Me.epeGroupEnumTextSection.Size = New System.Drawing.Size(280, 25)
        Me.epeGroupEnumTextSection.TabIndex = 84
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(296, 59)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 13)
        Me.Label7.TabIndex = 83
        Me.Label7.Text = "Edit real time"
        '
        'BooleanPropertyEditor8
        '
        Me.BooleanPropertyEditor8.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor8.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor8.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor8.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor8.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor8.Location = New System.Drawing.Point(280, 53)
        Me.BooleanPropertyEditor8.Name = "BooleanPropertyEditor8"
        Me.BooleanPropertyEditor8.ObjectQuery = "EditRealTime"
        Me.BooleanPropertyEditor8.PropertyNameVisible = False
        Me.BooleanPropertyEditor8.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor8.TabIndex = 82
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(296, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(87, 13)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Blink text section"
        '
        'BooleanPropertyEditor7
        '
        Me.BooleanPropertyEditor7.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor7.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor7.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor7.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor7.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor7.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor7.Name = "BooleanPropertyEditor7"
        Me.BooleanPropertyEditor7.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor7.PropertyName = "Blink"
        Me.BooleanPropertyEditor7.PropertyNameVisible = False
        Me.BooleanPropertyEditor7.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor7.TabIndex = 77
        '
        'tpeGroupEnumSceneText
        '
        Me.tpeGroupEnumSceneText.AllowEmptyString = True
        Me.tpeGroupEnumSceneText.AutoResizePropertyNameInContainer = True
        Me.tpeGroupEnumSceneText.AutoSizePropertyName = False
        Me.tpeGroupEnumSceneText.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.tpeGroupEnumSceneText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tpeGroupEnumSceneText.DesignEditingControlsLeftOffset = 88
        Me.tpeGroupEnumSceneText.EditingControlWidth = 175
        Me.tpeGroupEnumSceneText.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeGroupEnumSceneText.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeGroupEnumSceneText.Location = New System.Drawing.Point(0, 26)
        Me.tpeGroupEnumSceneText.MaxLength = 16
        Me.tpeGroupEnumSceneText.Name = "tpeGroupEnumSceneText"
        Me.tpeGroupEnumSceneText.ObjectQuery = "Text"
        Me.tpeGroupEnumSceneText.PropertyName = "Text:"
        Me.tpeGroupEnumSceneText.Size = New System.Drawing.Size(280, 25)
        Me.tpeGroupEnumSceneText.TabIndex = 76
        '
        'epeSelectIconRegisters
        '
        Me.epeSelectIconRegisters.AutoResizePropertyNameInContainer = True
        Me.epeSelectIconRegisters.AutoSizeEditingControl = False
        Me.epeSelectIconRegisters.AutoSizePropertyName = False
        Me.epeSelectIconRegisters.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeSelectIconRegisters.DesignEditingControlsLeftOffset = 88
        Me.epeSelectIconRegisters.EditingControlWidth = 175
        Me.epeSelectIconRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeSelectIconRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeSelectIconRegisters.Location = New System.Drawing.Point(0, 52)
        Me.epeSelectIconRegisters.Name = "epeSelectIconRegisters"
        Me.epeSelectIconRegisters.ObjectQuery = "SceneValue"
        Me.epeSelectIconRegisters.PropertyName = "Value:"
        Me.epeSelectIconRegisters.Size = New System.Drawing.Size(280, 25)
        Me.epeSelectIconRegisters.TabIndex = 71
        '
        'utabEditDateTime
        '
        Me.utabEditDateTime.Controls.Add(Me.lblTimeSync)
        Me.utabEditDateTime.Controls.Add(Me.lblConfigureTimeSyncRecipient)
        Me.utabEditDateTime.Controls.Add(Me.tpeEditDateTimeSceneText)
        Me.utabEditDateTime.Controls.Add(Me.Label21)
        Me.utabEditDateTime.Controls.Add(Me.BooleanPropertyEditor18)
        Me.utabEditDateTime.Controls.Add(Me.epeEditDateTimeRegisters)
        Me.utabEditDateTime.Controls.Add(Me.epeEditDateTimeFormats)
        Me.utabEditDateTime.Controls.Add(Me.EnumPropertyEditor13)
        Me.utabEditDateTime.Controls.Add(Me.BooleanPropertyEditor17)
        Me.utabEditDateTime.Controls.Add(Me.Label20)
        Me.utabEditDateTime.Controls.Add(Me.epeEditDateTimeConditions)
        Me.utabEditDateTime.Controls.Add(Me.epeEditDateTimeTextSection)
        Me.utabEditDateTime.Controls.Add(Me.Label19)
        Me.utabEditDateTime.Controls.Add(Me.BooleanPropertyEditor16)
        Me.utabEditDateTime.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabEditDateTime.Name = "utabEditDateTime"
        Me.utabEditDateTime.Size = New System.Drawing.Size(516, 239)
        '
        'lblTimeSync
        '
        Me.lblTimeSync.AutoSize = True
        Me.lblTimeSync.Location = New System.Drawing.Point(1, 166)
        Me.lblTimeSync.Name = "lblTimeSync"
        Me.lblTimeSync.Size = New System.Drawing.Size(58, 13)
        Me.lblTimeSync.TabIndex = 119
        Me.lblTimeSync.Text = "Time sync:"
        '
        'lblConfigureTimeSyncRecipient
        '
        Me.lblConfigureTimeSyncRecipient.AutoSize = True
        Me.lblConfigureTimeSyncRecipient.Font = New System.Drawing.Font("Tahoma", 7.0!)
        Me.lblConfigureTimeSyncRecipient.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lblConfigureTimeSyncRecipient.Location = New System.Drawing.Point(87, 166)
        Me.lblConfigureTimeSyncRecipient.Name = "lblConfigureTimeSyncRecipient"
        Me.lblConfigureTimeSyncRecipient.Size = New System.Drawing.Size(180, 12)
        Me.lblConfigureTimeSyncRecipient.TabIndex = 118
        Me.lblConfigureTimeSyncRecipient.TabStop = True
        Me.lblConfigureTimeSyncRecipient.Text = "Configure manual time sync recipient..."
        '
        'tpeEditDateTimeSceneText
        '
        Me.tpeEditDateTimeSceneText.AllowEmptyString = True
        Me.tpeEditDateTimeSceneText.AutoResizePropertyNameInContainer = True
        Me.tpeEditDateTimeSceneText.AutoSizePropertyName = False
        Me.tpeEditDateTimeSceneText.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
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
        Me.tpeEditDateTimeSceneText.TabIndex = 117
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(296, 59)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(59, 13)
        Me.Label21.TabIndex = 116
        Me.Label21.Text = "Blink value"
        '
        'BooleanPropertyEditor18
        '
        Me.BooleanPropertyEditor18.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor18.BindingSourceIndicatorPosition = Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor18.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor18.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor18.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor18.Location = New System.Drawing.Point(280, 53)
    End Sub

End Class
