Namespace UIPlatforms.Bacnet


Partial Public Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl


    'NOTE: The following procedure is required by the Window Form Designer
	'It can be modified using the Window Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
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
        CustomEnumItem12.AssociatedImage = Nothing
        CustomEnumItem12.CustomName = "No Timeout"
        CustomEnumItem12.MemberName = "No Timeout"
        CustomEnumItem12.NumericValue = 0.0R
        CustomEnumItem13.AssociatedImage = Nothing
        CustomEnumItem13.CustomName = "3 seconds"
        CustomEnumItem13.MemberName = "3 seconds"
        CustomEnumItem13.NumericValue = 3.0R
        CustomEnumItem14.AssociatedImage = Nothing
        CustomEnumItem14.CustomName = "5 seconds"
        CustomEnumItem14.MemberName = "5 seconds"
        CustomEnumItem14.NumericValue = 5.0R
        CustomEnumItem15.AssociatedImage = Nothing
        CustomEnumItem15.CustomName = "10 seconds"
        CustomEnumItem15.MemberName = "10 seconds"
        CustomEnumItem15.NumericValue = 10.0R
        CustomEnumItem16.AssociatedImage = Nothing
        CustomEnumItem16.CustomName = "15 seconds"
        CustomEnumItem16.MemberName = "15 seconds"
        CustomEnumItem16.NumericValue = 15.0R
        CustomEnumItem17.AssociatedImage = Nothing
        CustomEnumItem17.CustomName = "20 seconds"
        CustomEnumItem17.MemberName = "20 seconds"
        CustomEnumItem17.NumericValue = 20.0R
        CustomEnumItem18.AssociatedImage = Nothing
        CustomEnumItem18.CustomName = "25 seconds"
        CustomEnumItem18.MemberName = "25 seconds"
        CustomEnumItem18.NumericValue = 25.0R
        CustomEnumItem19.AssociatedImage = Nothing
        CustomEnumItem19.CustomName = "30 seconds"
        CustomEnumItem19.MemberName = "30 seconds"
        CustomEnumItem19.NumericValue = 30.0R
        CustomEnumItem20.AssociatedImage = Nothing
        CustomEnumItem20.CustomName = "35 seconds"
        CustomEnumItem20.MemberName = "35 seconds"
        CustomEnumItem20.NumericValue = 35.0R
        CustomEnumItem21.AssociatedImage = Nothing
        CustomEnumItem21.CustomName = "40 seconds"
        CustomEnumItem21.MemberName = "40 seconds"
        CustomEnumItem21.NumericValue = 40.0R
        CustomEnumItem22.AssociatedImage = Nothing
        CustomEnumItem22.CustomName = "45 seconds"
        CustomEnumItem22.MemberName = "45 seconds"
        CustomEnumItem22.NumericValue = 45.0R
        CustomEnumItem23.AssociatedImage = Nothing
        CustomEnumItem23.CustomName = "50 seconds"
        CustomEnumItem23.MemberName = "50 seconds"
        CustomEnumItem23.NumericValue = 50.0R
        CustomEnumItem24.AssociatedImage = Nothing
        CustomEnumItem24.CustomName = "55 seconds"
        CustomEnumItem24.MemberName = "55 seconds"
        CustomEnumItem24.NumericValue = 55.0R
        CustomEnumItem25.AssociatedImage = Nothing
        CustomEnumItem25.CustomName = "60 seconds"
        CustomEnumItem25.MemberName = "60 seconds"
        CustomEnumItem25.NumericValue = 60.0R
        CustomEnumItem26.AssociatedImage = Nothing
        CustomEnumItem26.CustomName = "3 minutes"
        CustomEnumItem26.MemberName = "3 minutes"
        CustomEnumItem26.NumericValue = 180.0R
        CustomEnumItem27.AssociatedImage = Nothing
        CustomEnumItem27.CustomName = "5 minutes"
        CustomEnumItem27.MemberName = "5 minutes"
        CustomEnumItem27.NumericValue = 300.0R
        CustomEnumItem28.AssociatedImage = Nothing
        CustomEnumItem28.CustomName = "10 minutes"
        CustomEnumItem28.MemberName = "10 minutes"
        CustomEnumItem28.NumericValue = 600.0R
        CustomEnumItem29.AssociatedImage = Nothing
        CustomEnumItem29.CustomName = "15 minutes"
        CustomEnumItem29.MemberName = "15 minutes"
        CustomEnumItem29.NumericValue = 900.0R
        CustomEnumItem30.AssociatedImage = Nothing
        CustomEnumItem30.CustomName = "20 minutes"
        CustomEnumItem30.MemberName = "20 minutes"
        CustomEnumItem30.NumericValue = 1200.0R
        CustomEnumItem31.AssociatedImage = Nothing
        CustomEnumItem31.CustomName = "25 minutes"
        CustomEnumItem31.MemberName = "25 minutes"
        CustomEnumItem31.NumericValue = 1500.0R
        CustomEnumItem32.AssociatedImage = Nothing
        CustomEnumItem32.CustomName = "30 minutes"
        CustomEnumItem32.MemberName = "30 minutes"
        CustomEnumItem32.NumericValue = 1800.0R
        CustomEnumItem33.AssociatedImage = Nothing
        CustomEnumItem33.CustomName = "35 minutes"
        CustomEnumItem33.MemberName = "35 minutes"
        CustomEnumItem33.NumericValue = 2100.0R
        CustomEnumItem34.AssociatedImage = Nothing
        CustomEnumItem34.CustomName = "40 minutes"
        CustomEnumItem34.MemberName = "40 minutes"
        CustomEnumItem34.NumericValue = 2400.0R
        CustomEnumItem35.AssociatedImage = Nothing
        CustomEnumItem35.CustomName = "45 minutes"
        CustomEnumItem35.MemberName = "45 minutes"
        CustomEnumItem35.NumericValue = 2700.0R
        CustomEnumItem36.AssociatedImage = Nothing
        CustomEnumItem36.CustomName = "50 minutes"
        CustomEnumItem36.MemberName = "50 minutes"
        CustomEnumItem36.NumericValue = 3000.0R
        CustomEnumItem37.AssociatedImage = Nothing
        CustomEnumItem37.CustomName = "55 minutes"
        CustomEnumItem37.MemberName = "55 minutes"
        CustomEnumItem37.NumericValue = 3300.0R
        CustomEnumItem38.AssociatedImage = Nothing
        CustomEnumItem38.CustomName = "60 minutes"
        CustomEnumItem38.MemberName = "60 minutes"
        CustomEnumItem38.NumericValue = 3600.0R
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem12)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem13)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem14)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem15)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem16)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem17)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem18)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem19)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem20)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem21)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem22)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem23)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem24)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem25)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem26)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem27)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem28)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem29)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem30)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem31)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem32)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem33)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem34)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem35)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem36)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem37)
        Me.EnumPropertyEditor7.CustomEnumItems.Add(CustomEnumItem38)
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
        Me.BooleanPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.BooleanPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor1.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(280, 0)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "BlinkString"
        Me.BooleanPropertyEditor1.PropertyName = "Blink"
        Me.BooleanPropertyEditor1.PropertyNameVisible = False
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(19, 25)
        Me.BooleanPropertyEditor1.TabIndex = 64
        '
        'epeSelectStringRegisters
        '
        Me.epeSelectStringRegisters.AutoResizePropertyNameInContainer = True
        Me.epeSelectStringRegisters.AutoSizeEditingControl = False
        Me.epeSelectStringRegisters.AutoSizePropertyName = False
        Me.epeSelectStringRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.tpeValueAvailability.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.tpeValueAvailability.DesignEditingControlsLeftOffset = 88
        Me.tpeValueAvailability.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.[ReadOnly]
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
        Me.EnumPropertyEditor8.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem39.AssociatedImage = Nothing
        CustomEnumItem39.CustomName = "No Timeout"
        CustomEnumItem39.MemberName = "No Timeout"
        CustomEnumItem39.NumericValue = 0.0R
        CustomEnumItem40.AssociatedImage = Nothing
        CustomEnumItem40.CustomName = "3 seconds"
        CustomEnumItem40.MemberName = "3 seconds"
        CustomEnumItem40.NumericValue = 3.0R
        CustomEnumItem41.AssociatedImage = Nothing
        CustomEnumItem41.CustomName = "5 seconds"
        CustomEnumItem41.MemberName = "5 seconds"
        CustomEnumItem41.NumericValue = 5.0R
        CustomEnumItem42.AssociatedImage = Nothing
        CustomEnumItem42.CustomName = "10 seconds"
        CustomEnumItem42.MemberName = "10 seconds"
        CustomEnumItem42.NumericValue = 10.0R
        CustomEnumItem43.AssociatedImage = Nothing
        CustomEnumItem43.CustomName = "15 seconds"
        CustomEnumItem43.MemberName = "15 seconds"
        CustomEnumItem43.NumericValue = 15.0R
        CustomEnumItem44.AssociatedImage = Nothing
        CustomEnumItem44.CustomName = "20 seconds"
        CustomEnumItem44.MemberName = "20 seconds"
        CustomEnumItem44.NumericValue = 20.0R
        CustomEnumItem45.AssociatedImage = Nothing
        CustomEnumItem45.CustomName = "25 seconds"
        CustomEnumItem45.MemberName = "25 seconds"
        CustomEnumItem45.NumericValue = 25.0R
        CustomEnumItem46.AssociatedImage = Nothing
        CustomEnumItem46.CustomName = "30 seconds"
        CustomEnumItem46.MemberName = "30 seconds"
        CustomEnumItem46.NumericValue = 30.0R
        CustomEnumItem47.AssociatedImage = Nothing
        CustomEnumItem47.CustomName = "35 seconds"
        CustomEnumItem47.MemberName = "35 seconds"
        CustomEnumItem47.NumericValue = 35.0R
        CustomEnumItem48.AssociatedImage = Nothing
        CustomEnumItem48.CustomName = "40 seconds"
        CustomEnumItem48.MemberName = "40 seconds"
        CustomEnumItem48.NumericValue = 40.0R
        CustomEnumItem49.AssociatedImage = Nothing
        CustomEnumItem49.CustomName = "45 seconds"
        CustomEnumItem49.MemberName = "45 seconds"
        CustomEnumItem49.NumericValue = 45.0R
        CustomEnumItem50.AssociatedImage = Nothing
        CustomEnumItem50.CustomName = "50 seconds"
        CustomEnumItem50.MemberName = "50 seconds"
        CustomEnumItem50.NumericValue = 50.0R
        CustomEnumItem51.AssociatedImage = Nothing
        CustomEnumItem51.CustomName = "55 seconds"
        CustomEnumItem51.MemberName = "55 seconds"
        CustomEnumItem51.NumericValue = 55.0R
        CustomEnumItem52.AssociatedImage = Nothing
        CustomEnumItem52.CustomName = "60 seconds"
        CustomEnumItem52.MemberName = "60 seconds"
        CustomEnumItem52.NumericValue = 60.0R
        CustomEnumItem53.AssociatedImage = Nothing
        CustomEnumItem53.CustomName = "3 minutes"
        CustomEnumItem53.MemberName = "3 minutes"
        CustomEnumItem53.NumericValue = 180.0R
        CustomEnumItem54.AssociatedImage = Nothing
        CustomEnumItem54.CustomName = "5 minutes"
        CustomEnumItem54.MemberName = "5 minutes"
        CustomEnumItem54.NumericValue = 300.0R
        CustomEnumItem55.AssociatedImage = Nothing
        CustomEnumItem55.CustomName = "10 minutes"
        CustomEnumItem55.MemberName = "10 minutes"
        CustomEnumItem55.NumericValue = 600.0R
        CustomEnumItem56.AssociatedImage = Nothing
        CustomEnumItem56.CustomName = "15 minutes"
        CustomEnumItem56.MemberName = "15 minutes"
        CustomEnumItem56.NumericValue = 900.0R
        CustomEnumItem57.AssociatedImage = Nothing
        CustomEnumItem57.CustomName = "20 minutes"
        CustomEnumItem57.MemberName = "20 minutes"
        CustomEnumItem57.NumericValue = 1200.0R
        CustomEnumItem58.AssociatedImage = Nothing
        CustomEnumItem58.CustomName = "25 minutes"
        CustomEnumItem58.MemberName = "25 minutes"
        CustomEnumItem58.NumericValue = 1500.0R
        CustomEnumItem59.AssociatedImage = Nothing
        CustomEnumItem59.CustomName = "30 minutes"
        CustomEnumItem59.MemberName = "30 minutes"
        CustomEnumItem59.NumericValue = 1800.0R
        CustomEnumItem60.AssociatedImage = Nothing
        CustomEnumItem60.CustomName = "35 minutes"
        CustomEnumItem60.MemberName = "35 minutes"
        CustomEnumItem60.NumericValue = 2100.0R
        CustomEnumItem61.AssociatedImage = Nothing
        CustomEnumItem61.CustomName = "40 minutes"
        CustomEnumItem61.MemberName = "40 minutes"
        CustomEnumItem61.NumericValue = 2400.0R
        CustomEnumItem62.AssociatedImage = Nothing
        CustomEnumItem62.CustomName = "45 minutes"
        CustomEnumItem62.MemberName = "45 minutes"
        CustomEnumItem62.NumericValue = 2700.0R
        CustomEnumItem63.AssociatedImage = Nothing
        CustomEnumItem63.CustomName = "50 minutes"
        CustomEnumItem63.MemberName = "50 minutes"
        CustomEnumItem63.NumericValue = 3000.0R
        CustomEnumItem64.AssociatedImage = Nothing
        CustomEnumItem64.CustomName = "55 minutes"
        CustomEnumItem64.MemberName = "55 minutes"
        CustomEnumItem64.NumericValue = 3300.0R
        CustomEnumItem65.AssociatedImage = Nothing
        CustomEnumItem65.CustomName = "60 minutes"
        CustomEnumItem65.MemberName = "60 minutes"
        CustomEnumItem65.NumericValue = 3600.0R
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem39)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem40)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem41)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem42)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem43)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem44)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem45)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem46)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem47)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem48)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem49)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem50)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem51)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem52)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem53)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem54)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem55)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem56)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem57)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem58)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem59)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem60)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem61)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem62)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem63)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem64)
        Me.EnumPropertyEditor8.CustomEnumItems.Add(CustomEnumItem65)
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
        Me.BooleanPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.epeValueEnumConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.epeValueEnumTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.bpeEditRealTimeSelectValueEnum.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.BooleanPropertyEditor12.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.bpeBlinkTextSelectValueEnum.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.tpeSelectValueEnumText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.epeSelectValueRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.tpeIconAvailability.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.tpeIconAvailability.DesignEditingControlsLeftOffset = 88
        Me.tpeIconAvailability.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.[ReadOnly]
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
        Me.BooleanPropertyEditor10.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.epeIconEnumConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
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
        Me.EnumPropertyEditor9.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        CustomEnumItem66.AssociatedImage = Nothing
        CustomEnumItem66.CustomName = "No Timeout"
        CustomEnumItem66.MemberName = "No Timeout"
        CustomEnumItem66.NumericValue = 0.0R
        CustomEnumItem67.AssociatedImage = Nothing
        CustomEnumItem67.CustomName = "3 seconds"
        CustomEnumItem67.MemberName = "3 seconds"
        CustomEnumItem67.NumericValue = 3.0R
        CustomEnumItem68.AssociatedImage = Nothing
        CustomEnumItem68.CustomName = "5 seconds"
        CustomEnumItem68.MemberName = "5 seconds"
        CustomEnumItem68.NumericValue = 5.0R
        CustomEnumItem69.AssociatedImage = Nothing
        CustomEnumItem69.CustomName = "10 seconds"
        CustomEnumItem69.MemberName = "10 seconds"
        CustomEnumItem69.NumericValue = 10.0R
        CustomEnumItem70.AssociatedImage = Nothing
        CustomEnumItem70.CustomName = "15 seconds"
        CustomEnumItem70.MemberName = "15 seconds"
        CustomEnumItem70.NumericValue = 15.0R
        CustomEnumItem71.AssociatedImage = Nothing
        CustomEnumItem71.CustomName = "20 seconds"
        CustomEnumItem71.MemberName = "20 seconds"
        CustomEnumItem71.NumericValue = 20.0R
        CustomEnumItem72.AssociatedImage = Nothing
        CustomEnumItem72.CustomName = "25 seconds"
        CustomEnumItem72.MemberName = "25 seconds"
        CustomEnumItem72.NumericValue = 25.0R
        CustomEnumItem73.AssociatedImage = Nothing
        CustomEnumItem73.CustomName = "30 seconds"
        CustomEnumItem73.MemberName = "30 seconds"
        CustomEnumItem73.NumericValue = 30.0R
        CustomEnumItem74.AssociatedImage = Nothing
        CustomEnumItem74.CustomName = "35 seconds"
        CustomEnumItem74.MemberName = "35 seconds"
        CustomEnumItem74.NumericValue = 35.0R
        CustomEnumItem75.AssociatedImage = Nothing
        CustomEnumItem75.CustomName = "40 seconds"
        CustomEnumItem75.MemberName = "40 seconds"
        CustomEnumItem75.NumericValue = 40.0R
        CustomEnumItem76.AssociatedImage = Nothing
        CustomEnumItem76.CustomName = "45 seconds"
        CustomEnumItem76.MemberName = "45 seconds"
        CustomEnumItem76.NumericValue = 45.0R
        CustomEnumItem77.AssociatedImage = Nothing
        CustomEnumItem77.CustomName = "50 seconds"
        CustomEnumItem77.MemberName = "50 seconds"
        CustomEnumItem77.NumericValue = 50.0R
        CustomEnumItem78.AssociatedImage = Nothing
        CustomEnumItem78.CustomName = "55 seconds"
        CustomEnumItem78.MemberName = "55 seconds"
        CustomEnumItem78.NumericValue = 55.0R
        CustomEnumItem79.AssociatedImage = Nothing
        CustomEnumItem79.CustomName = "60 seconds"
        CustomEnumItem79.MemberName = "60 seconds"
        CustomEnumItem79.NumericValue = 60.0R
        CustomEnumItem80.AssociatedImage = Nothing
        CustomEnumItem80.CustomName = "3 minutes"
        CustomEnumItem80.MemberName = "3 minutes"
        CustomEnumItem80.NumericValue = 180.0R
        CustomEnumItem81.AssociatedImage = Nothing
        CustomEnumItem81.CustomName = "5 minutes"
        CustomEnumItem81.MemberName = "5 minutes"
        CustomEnumItem81.NumericValue = 300.0R
        CustomEnumItem82.AssociatedImage = Nothing
        CustomEnumItem82.CustomName = "10 minutes"
        CustomEnumItem82.MemberName = "10 minutes"
        CustomEnumItem82.NumericValue = 600.0R
        CustomEnumItem83.AssociatedImage = Nothing
        CustomEnumItem83.CustomName = "15 minutes"
        CustomEnumItem83.MemberName = "15 minutes"
        CustomEnumItem83.NumericValue = 900.0R
        CustomEnumItem84.AssociatedImage = Nothing
        CustomEnumItem84.CustomName = "20 minutes"
        CustomEnumItem84.MemberName = "20 minutes"
        CustomEnumItem84.NumericValue = 1200.0R
        CustomEnumItem85.AssociatedImage = Nothing
        CustomEnumItem85.CustomName = "25 minutes"
        CustomEnumItem85.MemberName = "25 minutes"
        CustomEnumItem85.NumericValue = 1500.0R
        CustomEnumItem86.AssociatedImage = Nothing
        CustomEnumItem86.CustomName = "30 minutes"
        CustomEnumItem86.MemberName = "30 minutes"
        CustomEnumItem86.NumericValue = 1800.0R
        CustomEnumItem87.AssociatedImage = Nothing
        CustomEnumItem87.CustomName = "35 minutes"
        CustomEnumItem87.MemberName = "35 minutes"
        CustomEnumItem87.NumericValue = 2100.0R
        CustomEnumItem88.AssociatedImage = Nothing
        CustomEnumItem88.CustomName = "40 minutes"
        CustomEnumItem88.MemberName = "40 minutes"
        CustomEnumItem88.NumericValue = 2400.0R
        CustomEnumItem89.AssociatedImage = Nothing
        CustomEnumItem89.CustomName = "45 minutes"
        CustomEnumItem89.MemberName = "45 minutes"
        CustomEnumItem89.NumericValue = 2700.0R
        CustomEnumItem90.AssociatedImage = Nothing
        CustomEnumItem90.CustomName = "50 minutes"
        CustomEnumItem90.MemberName = "50 minutes"
        CustomEnumItem90.NumericValue = 3000.0R
        CustomEnumItem91.AssociatedImage = Nothing
        CustomEnumItem91.CustomName = "55 minutes"
        CustomEnumItem91.MemberName = "55 minutes"
        CustomEnumItem91.NumericValue = 3300.0R
        CustomEnumItem92.AssociatedImage = Nothing
        CustomEnumItem92.CustomName = "60 minutes"
        CustomEnumItem92.MemberName = "60 minutes"
        CustomEnumItem92.NumericValue = 3600.0R
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem66)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem67)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem68)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem69)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem70)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem71)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem72)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem73)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem74)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem75)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem76)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem77)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem78)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem79)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem80)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem81)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem82)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem83)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem84)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem85)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem86)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem87)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem88)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem89)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem90)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem91)
        Me.EnumPropertyEditor9.CustomEnumItems.Add(CustomEnumItem92)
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
        Me.epeGroupEnumTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeGroupEnumTextSection.DesignEditingControlsLeftOffset = 88
        Me.epeGroupEnumTextSection.EditingControlWidth = 175
    End Sub

End Class

End Namespace
