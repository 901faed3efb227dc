Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinExplorerBar
Imports Braretix.Win.Controls
Imports Infragistics.Win.Misc
Imports Braretix.Network.Win
Imports Braretix.Network.Win.Editors

Namespace UIPlatforms.Bacnet
    Partial Public Class SmartVueSceneConfigurator
        Inherits ScalableUserControl

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponentPart4()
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
            Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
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
            epeGroupEnumTextSection.EditionBackColor = System.Drawing.Color.Empty
            epeGroupEnumTextSection.EditionForeColor = System.Drawing.Color.Empty
            epeGroupEnumTextSection.Location = New System.Drawing.Point(0, 0)
            epeGroupEnumTextSection.Name = "epeGroupEnumTextSection"
            epeGroupEnumTextSection.ObjectQuery = "TextSectionData"
            epeGroupEnumTextSection.PropertyName = "Text section:"
            epeGroupEnumTextSection.Size = New System.Drawing.Size(280, 25)
            epeGroupEnumTextSection.TabIndex = 84
            Label7.AutoSize = True
            Label7.Location = New System.Drawing.Point(296, 59)
            Label7.Name = "Label7"
            Label7.Size = New System.Drawing.Size(67, 13)
            Label7.TabIndex = 83
            Label7.Text = "Edit real time"
            BooleanPropertyEditor8.AutoResizePropertyNameInContainer = True
            BooleanPropertyEditor8.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            BooleanPropertyEditor8.BitMask = Nothing
            BooleanPropertyEditor8.EditionBackColor = System.Drawing.Color.Empty
            BooleanPropertyEditor8.EditionForeColor = System.Drawing.Color.Empty
            BooleanPropertyEditor8.Location = New System.Drawing.Point(280, 53)
            BooleanPropertyEditor8.Name = "BooleanPropertyEditor8"
            BooleanPropertyEditor8.ObjectQuery = "EditRealTime"
            BooleanPropertyEditor8.PropertyNameVisible = False
            BooleanPropertyEditor8.Size = New System.Drawing.Size(19, 25)
            BooleanPropertyEditor8.TabIndex = 82
            Label6.AutoSize = True
            Label6.Location = New System.Drawing.Point(296, 6)
            Label6.Name = "Label6"
            Label6.Size = New System.Drawing.Size(87, 13)
            Label6.TabIndex = 78
            Label6.Text = "Blink text section"
            BooleanPropertyEditor7.AutoResizePropertyNameInContainer = True
            BooleanPropertyEditor7.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            BooleanPropertyEditor7.BitMask = Nothing
            BooleanPropertyEditor7.EditionBackColor = System.Drawing.Color.Empty
            BooleanPropertyEditor7.EditionForeColor = System.Drawing.Color.Empty
            BooleanPropertyEditor7.Location = New System.Drawing.Point(280, 0)
            BooleanPropertyEditor7.Name = "BooleanPropertyEditor7"
            BooleanPropertyEditor7.ObjectQuery = "BlinkString"
            BooleanPropertyEditor7.PropertyName = "Blink"
            BooleanPropertyEditor7.PropertyNameVisible = False
            BooleanPropertyEditor7.Size = New System.Drawing.Size(19, 25)
            BooleanPropertyEditor7.TabIndex = 77
            tpeGroupEnumSceneText.AllowEmptyString = True
            tpeGroupEnumSceneText.AutoResizePropertyNameInContainer = True
            tpeGroupEnumSceneText.AutoSizePropertyName = False
            tpeGroupEnumSceneText.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            tpeGroupEnumSceneText.CharacterCasing = CharacterCasing.Upper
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
            epeSelectIconRegisters.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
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
            utabEditDateTime.Controls.Add(lblTimeSync)
            utabEditDateTime.Controls.Add(lblConfigureTimeSyncRecipient)
            utabEditDateTime.Controls.Add(tpeEditDateTimeSceneText)
            utabEditDateTime.Controls.Add(Label21)
            utabEditDateTime.Controls.Add(BooleanPropertyEditor18)
            utabEditDateTime.Controls.Add(epeEditDateTimeRegisters)
            utabEditDateTime.Controls.Add(epeEditDateTimeFormats)
            utabEditDateTime.Controls.Add(EnumPropertyEditor13)
            utabEditDateTime.Controls.Add(BooleanPropertyEditor17)
            utabEditDateTime.Controls.Add(Label20)
            utabEditDateTime.Controls.Add(epeEditDateTimeConditions)
            utabEditDateTime.Controls.Add(epeEditDateTimeTextSection)
            utabEditDateTime.Controls.Add(Label19)
            utabEditDateTime.Controls.Add(BooleanPropertyEditor16)
            utabEditDateTime.Location = New System.Drawing.Point(-10000, -10000)
            utabEditDateTime.Name = "utabEditDateTime"
            utabEditDateTime.Size = New System.Drawing.Size(516, 239)
            lblTimeSync.AutoSize = True
            lblTimeSync.Location = New System.Drawing.Point(1, 166)
            lblTimeSync.Name = "lblTimeSync"
            lblTimeSync.Size = New System.Drawing.Size(58, 13)
            lblTimeSync.TabIndex = 119
            lblTimeSync.Text = "Time sync:"
            lblConfigureTimeSyncRecipient.AutoSize = True
            lblConfigureTimeSyncRecipient.Font = New System.Drawing.Font("Tahoma", 7.0!)
            lblConfigureTimeSyncRecipient.LinkColor = System.Drawing.Color.CornflowerBlue
            lblConfigureTimeSyncRecipient.Location = New System.Drawing.Point(87, 166)
            lblConfigureTimeSyncRecipient.Name = "lblConfigureTimeSyncRecipient"
            lblConfigureTimeSyncRecipient.Size = New System.Drawing.Size(180, 12)
            lblConfigureTimeSyncRecipient.TabIndex = 118
            lblConfigureTimeSyncRecipient.TabStop = True
            lblConfigureTimeSyncRecipient.Text = "Configure manual time sync recipient..."
            tpeEditDateTimeSceneText.AllowEmptyString = True
            tpeEditDateTimeSceneText.AutoResizePropertyNameInContainer = True
            tpeEditDateTimeSceneText.AutoSizePropertyName = False
            tpeEditDateTimeSceneText.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            tpeEditDateTimeSceneText.CharacterCasing = CharacterCasing.Upper
            tpeEditDateTimeSceneText.DesignEditingControlsLeftOffset = 88
            tpeEditDateTimeSceneText.EditingControlWidth = 175
            tpeEditDateTimeSceneText.EditionBackColor = System.Drawing.Color.Empty
            tpeEditDateTimeSceneText.EditionForeColor = System.Drawing.Color.Empty
            tpeEditDateTimeSceneText.Location = New System.Drawing.Point(0, 26)
            tpeEditDateTimeSceneText.MaxLength = 16
            tpeEditDateTimeSceneText.Name = "tpeEditDateTimeSceneText"
            tpeEditDateTimeSceneText.ObjectQuery = "Text"
            tpeEditDateTimeSceneText.PropertyName = "Text:"
            tpeEditDateTimeSceneText.Size = New System.Drawing.Size(280, 23)
            tpeEditDateTimeSceneText.TabIndex = 117
            Label21.AutoSize = True
            Label21.Location = New System.Drawing.Point(296, 59)
            Label21.Name = "Label21"
            Label21.Size = New System.Drawing.Size(59, 13)
            Label21.TabIndex = 116
            Label21.Text = "Blink value"
            BooleanPropertyEditor18.AutoResizePropertyNameInContainer = True
            BooleanPropertyEditor18.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            BooleanPropertyEditor18.BitMask = Nothing
            BooleanPropertyEditor18.EditionBackColor = System.Drawing.Color.Empty
            BooleanPropertyEditor18.EditionForeColor = System.Drawing.Color.Empty
            BooleanPropertyEditor18.Location = New System.Drawing.Point(280, 53)
            BooleanPropertyEditor18.Name = "BooleanPropertyEditor18"
            BooleanPropertyEditor18.ObjectQuery = "BlinkValue"
            BooleanPropertyEditor18.PropertyNameVisible = False
            BooleanPropertyEditor18.Size = New System.Drawing.Size(19, 25)
            BooleanPropertyEditor18.TabIndex = 115
            epeEditDateTimeRegisters.AutoResizePropertyNameInContainer = True
            epeEditDateTimeRegisters.AutoSizeEditingControl = False
            epeEditDateTimeRegisters.AutoSizePropertyName = False
            epeEditDateTimeRegisters.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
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
            epeEditDateTimeRegisters.TabIndex = 114
            epeEditDateTimeFormats.AutoResizePropertyNameInContainer = True
            epeEditDateTimeFormats.AutoSizeEditingControl = False
            epeEditDateTimeFormats.AutoSizePropertyName = False
            epeEditDateTimeFormats.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            epeEditDateTimeFormats.DesignEditingControlsLeftOffset = 88
            epeEditDateTimeFormats.EditingControlWidth = 175
            epeEditDateTimeFormats.EditionBackColor = System.Drawing.Color.Empty
            epeEditDateTimeFormats.EditionForeColor = System.Drawing.Color.Empty
            epeEditDateTimeFormats.Location = New System.Drawing.Point(0, 79)
            epeEditDateTimeFormats.Name = "epeEditDateTimeFormats"
            epeEditDateTimeFormats.ObjectQuery = "DateTimeFormat"
            epeEditDateTimeFormats.PropertyName = "Edit:"
            epeEditDateTimeFormats.Size = New System.Drawing.Size(280, 25)
            epeEditDateTimeFormats.TabIndex = 113
            EnumPropertyEditor13.AutoResizePropertyNameInContainer = True
            EnumPropertyEditor13.AutoSizePropertyName = False
            EnumPropertyEditor13.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            CustomEnumItem19.AssociatedImage = Nothing
            CustomEnumItem19.CustomName = "No Timeout"
            CustomEnumItem19.MemberName = "No Timeout"
            CustomEnumItem19.NumericValue = 0.0R
            CustomEnumItem20.AssociatedImage = Nothing
            CustomEnumItem20.CustomName = "3 seconds"
            CustomEnumItem20.MemberName = "3 seconds"
            CustomEnumItem20.NumericValue = 3.0R
            CustomEnumItem21.AssociatedImage = Nothing
            CustomEnumItem21.CustomName = "5 seconds"
            CustomEnumItem21.MemberName = "5 seconds"
            CustomEnumItem21.NumericValue = 5.0R
            CustomEnumItem22.AssociatedImage = Nothing
            CustomEnumItem22.CustomName = "10 seconds"
            CustomEnumItem22.MemberName = "10 seconds"
            CustomEnumItem22.NumericValue = 10.0R
            CustomEnumItem23.AssociatedImage = Nothing
            CustomEnumItem23.CustomName = "15 seconds"
            CustomEnumItem23.MemberName = "15 seconds"
            CustomEnumItem23.NumericValue = 15.0R
            CustomEnumItem24.AssociatedImage = Nothing
            CustomEnumItem24.CustomName = "20 seconds"
            CustomEnumItem24.MemberName = "20 seconds"
            CustomEnumItem24.NumericValue = 20.0R
            CustomEnumItem25.AssociatedImage = Nothing
            CustomEnumItem25.CustomName = "25 seconds"
            CustomEnumItem25.MemberName = "25 seconds"
            CustomEnumItem25.NumericValue = 25.0R
            CustomEnumItem26.AssociatedImage = Nothing
            CustomEnumItem26.CustomName = "30 seconds"
            CustomEnumItem26.MemberName = "30 seconds"
            CustomEnumItem26.NumericValue = 30.0R
            CustomEnumItem27.AssociatedImage = Nothing
            CustomEnumItem27.CustomName = "35 seconds"
            CustomEnumItem27.MemberName = "35 seconds"
            CustomEnumItem27.NumericValue = 35.0R
            CustomEnumItem28.AssociatedImage = Nothing
            CustomEnumItem28.CustomName = "40 seconds"
            CustomEnumItem28.MemberName = "40 seconds"
            CustomEnumItem28.NumericValue = 40.0R
            CustomEnumItem29.AssociatedImage = Nothing
            CustomEnumItem29.CustomName = "45 seconds"
            CustomEnumItem29.MemberName = "45 seconds"
            CustomEnumItem29.NumericValue = 45.0R
            CustomEnumItem30.AssociatedImage = Nothing
            CustomEnumItem30.CustomName = "50 seconds"
            CustomEnumItem30.MemberName = "50 seconds"
            CustomEnumItem30.NumericValue = 50.0R
            CustomEnumItem31.AssociatedImage = Nothing
            CustomEnumItem31.CustomName = "55 seconds"
            CustomEnumItem31.MemberName = "55 seconds"
            CustomEnumItem31.NumericValue = 55.0R
            CustomEnumItem32.AssociatedImage = Nothing
            CustomEnumItem32.CustomName = "60 seconds"
            CustomEnumItem32.MemberName = "60 seconds"
            CustomEnumItem32.NumericValue = 60.0R
            CustomEnumItem33.AssociatedImage = Nothing
            CustomEnumItem33.CustomName = "3 minutes"
            CustomEnumItem33.MemberName = "3 minutes"
            CustomEnumItem33.NumericValue = 180.0R
            CustomEnumItem34.AssociatedImage = Nothing
            CustomEnumItem34.CustomName = "5 minutes"
            CustomEnumItem34.MemberName = "5 minutes"
            CustomEnumItem34.NumericValue = 300.0R
            CustomEnumItem35.AssociatedImage = Nothing
            CustomEnumItem35.CustomName = "10 minutes"
            CustomEnumItem35.MemberName = "10 minutes"
            CustomEnumItem35.NumericValue = 600.0R
            CustomEnumItem36.AssociatedImage = Nothing
            CustomEnumItem36.CustomName = "15 minutes"
            CustomEnumItem36.MemberName = "15 minutes"
            CustomEnumItem36.NumericValue = 900.0R
            CustomEnumItem37.AssociatedImage = Nothing
            CustomEnumItem37.CustomName = "20 minutes"
            CustomEnumItem37.MemberName = "20 minutes"
            CustomEnumItem37.NumericValue = 1200.0R
            CustomEnumItem38.AssociatedImage = Nothing
            CustomEnumItem38.CustomName = "25 minutes"
            CustomEnumItem38.MemberName = "25 minutes"
            CustomEnumItem38.NumericValue = 1500.0R
            CustomEnumItem39.AssociatedImage = Nothing
            CustomEnumItem39.CustomName = "30 minutes"
            CustomEnumItem39.MemberName = "30 minutes"
            CustomEnumItem39.NumericValue = 1800.0R
            CustomEnumItem40.AssociatedImage = Nothing
            CustomEnumItem40.CustomName = "35 minutes"
            CustomEnumItem40.MemberName = "35 minutes"
            CustomEnumItem40.NumericValue = 2100.0R
            CustomEnumItem41.AssociatedImage = Nothing
            CustomEnumItem41.CustomName = "40 minutes"
            CustomEnumItem41.MemberName = "40 minutes"
            CustomEnumItem41.NumericValue = 2400.0R
            CustomEnumItem42.AssociatedImage = Nothing
            CustomEnumItem42.CustomName = "45 minutes"
            CustomEnumItem42.MemberName = "45 minutes"
            CustomEnumItem42.NumericValue = 2700.0R
            CustomEnumItem43.AssociatedImage = Nothing
            CustomEnumItem43.CustomName = "50 minutes"
            CustomEnumItem43.MemberName = "50 minutes"
            CustomEnumItem43.NumericValue = 3000.0R
            CustomEnumItem44.AssociatedImage = Nothing
            CustomEnumItem44.CustomName = "55 minutes"
            CustomEnumItem44.MemberName = "55 minutes"
            CustomEnumItem44.NumericValue = 3300.0R
            CustomEnumItem45.AssociatedImage = Nothing
            CustomEnumItem45.CustomName = "60 minutes"
            CustomEnumItem45.MemberName = "60 minutes"
            CustomEnumItem45.NumericValue = 3600.0R
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem19)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem20)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem21)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem22)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem23)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem24)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem25)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem26)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem27)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem28)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem29)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem30)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem31)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem32)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem33)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem34)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem35)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem36)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem37)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem38)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem39)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem40)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem41)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem42)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem43)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem44)
            EnumPropertyEditor13.CustomEnumItems.Add(CustomEnumItem45)
            EnumPropertyEditor13.DesignEditingControlsLeftOffset = 88
            EnumPropertyEditor13.EditingControlWidth = 85
            EnumPropertyEditor13.EditionBackColor = System.Drawing.Color.Empty
            EnumPropertyEditor13.EditionForeColor = System.Drawing.Color.Empty
            EnumPropertyEditor13.Location = New System.Drawing.Point(0, 133)
            EnumPropertyEditor13.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
            EnumPropertyEditor13.Name = "EnumPropertyEditor13"
            EnumPropertyEditor13.ObjectQuery = "Timeout"
            EnumPropertyEditor13.PropertyName = "Timeout:"
            EnumPropertyEditor13.Size = New System.Drawing.Size(229, 25)
            EnumPropertyEditor13.TabIndex = 112
            BooleanPropertyEditor17.AutoResizePropertyNameInContainer = True
            BooleanPropertyEditor17.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            BooleanPropertyEditor17.BitMask = Nothing
            BooleanPropertyEditor17.EditionBackColor = System.Drawing.Color.Empty
            BooleanPropertyEditor17.EditionForeColor = System.Drawing.Color.Empty
            BooleanPropertyEditor17.Location = New System.Drawing.Point(280, 106)
            BooleanPropertyEditor17.Name = "BooleanPropertyEditor17"
            BooleanPropertyEditor17.ObjectQuery = "ReverseCondition"
            BooleanPropertyEditor17.PropertyNameVisible = False
            BooleanPropertyEditor17.Size = New System.Drawing.Size(19, 25)
            BooleanPropertyEditor17.TabIndex = 111
            Label20.AutoSize = True
            Label20.Location = New System.Drawing.Point(296, 112)
            Label20.Name = "Label20"
            Label20.Size = New System.Drawing.Size(93, 13)
            Label20.TabIndex = 110
            Label20.Text = "Reverse condition"
            epeEditDateTimeConditions.AutoResizePropertyNameInContainer = True
            epeEditDateTimeConditions.AutoSizeEditingControl = False
            epeEditDateTimeConditions.AutoSizePropertyName = False
            epeEditDateTimeConditions.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            epeEditDateTimeConditions.DesignEditingControlsLeftOffset = 88
            epeEditDateTimeConditions.EditingControlWidth = 175
            epeEditDateTimeConditions.EditionBackColor = System.Drawing.Color.Empty
            epeEditDateTimeConditions.EditionForeColor = System.Drawing.Color.Empty
            epeEditDateTimeConditions.Location = New System.Drawing.Point(0, 106)
            epeEditDateTimeConditions.Name = "epeEditDateTimeConditions"
            epeEditDateTimeConditions.ObjectQuery = "ConditionValue"
            epeEditDateTimeConditions.PropertyName = "Condition:"
            epeEditDateTimeConditions.Size = New System.Drawing.Size(280, 25)
            epeEditDateTimeConditions.TabIndex = 109
            epeEditDateTimeTextSection.AutoResizePropertyNameInContainer = True
            epeEditDateTimeTextSection.AutoSizeEditingControl = False
            epeEditDateTimeTextSection.AutoSizePropertyName = False
            epeEditDateTimeTextSection.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            epeEditDateTimeTextSection.DesignEditingControlsLeftOffset = 88
            epeEditDateTimeTextSection.EditingControlWidth = 175
            epeEditDateTimeTextSection.EditionBackColor = System.Drawing.Color.Empty
            epeEditDateTimeTextSection.EditionForeColor = System.Drawing.Color.Empty
            epeEditDateTimeTextSection.Location = New System.Drawing.Point(0, 0)
            epeEditDateTimeTextSection.Name = "epeEditDateTimeTextSection"
            epeEditDateTimeTextSection.ObjectQuery = "TextSectionData"
            epeEditDateTimeTextSection.PropertyName = "Text section:"
            epeEditDateTimeTextSection.Size = New System.Drawing.Size(280, 25)
            epeEditDateTimeTextSection.TabIndex = 108
            Label19.AutoSize = True
            Label19.Location = New System.Drawing.Point(296, 6)
            Label19.Name = "Label19"
            Label19.Size = New System.Drawing.Size(87, 13)
            Label19.TabIndex = 107
            Label19.Text = "Blink text section"
            BooleanPropertyEditor16.AutoResizePropertyNameInContainer = True
            BooleanPropertyEditor16.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            BooleanPropertyEditor16.BitMask = Nothing
            BooleanPropertyEditor16.EditionBackColor = System.Drawing.Color.Empty
            BooleanPropertyEditor16.EditionForeColor = System.Drawing.Color.Empty
            BooleanPropertyEditor16.Location = New System.Drawing.Point(280, 0)
            BooleanPropertyEditor16.Name = "BooleanPropertyEditor16"
            BooleanPropertyEditor16.ObjectQuery = "BlinkString"
            BooleanPropertyEditor16.PropertyName = "Blink"
            BooleanPropertyEditor16.PropertyNameVisible = False
            BooleanPropertyEditor16.Size = New System.Drawing.Size(19, 25)
            BooleanPropertyEditor16.TabIndex = 106
            utabpScene.Controls.Add(ogbIconsSelection)
            utabpScene.Controls.Add(ogbSceneParameters)
            utabpScene.Location = New System.Drawing.Point(0, 0)
            utabpScene.Name = "utabpScene"
            utabpScene.Size = New System.Drawing.Size(559, 464)
            ogbIconsSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            ogbIconsSelection.Controls.Add(Me.SmartVueIconSelection)
            ogbIconsSelection.InheritObject = False
            ogbIconsSelection.Location = New System.Drawing.Point(0, 278)
            ogbIconsSelection.Name = "ogbIconsSelection"
            ogbIconsSelection.Size = New System.Drawing.Size(556, 184)
            ogbIconsSelection.TabIndex = MaximumEnumerationMembers
            ogbIconsSelection.TabStop = False
            ogbIconsSelection.Text = "Icons Selection"
            Me.SmartVueIconSelection.Location = New System.Drawing.Point(9, 24)
            Me.SmartVueIconSelection.Name = "SmartVueIconSelection"
            Me.SmartVueIconSelection.Size = New System.Drawing.Size(515, 148)
            Me.SmartVueIconSelection.TabIndex = 53
            ogbSceneParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            ogbSceneParameters.Controls.Add(utabFunction)
            ogbSceneParameters.InheritObject = False
            ogbSceneParameters.Location = New System.Drawing.Point(0, 0)
            ogbSceneParameters.Name = "ogbSceneParameters"
            ogbSceneParameters.Size = New System.Drawing.Size(556, 272)
            ogbSceneParameters.TabIndex = 14
            ogbSceneParameters.TabStop = False
            utabFunction.Controls.Add(UltraTabSharedControlsPage2)
            utabFunction.Controls.Add(utabDisplayOrEdit)
            utabFunction.Controls.Add(utabPasswordValidation)
            utabFunction.Controls.Add(utabChangeRegister)
            utabFunction.Controls.Add(utabShowHardwareInfo)
            utabFunction.Controls.Add(utabSelectStringEnum)
            utabFunction.Controls.Add(utabSelectValueEnum)
            utabFunction.Controls.Add(utabSelectGroupEnum)
            utabFunction.Controls.Add(utabEditDateTime)
            utabFunction.Location = New System.Drawing.Point(14, 26)
            utabFunction.Name = "utabFunction"
            utabFunction.SharedControlsPage = UltraTabSharedControlsPage2
            utabFunction.Size = New System.Drawing.Size(516, 239)
            utabFunction.Style = CType(8, Infragistics.Win.UltraWinTabControl.UltraTabControlStyle)
            utabFunction.TabIndex = 36
            UltraTab1.TabPage = utabDisplayOrEdit
            UltraTab1.Text = "tab1"
            UltraTab2.TabPage = utabPasswordValidation
            UltraTab2.Text = "tab4"
            UltraTab3.TabPage = utabChangeRegister
            UltraTab3.Text = "tab6"
            UltraTab4.TabPage = utabShowHardwareInfo
            UltraTab4.Text = "tab7"
            UltraTab5.TabPage = utabSelectStringEnum
            UltraTab5.Text = "tab8"
            UltraTab6.TabPage = utabSelectValueEnum
            UltraTab6.Text = "tab9"
            UltraTab7.TabPage = utabSelectGroupEnum
            UltraTab7.Text = "tab10"
            UltraTab8.TabPage = utabEditDateTime
            UltraTab8.Text = "tab2"
            utabFunction.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6, UltraTab7, UltraTab8})
            UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
            UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
            UltraTabSharedControlsPage2.Size = New System.Drawing.Size(516, 239)
            utabpSubMenu.Controls.Add(ogbSceneMenu)
            utabpSubMenu.Location = New System.Drawing.Point(-10000, -10000)
            utabpSubMenu.Name = "utabpSubMenu"
            utabpSubMenu.Size = New System.Drawing.Size(559, 464)
            ogbSceneMenu.Controls.Add(Label16)
            ogbSceneMenu.Controls.Add(BooleanPropertyEditor14)
            ogbSceneMenu.Controls.Add(epeMenuSceneCondition)
            ogbSceneMenu.Controls.Add(EnumPropertyEditor10)
            ogbSceneMenu.Controls.Add(tpeSceneMenuText)
            ogbSceneMenu.Dock = System.Windows.Forms.DockStyle.Fill
            ogbSceneMenu.InheritObject = False
            ogbSceneMenu.Location = New System.Drawing.Point(0, 0)
            ogbSceneMenu.Name = "ogbSceneMenu"
            ogbSceneMenu.Size = New System.Drawing.Size(559, 464)
            ogbSceneMenu.TabIndex = MaximumEnumerationMembers
            ogbSceneMenu.TabStop = False
            ogbSceneMenu.Text = "Menu Scene"
            Label16.AutoSize = True
            Label16.Location = New System.Drawing.Point(309, 57)
            Label16.Name = "Label16"
            Label16.Size = New System.Drawing.Size(93, 13)
            Label16.TabIndex = 67
            Label16.Text = "Reverse condition"
            BooleanPropertyEditor14.AutoResizePropertyNameInContainer = True
            BooleanPropertyEditor14.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            BooleanPropertyEditor14.BitMask = Nothing
            BooleanPropertyEditor14.EditionBackColor = System.Drawing.Color.Empty
            BooleanPropertyEditor14.EditionForeColor = System.Drawing.Color.Empty
            BooleanPropertyEditor14.Location = New System.Drawing.Point(293, 51)
            BooleanPropertyEditor14.Name = "BooleanPropertyEditor14"
            BooleanPropertyEditor14.ObjectQuery = "ReverseCondition"
            BooleanPropertyEditor14.PropertyNameVisible = False
            BooleanPropertyEditor14.Size = New System.Drawing.Size(19, 25)
            BooleanPropertyEditor14.TabIndex = 66
            epeMenuSceneCondition.AutoResizePropertyNameInContainer = True
            epeMenuSceneCondition.AutoSizeEditingControl = False
            epeMenuSceneCondition.AutoSizePropertyName = False
            epeMenuSceneCondition.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            epeMenuSceneCondition.DesignEditingControlsLeftOffset = 88
            epeMenuSceneCondition.EditingControlWidth = 175
            epeMenuSceneCondition.EditionBackColor = System.Drawing.Color.Empty
            epeMenuSceneCondition.EditionForeColor = System.Drawing.Color.Empty
            epeMenuSceneCondition.Location = New System.Drawing.Point(14, 51)
            epeMenuSceneCondition.Name = "epeMenuSceneCondition"
            epeMenuSceneCondition.ObjectQuery = "ConditionValue"
            epeMenuSceneCondition.PropertyName = "Condition:"
            epeMenuSceneCondition.Size = New System.Drawing.Size(280, 25)
            epeMenuSceneCondition.TabIndex = 65
            EnumPropertyEditor10.AutoResizePropertyNameInContainer = True
            EnumPropertyEditor10.AutoSizePropertyName = False
            EnumPropertyEditor10.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            CustomEnumItem48.AssociatedImage = Nothing
            CustomEnumItem48.CustomName = "No Timeout"
            CustomEnumItem48.MemberName = "No Timeout"
            CustomEnumItem48.NumericValue = 0.0R
            CustomEnumItem49.AssociatedImage = Nothing
            CustomEnumItem49.CustomName = "3 seconds"
            CustomEnumItem49.MemberName = "3 seconds"
            CustomEnumItem49.NumericValue = 3.0R
            CustomEnumItem50.AssociatedImage = Nothing
            CustomEnumItem50.CustomName = "5 seconds"
            CustomEnumItem50.MemberName = "5 seconds"
            CustomEnumItem50.NumericValue = 5.0R
            CustomEnumItem51.AssociatedImage = Nothing
            CustomEnumItem51.CustomName = "10 seconds"
            CustomEnumItem51.MemberName = "10 seconds"
            CustomEnumItem51.NumericValue = 10.0R
            CustomEnumItem52.AssociatedImage = Nothing
            CustomEnumItem52.CustomName = "15 seconds"
            CustomEnumItem52.MemberName = "15 seconds"
            CustomEnumItem52.NumericValue = 15.0R
            CustomEnumItem53.AssociatedImage = Nothing
            CustomEnumItem53.CustomName = "20 seconds"
            CustomEnumItem53.MemberName = "20 seconds"
            CustomEnumItem53.NumericValue = 20.0R
            CustomEnumItem54.AssociatedImage = Nothing
            CustomEnumItem54.CustomName = "25 seconds"
            CustomEnumItem54.MemberName = "25 seconds"
            CustomEnumItem54.NumericValue = 25.0R
            CustomEnumItem55.AssociatedImage = Nothing
            CustomEnumItem55.CustomName = "30 seconds"
            CustomEnumItem55.MemberName = "30 seconds"
            CustomEnumItem55.NumericValue = 30.0R
            CustomEnumItem56.AssociatedImage = Nothing
            CustomEnumItem56.CustomName = "35 seconds"
            CustomEnumItem56.MemberName = "35 seconds"
            CustomEnumItem56.NumericValue = 35.0R
            CustomEnumItem57.AssociatedImage = Nothing
            CustomEnumItem57.CustomName = "40 seconds"
            CustomEnumItem57.MemberName = "40 seconds"
            CustomEnumItem57.NumericValue = 40.0R
            CustomEnumItem58.AssociatedImage = Nothing
            CustomEnumItem58.CustomName = "45 seconds"
            CustomEnumItem58.MemberName = "45 seconds"
            CustomEnumItem58.NumericValue = 45.0R
            CustomEnumItem59.AssociatedImage = Nothing
            CustomEnumItem59.CustomName = "50 seconds"
            CustomEnumItem59.MemberName = "50 seconds"
            CustomEnumItem59.NumericValue = 50.0R
            CustomEnumItem60.AssociatedImage = Nothing
            CustomEnumItem60.CustomName = "55 seconds"
            CustomEnumItem60.MemberName = "55 seconds"
            CustomEnumItem60.NumericValue = 55.0R
            CustomEnumItem61.AssociatedImage = Nothing
            CustomEnumItem61.CustomName = "60 seconds"
            CustomEnumItem61.MemberName = "60 seconds"
            CustomEnumItem61.NumericValue = 60.0R
            CustomEnumItem62.AssociatedImage = Nothing
            CustomEnumItem62.CustomName = "3 minutes"
            CustomEnumItem62.MemberName = "3 minutes"
            CustomEnumItem62.NumericValue = 180.0R
            CustomEnumItem63.AssociatedImage = Nothing
            CustomEnumItem63.CustomName = "5 minutes"
            CustomEnumItem63.MemberName = "5 minutes"
            CustomEnumItem63.NumericValue = 300.0R
            CustomEnumItem64.AssociatedImage = Nothing
            CustomEnumItem64.CustomName = "10 minutes"
            CustomEnumItem64.MemberName = "10 minutes"
            CustomEnumItem64.NumericValue = 600.0R
            CustomEnumItem65.AssociatedImage = Nothing
            CustomEnumItem65.CustomName = "15 minutes"
            CustomEnumItem65.MemberName = "15 minutes"
            CustomEnumItem65.NumericValue = 900.0R
            CustomEnumItem66.AssociatedImage = Nothing
            CustomEnumItem66.CustomName = "20 minutes"
            CustomEnumItem66.MemberName = "20 minutes"
            CustomEnumItem66.NumericValue = 1200.0R
            CustomEnumItem67.AssociatedImage = Nothing
            CustomEnumItem67.CustomName = "25 minutes"
            CustomEnumItem67.MemberName = "25 minutes"
            CustomEnumItem67.NumericValue = 1500.0R
            CustomEnumItem68.AssociatedImage = Nothing
            CustomEnumItem68.CustomName = "30 minutes"
            CustomEnumItem68.MemberName = "30 minutes"
            CustomEnumItem68.NumericValue = 1800.0R
            CustomEnumItem69.AssociatedImage = Nothing
            CustomEnumItem69.CustomName = "35 minutes"
            CustomEnumItem69.MemberName = "35 minutes"
            CustomEnumItem69.NumericValue = 2100.0R
            CustomEnumItem70.AssociatedImage = Nothing
            CustomEnumItem70.CustomName = "40 minutes"
            CustomEnumItem70.MemberName = "40 minutes"
            CustomEnumItem70.NumericValue = 2400.0R
            CustomEnumItem71.AssociatedImage = Nothing
            CustomEnumItem71.CustomName = "45 minutes"
            CustomEnumItem71.MemberName = "45 minutes"
            CustomEnumItem71.NumericValue = 2700.0R
            CustomEnumItem72.AssociatedImage = Nothing
            CustomEnumItem72.CustomName = "50 minutes"
            CustomEnumItem72.MemberName = "50 minutes"
            CustomEnumItem72.NumericValue = 3000.0R
            CustomEnumItem73.AssociatedImage = Nothing
            CustomEnumItem73.CustomName = "55 minutes"
            CustomEnumItem73.MemberName = "55 minutes"
            CustomEnumItem73.NumericValue = 3300.0R
            CustomEnumItem74.AssociatedImage = Nothing
            CustomEnumItem74.CustomName = "60 minutes"
            CustomEnumItem74.MemberName = "60 minutes"
            CustomEnumItem74.NumericValue = 3600.0R
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem48)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem49)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem50)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem51)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem52)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem53)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem54)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem55)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem56)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem57)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem58)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem59)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem60)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem61)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem62)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem63)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem64)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem65)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem66)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem67)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem68)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem69)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem70)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem71)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem72)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem73)
            EnumPropertyEditor10.CustomEnumItems.Add(CustomEnumItem74)
            EnumPropertyEditor10.DesignEditingControlsLeftOffset = 88
            EnumPropertyEditor10.EditingControlWidth = 85
            EnumPropertyEditor10.EditionBackColor = System.Drawing.Color.Empty
            EnumPropertyEditor10.EditionForeColor = System.Drawing.Color.Empty
            EnumPropertyEditor10.Location = New System.Drawing.Point(14, 77)
            EnumPropertyEditor10.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
            EnumPropertyEditor10.Name = "EnumPropertyEditor10"
            EnumPropertyEditor10.ObjectQuery = "Timeout"
            EnumPropertyEditor10.PropertyName = "Timeout:"
            EnumPropertyEditor10.Size = New System.Drawing.Size(229, 25)
            EnumPropertyEditor10.TabIndex = 64
            tpeSceneMenuText.AllowEmptyString = True
            tpeSceneMenuText.AutoResizePropertyNameInContainer = True
            tpeSceneMenuText.AutoSizePropertyName = False
            tpeSceneMenuText.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            tpeSceneMenuText.CharacterCasing = CharacterCasing.Upper
            tpeSceneMenuText.DesignEditingControlsLeftOffset = 88
            tpeSceneMenuText.EditingControlWidth = 175
            tpeSceneMenuText.EditionBackColor = System.Drawing.Color.Empty
            tpeSceneMenuText.EditionForeColor = System.Drawing.Color.Empty
            tpeSceneMenuText.Location = New System.Drawing.Point(14, 26)
            tpeSceneMenuText.MaxLength = 16
            tpeSceneMenuText.Name = "tpeSceneMenuText"
            tpeSceneMenuText.ObjectQuery = "Text"
            tpeSceneMenuText.PropertyName = "Text:"
            tpeSceneMenuText.Size = New System.Drawing.Size(322, 25)
            tpeSceneMenuText.TabIndex = 43
            utabValueRegister.Controls.Add(ogbValueRegister)
            utabValueRegister.Location = New System.Drawing.Point(-10000, -10000)
            utabValueRegister.Name = "utabValueRegister"
            utabValueRegister.Size = New System.Drawing.Size(559, 464)
            ogbValueRegister.Controls.Add(npeValueRegisterWritePriority)
            ogbValueRegister.Controls.Add(epeValueRegisterBacnetObj)
            ogbValueRegister.Controls.Add(epeUnit)
            ogbValueRegister.Controls.Add(npeDefault)
            ogbValueRegister.Dock = System.Windows.Forms.DockStyle.Fill
            ogbValueRegister.InheritObject = False
            ogbValueRegister.Location = New System.Drawing.Point(0, 0)
            ogbValueRegister.Name = "ogbValueRegister"
            ogbValueRegister.Size = New System.Drawing.Size(559, 464)
            ogbValueRegister.TabIndex = 0
            ogbValueRegister.TabStop = False
            ogbValueRegister.Text = "Numeric Value"
            npeValueRegisterWritePriority.AutoResizePropertyNameInContainer = True
            npeValueRegisterWritePriority.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            npeValueRegisterWritePriority.EditingControlWidth = 60
            npeValueRegisterWritePriority.EditionBackColor = System.Drawing.Color.Empty
            npeValueRegisterWritePriority.EditionForeColor = System.Drawing.Color.Empty
            npeValueRegisterWritePriority.InheritObject = False
            npeValueRegisterWritePriority.Location = New System.Drawing.Point(14, 111)
            npeValueRegisterWritePriority.MaximumValue = 16.0R
            npeValueRegisterWritePriority.MinimumValue = 1.0R
            npeValueRegisterWritePriority.Name = "npeValueRegisterWritePriority"
            npeValueRegisterWritePriority.NumericFormat = "0"
            npeValueRegisterWritePriority.ObjectQuery = "WritePriority"
            npeValueRegisterWritePriority.PropertyName = "Write priority:"
            npeValueRegisterWritePriority.Size = New System.Drawing.Size(280, 25)
            npeValueRegisterWritePriority.TabIndex = 53
            npeValueRegisterWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
            epeValueRegisterBacnetObj.AutoResizePropertyNameInContainer = True
            epeValueRegisterBacnetObj.AutoSizeEditingControl = False
            epeValueRegisterBacnetObj.BindingSourceIndicatorPosition = PropertyEditorBindingSourceIndicatorPosition.Left
            epeValueRegisterBacnetObj.EditingControlWidth = 200
            epeValueRegisterBacnetObj.EditionBackColor = System.Drawing.Color.Empty
            epeValueRegisterBacnetObj.EditionForeColor = System.Drawing.Color.Empty
            epeValueRegisterBacnetObj.InheritObject = False
            epeValueRegisterBacnetObj.Location = New System.Drawing.Point(14, 82)
            epeValueRegisterBacnetObj.Name = "epeValueRegisterBacnetObj"
            epeValueRegisterBacnetObj.ObjectQuery = "NumericObjectIdentifier"
            epeValueRegisterBacnetObj.PropertyName = "Link to BACnet object:"
            epeValueRegisterBacnetObj.Size = New System.Drawing.Size(368, 25)
            epeValueRegisterBacnetObj.TabIndex = 52
            epeUnit.AutoResizePropertyNameInContainer = True
            epeUnit.AutoSizeEditingControl = False
        End Sub

    End Class

End Namespace
