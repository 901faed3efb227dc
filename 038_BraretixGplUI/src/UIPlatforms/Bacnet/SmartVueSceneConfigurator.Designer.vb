Namespace UIPlatforms.Bacnet
Partial Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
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
        Dim CustomEnumItem28 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem29 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem30 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem31 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem32 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        Dim CustomEnumItem33 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem()
        utabDisplayOrEdit = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        lblAllowNull = New System.Windows.Forms.Label()
        bpeAllowNull = New Braretix.Network.Win.BooleanPropertyEditor()
        epeTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        lblEditRealTime = New System.Windows.Forms.Label()
        bpeEditRealTime = New Braretix.Network.Win.BooleanPropertyEditor()
        FlowLayoutPanel = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        epeEditedSceneRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        pnlLimits = New Braretix.Network.Win.ObjectPanel()
        btnConfigLimits = New System.Windows.Forms.Button()
        tpeSceneLimit = New Braretix.Network.Win.TextPropertyEditor()
        epeDecimals = New Braretix.Network.Win.EnumPropertyEditor()
        epeIncrement = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor4 = New Braretix.Network.Win.EnumPropertyEditor()
        lblReverseCondition = New System.Windows.Forms.Label()
        bpeReverse = New Braretix.Network.Win.BooleanPropertyEditor()
        tpeSceneText = New Braretix.Network.Win.TextPropertyEditor()
        Label2 = New System.Windows.Forms.Label()
        lblBlinkTextSection = New System.Windows.Forms.Label()
        bpeBlinkValue = New Braretix.Network.Win.BooleanPropertyEditor()
        bpeBlinkText = New Braretix.Network.Win.BooleanPropertyEditor()
        epeConditions = New Braretix.Network.Win.EnumPropertyEditor()
        epeSceneRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        tpeSceneRegisters = New Braretix.Network.Win.TextPropertyEditor()
        utabPasswordValidation = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        EnumPropertyEditor5 = New Braretix.Network.Win.EnumPropertyEditor()
        epePasswordTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Label5 = New System.Windows.Forms.Label()
        BooleanPropertyEditor4 = New Braretix.Network.Win.BooleanPropertyEditor()
        NumericPropertyEditor14 = New Braretix.Network.Win.NumericPropertyEditor()
        tpePasswordSceneText = New Braretix.Network.Win.TextPropertyEditor()
        utabChangeRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        NumericPropertyEditor13 = New Braretix.Network.Win.NumericPropertyEditor()
        epeChangeRegisterValueRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Label8 = New System.Windows.Forms.Label()
        BooleanPropertyEditor9 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeChangeRegisterConditions = New Braretix.Network.Win.EnumPropertyEditor()
        utabShowHardwareInfo = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Label12 = New System.Windows.Forms.Label()
        BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeHardwareInfoConditions = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor6 = New Braretix.Network.Win.EnumPropertyEditor()
        utabSelectStringEnum = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        btnStringFilter = New System.Windows.Forms.Button()
        tpeStringAvailability = New Braretix.Network.Win.TextPropertyEditor()
        Label17 = New System.Windows.Forms.Label()
        BooleanPropertyEditor15 = New Braretix.Network.Win.BooleanPropertyEditor()
        tpeStringEnumValue = New Braretix.Network.Win.TextPropertyEditor()
        Label13 = New System.Windows.Forms.Label()
        BooleanPropertyEditor5 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeStringEnumConditions = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor7 = New Braretix.Network.Win.EnumPropertyEditor()
        Label4 = New System.Windows.Forms.Label()
        BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor()
        Label3 = New System.Windows.Forms.Label()
        BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeSelectStringRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        utabSelectValueEnum = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        opnlStringValueFilter = New Braretix.Network.Win.ObjectPanel()
        btnStringValueFilter = New System.Windows.Forms.Button()
        tpeValueAvailability = New Braretix.Network.Win.TextPropertyEditor()
        EnumPropertyEditor8 = New Braretix.Network.Win.EnumPropertyEditor()
        Label14 = New System.Windows.Forms.Label()
        BooleanPropertyEditor6 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeValueEnumConditions = New Braretix.Network.Win.EnumPropertyEditor()
        epeValueEnumTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        lblEditRealTimeSelectValueEnum = New System.Windows.Forms.Label()
        bpeEditRealTimeSelectValueEnum = New Braretix.Network.Win.BooleanPropertyEditor()
        Label10 = New System.Windows.Forms.Label()
        BooleanPropertyEditor12 = New Braretix.Network.Win.BooleanPropertyEditor()
        lblBlinkTextSelectValueEnum = New System.Windows.Forms.Label()
        bpeBlinkTextSelectValueEnum = New Braretix.Network.Win.BooleanPropertyEditor()
        tpeSelectValueEnumText = New Braretix.Network.Win.TextPropertyEditor()
        epeSelectValueRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        utabSelectGroupEnum = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        btnIconFilter = New System.Windows.Forms.Button()
        tpeIconAvailability = New Braretix.Network.Win.TextPropertyEditor()
        Label15 = New System.Windows.Forms.Label()
        BooleanPropertyEditor10 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeIconEnumConditions = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor9 = New Braretix.Network.Win.EnumPropertyEditor()
        epeGroupEnumTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Label7 = New System.Windows.Forms.Label()
        BooleanPropertyEditor8 = New Braretix.Network.Win.BooleanPropertyEditor()
        Label6 = New System.Windows.Forms.Label()
        BooleanPropertyEditor7 = New Braretix.Network.Win.BooleanPropertyEditor()
        tpeGroupEnumSceneText = New Braretix.Network.Win.TextPropertyEditor()
        epeSelectIconRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        utabEditDateTime = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        lblTimeSync = New System.Windows.Forms.Label()
        lblConfigureTimeSyncRecipient = New System.Windows.Forms.LinkLabel()
        tpeEditDateTimeSceneText = New Braretix.Network.Win.TextPropertyEditor()
        Label21 = New System.Windows.Forms.Label()
        BooleanPropertyEditor18 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeEditDateTimeRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        epeEditDateTimeFormats = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor13 = New Braretix.Network.Win.EnumPropertyEditor()
        BooleanPropertyEditor17 = New Braretix.Network.Win.BooleanPropertyEditor()
        Label20 = New System.Windows.Forms.Label()
        epeEditDateTimeConditions = New Braretix.Network.Win.EnumPropertyEditor()
        epeEditDateTimeTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Label19 = New System.Windows.Forms.Label()
        BooleanPropertyEditor16 = New Braretix.Network.Win.BooleanPropertyEditor()
        utabpScene = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbIconsSelection = New Braretix.Network.Win.ObjectGroupBox()
        SmartVueIconSelection = New Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueIconSelection()
        ogbSceneParameters = New Braretix.Network.Win.ObjectGroupBox()
        utabFunction = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        UltraTabSharedControlsPage2 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        utabpSubMenu = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbSceneMenu = New Braretix.Network.Win.ObjectGroupBox()
        Label16 = New System.Windows.Forms.Label()
        BooleanPropertyEditor14 = New Braretix.Network.Win.BooleanPropertyEditor()
        epeMenuSceneCondition = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor10 = New Braretix.Network.Win.EnumPropertyEditor()
        tpeSceneMenuText = New Braretix.Network.Win.TextPropertyEditor()
        utabValueRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbValueRegister = New Braretix.Network.Win.ObjectGroupBox()
        npeValueRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        epeValueRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
        epeUnit = New Braretix.Network.Win.EnumPropertyEditor()
        npeDefault = New Braretix.Network.Win.NumericPropertyEditor()
        utabEnumerations = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbEnumeration = New Braretix.Network.Win.ObjectGroupBox()
        npeStartBase = New Braretix.Network.Win.NumericPropertyEditor()
        dgvEnumMembers = New System.Windows.Forms.DataGridView()
        MemberValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        MemberName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        utabCompilationErrors = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        gbErrorList = New System.Windows.Forms.GroupBox()
        dgvCompilationErrors = New System.Windows.Forms.DataGridView()
        Scene = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        utabConditions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbConditions = New Braretix.Network.Win.ObjectGroupBox()
        Label18 = New Braretix.Win.Controls.Label()
        utabEnumRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbEnumRegister = New Braretix.Network.Win.ObjectGroupBox()
        FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        epeEnum = New Braretix.Network.Win.EnumPropertyEditor()
        epeEnumRegisterDefault = New Braretix.Network.Win.EnumPropertyEditor()
        epeEnumRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
        npeEnumRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        epeUnitRegisterSelection = New Braretix.Network.Win.EnumPropertyEditor()
        npeIconStartBase = New Braretix.Network.Win.NumericPropertyEditor()
        dgvIconMembers = New System.Windows.Forms.DataGridView()
        DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        utabDelayRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbDelayRegister = New Braretix.Network.Win.ObjectGroupBox()
        epeDelayRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
        npeDelayRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor16 = New Braretix.Network.Win.NumericPropertyEditor()
        bpeDisplay = New Braretix.Network.Win.BooleanPropertyEditor()
        utabValidityRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbValidityRegister = New Braretix.Network.Win.ObjectGroupBox()
        npeValidityRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        epeValidityRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
        utabModuleOptions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbModuleOptions = New Braretix.Network.Win.ObjectGroupBox()
        epeSmartVueModelType = New Braretix.Network.Win.EnumPropertyEditor()
        npeModuleMacAddress = New Braretix.Network.Win.NumericPropertyEditor()
        utabGeneralOptions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbGeneralOptions = New Braretix.Network.Win.ObjectGroupBox()
        EnumPropertyEditor12 = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor1 = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor11 = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor3 = New Braretix.Network.Win.EnumPropertyEditor()
        EnumPropertyEditor2 = New Braretix.Network.Win.EnumPropertyEditor()
        epeDefaultDatetimeDisplay = New Braretix.Network.Win.EnumPropertyEditor()
        utabAllRegisters = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        gbAllRegisters = New System.Windows.Forms.GroupBox()
        dgvAllRegisters = New System.Windows.Forms.DataGridView()
        Index = New System.Windows.Forms.DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        utabAllConditions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        gbAllConditions = New System.Windows.Forms.GroupBox()
        dgvAllConditions = New System.Windows.Forms.DataGridView()
        DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        utabAllEnumerations = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        gbAllEnumerations = New System.Windows.Forms.GroupBox()
        dgvAllEnumerations = New System.Windows.Forms.DataGridView()
        DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Entries = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        utabAllScenes = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        gbAllScenes = New System.Windows.Forms.GroupBox()
        dgvAllScenes = New System.Windows.Forms.DataGridView()
        DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        uTabSpaceTempProps = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbSpaceTempAlarms = New Braretix.Network.Win.ObjectGroupBox()
        SpaceTempAnalogValueAlarmConfigurator = New Braretix.Gpl.UI.UIPlatforms.Bacnet.AnalogValueAlarmConfigurator()
        ogbSpaceTempProps = New Braretix.Network.Win.ObjectGroupBox()
        TextPropertyEditor2 = New Braretix.Network.Win.TextPropertyEditor()
        SpaceTempUnitProperty = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        NumericPropertyEditor10 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor11 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor12 = New Braretix.Network.Win.NumericPropertyEditor()
        uTabHumidityProps = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbHumidityAlarms = New Braretix.Network.Win.ObjectGroupBox()
        HumidityAnalogValueAlarmConfigurator = New Braretix.Gpl.UI.UIPlatforms.Bacnet.AnalogValueAlarmConfigurator()
        ogbHumidityProps = New Braretix.Network.Win.ObjectGroupBox()
        TextPropertyEditor7 = New Braretix.Network.Win.TextPropertyEditor()
        HumidityUnitProperty = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        NumericPropertyEditor15 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor17 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor18 = New Braretix.Network.Win.NumericPropertyEditor()
        uTabCO2Props = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbCO2Alarms = New Braretix.Network.Win.ObjectGroupBox()
        CO2AnalogValueAlarmConfigurator = New Braretix.Gpl.UI.UIPlatforms.Bacnet.AnalogValueAlarmConfigurator()
        ogbCO2Props = New Braretix.Network.Win.ObjectGroupBox()
        TextPropertyEditor1 = New Braretix.Network.Win.TextPropertyEditor()
        CO2UnitProperty = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        NumericPropertyEditor1 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor()
        uTabOccupancyProps = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        ogbOccupancyAlarms = New Braretix.Network.Win.ObjectGroupBox()
        OccupancyBinaryValueAlarmConfigurator = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BinaryValueAlarmConfigurator()
        ogbOccupancyProps = New Braretix.Network.Win.ObjectGroupBox()
        TextPropertyEditor4 = New Braretix.Network.Win.TextPropertyEditor()
        NumericPropertyEditor7 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor9 = New Braretix.Network.Win.NumericPropertyEditor()
        TextPropertyEditor6 = New Braretix.Network.Win.TextPropertyEditor()
        NumericPropertyEditor6 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor4 = New Braretix.Network.Win.NumericPropertyEditor()
        NumericPropertyEditor5 = New Braretix.Network.Win.NumericPropertyEditor()
        UltraPopupControlContainer1 = New Infragistics.Win.Misc.UltraPopupControlContainer(components)
        utwMenu = New Infragistics.Win.UltraWinTree.UltraTree()
        imglstNodes = New System.Windows.Forms.ImageList(components)
        _SmartVueSceneConfigurator_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(components)
        _SmartVueSceneConfigurator_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        _SmartVueSceneConfigurator_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        _SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        SplitContainer1 = New System.Windows.Forms.SplitContainer()
        SplitContainer2 = New System.Windows.Forms.SplitContainer()
        utabMain = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        imglstFanSpeed = New System.Windows.Forms.ImageList(components)
        imglstGreenLevel = New System.Windows.Forms.ImageList(components)
        imglstHvac = New System.Windows.Forms.ImageList(components)
        imglstOccupancy = New System.Windows.Forms.ImageList(components)
        imglstTemp = New System.Windows.Forms.ImageList(components)
        imglstUnits = New System.Windows.Forms.ImageList(components)
        imglstSmartOthers = New System.Windows.Forms.ImageList(components)
        BacnetUnitPropertyEditor2 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        utabDisplayOrEdit.SuspendLayout()
        FlowLayoutPanel.SuspendLayout()
        pnlLimits.SuspendLayout()
        utabPasswordValidation.SuspendLayout()
        CType(NumericPropertyEditor14, System.ComponentModel.ISupportInitialize).BeginInit()
        utabChangeRegister.SuspendLayout()
        CType(NumericPropertyEditor13, System.ComponentModel.ISupportInitialize).BeginInit()
        utabShowHardwareInfo.SuspendLayout()
        utabSelectStringEnum.SuspendLayout()
        utabSelectValueEnum.SuspendLayout()
        ObjectFlowLayoutPanel1.SuspendLayout()
        opnlStringValueFilter.SuspendLayout()
        utabSelectGroupEnum.SuspendLayout()
        utabEditDateTime.SuspendLayout()
        utabpScene.SuspendLayout()
        ogbIconsSelection.SuspendLayout()
        ogbSceneParameters.SuspendLayout()
        CType(utabFunction, System.ComponentModel.ISupportInitialize).BeginInit()
        utabFunction.SuspendLayout()
        utabpSubMenu.SuspendLayout()
        ogbSceneMenu.SuspendLayout()
        utabValueRegister.SuspendLayout()
        ogbValueRegister.SuspendLayout()
        CType(npeValueRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(npeDefault, System.ComponentModel.ISupportInitialize).BeginInit()
        utabEnumerations.SuspendLayout()
        ogbEnumeration.SuspendLayout()
        CType(npeStartBase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvEnumMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        utabCompilationErrors.SuspendLayout()
        gbErrorList.SuspendLayout()
        CType(dgvCompilationErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        utabConditions.SuspendLayout()
        ogbConditions.SuspendLayout()
        utabEnumRegister.SuspendLayout()
        ogbEnumRegister.SuspendLayout()
        FlowLayoutPanel1.SuspendLayout()
        CType(npeEnumRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(npeIconStartBase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvIconMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        utabDelayRegister.SuspendLayout()
        ogbDelayRegister.SuspendLayout()
        CType(npeDelayRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor16, System.ComponentModel.ISupportInitialize).BeginInit()
        utabValidityRegister.SuspendLayout()
        ogbValidityRegister.SuspendLayout()
        CType(npeValidityRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
        utabModuleOptions.SuspendLayout()
        ogbModuleOptions.SuspendLayout()
        CType(npeModuleMacAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        utabGeneralOptions.SuspendLayout()
        ogbGeneralOptions.SuspendLayout()
        utabAllRegisters.SuspendLayout()
        gbAllRegisters.SuspendLayout()
        CType(dgvAllRegisters, System.ComponentModel.ISupportInitialize).BeginInit()
        utabAllConditions.SuspendLayout()
        gbAllConditions.SuspendLayout()
        CType(dgvAllConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        utabAllEnumerations.SuspendLayout()
        gbAllEnumerations.SuspendLayout()
        CType(dgvAllEnumerations, System.ComponentModel.ISupportInitialize).BeginInit()
        utabAllScenes.SuspendLayout()
        gbAllScenes.SuspendLayout()
        CType(dgvAllScenes, System.ComponentModel.ISupportInitialize).BeginInit()
        uTabSpaceTempProps.SuspendLayout()
        ogbSpaceTempAlarms.SuspendLayout()
        ogbSpaceTempProps.SuspendLayout()
        CType(NumericPropertyEditor10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor12, System.ComponentModel.ISupportInitialize).BeginInit()
        uTabHumidityProps.SuspendLayout()
        ogbHumidityAlarms.SuspendLayout()
        ogbHumidityProps.SuspendLayout()
        CType(NumericPropertyEditor15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor18, System.ComponentModel.ISupportInitialize).BeginInit()
        uTabCO2Props.SuspendLayout()
        ogbCO2Alarms.SuspendLayout()
        ogbCO2Props.SuspendLayout()
        CType(NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        uTabOccupancyProps.SuspendLayout()
        ogbOccupancyAlarms.SuspendLayout()
        ogbOccupancyProps.SuspendLayout()
        CType(NumericPropertyEditor7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(utwMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer1.Panel1.SuspendLayout()
        SplitContainer1.SuspendLayout()
        CType(SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer2.Panel1.SuspendLayout()
        SplitContainer2.Panel2.SuspendLayout()
        SplitContainer2.SuspendLayout()
        CType(utabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        utabMain.SuspendLayout()
        SuspendLayout()
        '
        'utabDisplayOrEdit
        '
        utabDisplayOrEdit.Controls.Add(Me.lblAllowNull)
        utabDisplayOrEdit.Controls.Add(Me.bpeAllowNull)
        utabDisplayOrEdit.Controls.Add(Me.epeTextSection)
        utabDisplayOrEdit.Controls.Add(Me.lblEditRealTime)
        utabDisplayOrEdit.Controls.Add(Me.bpeEditRealTime)
        utabDisplayOrEdit.Controls.Add(Me.FlowLayoutPanel)
        utabDisplayOrEdit.Controls.Add(Me.lblReverseCondition)
        utabDisplayOrEdit.Controls.Add(Me.bpeReverse)
        utabDisplayOrEdit.Controls.Add(Me.tpeSceneText)
        utabDisplayOrEdit.Controls.Add(Me.Label2)
        utabDisplayOrEdit.Controls.Add(Me.lblBlinkTextSection)
        utabDisplayOrEdit.Controls.Add(Me.bpeBlinkValue)
        utabDisplayOrEdit.Controls.Add(Me.bpeBlinkText)
        utabDisplayOrEdit.Controls.Add(Me.epeConditions)
        utabDisplayOrEdit.Controls.Add(Me.epeSceneRegisters)
        utabDisplayOrEdit.Controls.Add(Me.tpeSceneRegisters)
        utabDisplayOrEdit.Location = New System.Drawing.Point(0, 0)
        utabDisplayOrEdit.Name = "utabDisplayOrEdit"
        utabDisplayOrEdit.Size = New System.Drawing.Size(516, 239)
        '
        'lblAllowNull
        '
        lblAllowNull.AutoSize = True
        lblAllowNull.Location = New System.Drawing.Point(459, 59)
        lblAllowNull.Name = "lblAllowNull"
        lblAllowNull.Size = New System.Drawing.Size(51, 13)
        lblAllowNull.TabIndex = 68
        lblAllowNull.Text = "Allow null"
        '
        'bpeAllowNull
        '
        bpeAllowNull.AutoResizePropertyNameInContainer = True
        bpeAllowNull.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        bpeAllowNull.BitMask = 0
        bpeAllowNull.EditionBackColor = System.Drawing.Color.Empty
        bpeAllowNull.EditionForeColor = System.Drawing.Color.Empty
        bpeAllowNull.Location = New System.Drawing.Point(444, 53)
        bpeAllowNull.Name = "bpeAllowNull"
        bpeAllowNull.ObjectQuery = "AllowNullValue"
        bpeAllowNull.PropertyNameVisible = False
        bpeAllowNull.Size = New System.Drawing.Size(19, 25)
        bpeAllowNull.TabIndex = 67
        '
        'epeTextSection
        '
        epeTextSection.AutoResizePropertyNameInContainer = True
        epeTextSection.AutoSizeEditingControl = False
        epeTextSection.AutoSizePropertyName = False
        epeTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        epeTextSection.DesignEditingControlsLeftOffset = 88
        epeTextSection.EditingControlWidth = 175
        epeTextSection.EditionBackColor = System.Drawing.Color.Empty
        epeTextSection.EditionForeColor = System.Drawing.Color.Empty
        epeTextSection.Location = New System.Drawing.Point(0, 0)
        epeTextSection.Name = "epeTextSection"
        epeTextSection.ObjectQuery = "TextSectionData"
        epeTextSection.PropertyName = "Text section:"
        epeTextSection.Size = New System.Drawing.Size(280, 25)
        epeTextSection.TabIndex = 64
        '
        'lblEditRealTime
        '
        lblEditRealTime.AutoSize = True
        lblEditRealTime.Location = New System.Drawing.Point(374, 59)
        lblEditRealTime.Name = "lblEditRealTime"
        lblEditRealTime.Size = New System.Drawing.Size(67, 13)
        lblEditRealTime.TabIndex = 63
        lblEditRealTime.Text = "Edit real time"
        '
        'bpeEditRealTime
        '
        bpeEditRealTime.AutoResizePropertyNameInContainer = True
        bpeEditRealTime.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        bpeEditRealTime.BitMask = 0
        bpeEditRealTime.EditionBackColor = System.Drawing.Color.Empty
        bpeEditRealTime.EditionForeColor = System.Drawing.Color.Empty
        bpeEditRealTime.Location = New System.Drawing.Point(358, 53)
        bpeEditRealTime.Name = "bpeEditRealTime"
        bpeEditRealTime.ObjectQuery = "EditRealTime"
        bpeEditRealTime.PropertyNameVisible = False
        bpeEditRealTime.Size = New System.Drawing.Size(19, 25)
        bpeEditRealTime.TabIndex = 62
        '
        'FlowLayoutPanel
        '
        FlowLayoutPanel.Controls.Add(Me.epeEditedSceneRegisters)
        FlowLayoutPanel.Controls.Add(Me.pnlLimits)
        FlowLayoutPanel.Controls.Add(Me.epeDecimals)
        FlowLayoutPanel.Controls.Add(Me.epeIncrement)
        FlowLayoutPanel.Controls.Add(Me.EnumPropertyEditor4)
        FlowLayoutPanel.Location = New System.Drawing.Point(0, 106)
        FlowLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        FlowLayoutPanel.Name = "FlowLayoutPanel"
        FlowLayoutPanel.Size = New System.Drawing.Size(393, 133)
        FlowLayoutPanel.TabIndex = 61
        '
        'epeEditedSceneRegisters
        '
        epeEditedSceneRegisters.AutoResizePropertyNameInContainer = True
        epeEditedSceneRegisters.AutoSizeEditingControl = False
        epeEditedSceneRegisters.AutoSizePropertyName = False
        epeEditedSceneRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        epeEditedSceneRegisters.DesignEditingControlsLeftOffset = 88
        epeEditedSceneRegisters.EditingControlWidth = 175
        epeEditedSceneRegisters.EditionBackColor = System.Drawing.Color.Empty
        epeEditedSceneRegisters.EditionForeColor = System.Drawing.Color.Empty
        epeEditedSceneRegisters.Location = New System.Drawing.Point(0, 0)
        epeEditedSceneRegisters.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        epeEditedSceneRegisters.Name = "epeEditedSceneRegisters"
        epeEditedSceneRegisters.ObjectQuery = "EditedSceneValue"
        epeEditedSceneRegisters.PropertyName = "Edited value:"
        epeEditedSceneRegisters.Size = New System.Drawing.Size(279, 25)
        epeEditedSceneRegisters.TabIndex = 60
        '
        'pnlLimits
        '
        pnlLimits.Controls.Add(Me.btnConfigLimits)
        pnlLimits.Controls.Add(Me.tpeSceneLimit)
        pnlLimits.Location = New System.Drawing.Point(0, 27)
        pnlLimits.Margin = New System.Windows.Forms.Padding(0)
        pnlLimits.Name = "pnlLimits"
        pnlLimits.Size = New System.Drawing.Size(355, 26)
        pnlLimits.TabIndex = 65
        '
        'btnConfigLimits
        '
        btnConfigLimits.Location = New System.Drawing.Point(240, 1)
        btnConfigLimits.Name = "btnConfigLimits"
        btnConfigLimits.Size = New System.Drawing.Size(24, 22)
        btnConfigLimits.TabIndex = 65
        btnConfigLimits.Text = "..."
        btnConfigLimits.UseVisualStyleBackColor = True
        '
        'tpeSceneLimit
        '
        tpeSceneLimit.AutoResizePropertyNameInContainer = True
        tpeSceneLimit.AutoSizePropertyName = False
        tpeSceneLimit.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        tpeSceneLimit.DesignEditingControlsLeftOffset = 88
        tpeSceneLimit.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Label
        tpeSceneLimit.EditingControlWidth = 148
        tpeSceneLimit.EditionBackColor = System.Drawing.Color.Empty
        tpeSceneLimit.EditionForeColor = System.Drawing.Color.Empty
        tpeSceneLimit.Location = New System.Drawing.Point(0, 0)
        tpeSceneLimit.Margin = New System.Windows.Forms.Padding(0)
        tpeSceneLimit.MaxLength = 32767
        tpeSceneLimit.Name = "tpeSceneLimit"
        tpeSceneLimit.ObjectQuery = "TextLimits"
        tpeSceneLimit.PropertyName = "Value limits:"
        tpeSceneLimit.Size = New System.Drawing.Size(265, 25)
        tpeSceneLimit.TabIndex = 64
        '
        'epeDecimals
        '
        epeDecimals.AutoResizePropertyNameInContainer = True
        epeDecimals.AutoSizeEditingControl = False
        epeDecimals.AutoSizePropertyName = False
        epeDecimals.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        CustomEnumItem1.AssociatedImage = Nothing
        CustomEnumItem1.CustomName = "Auto"
        CustomEnumItem1.MemberName = "Auto"
        CustomEnumItem1.NumericValue = 7.0R
        CustomEnumItem2.AssociatedImage = Nothing
        CustomEnumItem2.CustomName = "0"
        CustomEnumItem2.MemberName = "0"
        CustomEnumItem2.NumericValue = 0.0R
        CustomEnumItem3.AssociatedImage = Nothing
        CustomEnumItem3.CustomName = "1"
        CustomEnumItem3.MemberName = "1"
        CustomEnumItem3.NumericValue = 1.0R
        CustomEnumItem4.AssociatedImage = Nothing
        CustomEnumItem4.CustomName = "2"
        CustomEnumItem4.MemberName = "2"
        CustomEnumItem4.NumericValue = 2.0R
        CustomEnumItem5.AssociatedImage = Nothing
        CustomEnumItem5.CustomName = "3"
        CustomEnumItem5.MemberName = "3"
        CustomEnumItem5.NumericValue = 3.0R
        CustomEnumItem6.AssociatedImage = Nothing
        CustomEnumItem6.CustomName = "4"
        CustomEnumItem6.MemberName = "4"
        CustomEnumItem6.NumericValue = 4.0R
        epeDecimals.CustomEnumItems.Add(CustomEnumItem1)
        epeDecimals.CustomEnumItems.Add(CustomEnumItem2)
        epeDecimals.CustomEnumItems.Add(CustomEnumItem3)
        epeDecimals.CustomEnumItems.Add(CustomEnumItem4)
        epeDecimals.CustomEnumItems.Add(CustomEnumItem5)
        epeDecimals.CustomEnumItems.Add(CustomEnumItem6)
        epeDecimals.DesignEditingControlsLeftOffset = 88
        epeDecimals.EditingControlWidth = 85
        epeDecimals.EditionBackColor = System.Drawing.Color.Empty
        epeDecimals.EditionForeColor = System.Drawing.Color.Empty
        epeDecimals.Location = New System.Drawing.Point(0, 53)
        epeDecimals.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        epeDecimals.Name = "epeDecimals"
        epeDecimals.ObjectQuery = "Precision"
        epeDecimals.PropertyName = "Decimals:"
        epeDecimals.Size = New System.Drawing.Size(229, 25)
        epeDecimals.TabIndex = 45
        '
        'epeIncrement
        '
        epeIncrement.AutoResizePropertyNameInContainer = True
        epeIncrement.AutoSizeEditingControl = False
        epeIncrement.AutoSizePropertyName = False
        epeIncrement.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        epeIncrement.DesignEditingControlsLeftOffset = 88
        epeIncrement.EditingControlWidth = 85
        epeIncrement.EditionBackColor = System.Drawing.Color.Empty
        epeIncrement.EditionForeColor = System.Drawing.Color.Empty
        epeIncrement.Location = New System.Drawing.Point(0, 80)
        epeIncrement.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        epeIncrement.Name = "epeIncrement"
        epeIncrement.ObjectQuery = "Increment"
        epeIncrement.PropertyName = "Increment:"
        epeIncrement.Size = New System.Drawing.Size(229, 25)
        epeIncrement.TabIndex = 66
        '
        'EnumPropertyEditor4
        '
        EnumPropertyEditor4.AutoResizePropertyNameInContainer = True
        EnumPropertyEditor4.AutoSizePropertyName = False
        EnumPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        CustomEnumItem7.AssociatedImage = Nothing
        CustomEnumItem7.CustomName = "No Timeout"
        CustomEnumItem7.MemberName = "No Timeout"
        CustomEnumItem7.NumericValue = 0.0R
        CustomEnumItem8.AssociatedImage = Nothing
        CustomEnumItem8.CustomName = "3 seconds"
        CustomEnumItem8.MemberName = "3 seconds"
        CustomEnumItem8.NumericValue = 3.0R
        CustomEnumItem9.AssociatedImage = Nothing
        CustomEnumItem9.CustomName = "5 seconds"
        CustomEnumItem9.MemberName = "5 seconds"
        CustomEnumItem9.NumericValue = 5.0R
        CustomEnumItem10.AssociatedImage = Nothing
        CustomEnumItem10.CustomName = "10 seconds"
        CustomEnumItem10.MemberName = "10 seconds"
        CustomEnumItem10.NumericValue = 10.0R
        CustomEnumItem11.AssociatedImage = Nothing
        CustomEnumItem11.CustomName = "15 seconds"
        CustomEnumItem11.MemberName = "15 seconds"
        CustomEnumItem11.NumericValue = 15.0R
        CustomEnumItem12.AssociatedImage = Nothing
        CustomEnumItem12.CustomName = "20 seconds"
        CustomEnumItem12.MemberName = "20 seconds"
        CustomEnumItem12.NumericValue = 20.0R
        CustomEnumItem13.AssociatedImage = Nothing
        CustomEnumItem13.CustomName = "25 seconds"
        CustomEnumItem13.MemberName = "25 seconds"
        CustomEnumItem13.NumericValue = 25.0R
        CustomEnumItem14.AssociatedImage = Nothing
        CustomEnumItem14.CustomName = "30 seconds"
        CustomEnumItem14.MemberName = "30 seconds"
        CustomEnumItem14.NumericValue = 30.0R
        CustomEnumItem15.AssociatedImage = Nothing
        CustomEnumItem15.CustomName = "35 seconds"
        CustomEnumItem15.MemberName = "35 seconds"
        CustomEnumItem15.NumericValue = 35.0R
        CustomEnumItem16.AssociatedImage = Nothing
        CustomEnumItem16.CustomName = "40 seconds"
        CustomEnumItem16.MemberName = "40 seconds"
        CustomEnumItem16.NumericValue = 40.0R
        CustomEnumItem17.AssociatedImage = Nothing
        CustomEnumItem17.CustomName = "45 seconds"
        CustomEnumItem17.MemberName = "45 seconds"
        CustomEnumItem17.NumericValue = 45.0R
        CustomEnumItem18.AssociatedImage = Nothing
        CustomEnumItem18.CustomName = "50 seconds"
        CustomEnumItem18.MemberName = "50 seconds"
        CustomEnumItem18.NumericValue = 50.0R
        CustomEnumItem19.AssociatedImage = Nothing
        CustomEnumItem19.CustomName = "55 seconds"
        CustomEnumItem19.MemberName = "55 seconds"
        CustomEnumItem19.NumericValue = 55.0R
        CustomEnumItem20.AssociatedImage = Nothing
        CustomEnumItem20.CustomName = "60 seconds"
        CustomEnumItem20.MemberName = "60 seconds"
        CustomEnumItem20.NumericValue = 60.0R
        CustomEnumItem21.AssociatedImage = Nothing
        CustomEnumItem21.CustomName = "3 minutes"
        CustomEnumItem21.MemberName = "3 minutes"
        CustomEnumItem21.NumericValue = 180.0R
        CustomEnumItem22.AssociatedImage = Nothing
        CustomEnumItem22.CustomName = "5 minutes"
        CustomEnumItem22.MemberName = "5 minutes"
        CustomEnumItem22.NumericValue = 300.0R
        CustomEnumItem23.AssociatedImage = Nothing
        CustomEnumItem23.CustomName = "10 minutes"
        CustomEnumItem23.MemberName = "10 minutes"
        CustomEnumItem23.NumericValue = 600.0R
        CustomEnumItem24.AssociatedImage = Nothing
        CustomEnumItem24.CustomName = "15 minutes"
        CustomEnumItem24.MemberName = "15 minutes"
        CustomEnumItem24.NumericValue = 900.0R
        CustomEnumItem25.AssociatedImage = Nothing
        CustomEnumItem25.CustomName = "20 minutes"
        CustomEnumItem25.MemberName = "20 minutes"
        CustomEnumItem25.NumericValue = 1200.0R
        CustomEnumItem26.AssociatedImage = Nothing
        CustomEnumItem26.CustomName = "25 minutes"
        CustomEnumItem26.MemberName = "25 minutes"
        CustomEnumItem26.NumericValue = 1500.0R
        CustomEnumItem27.AssociatedImage = Nothing
        CustomEnumItem27.CustomName = "30 minutes"
        CustomEnumItem27.MemberName = "30 minutes"
        CustomEnumItem27.NumericValue = 1800.0R
        CustomEnumItem28.AssociatedImage = Nothing
        CustomEnumItem28.CustomName = "35 minutes"
        CustomEnumItem28.MemberName = "35 minutes"
        CustomEnumItem28.NumericValue = 2100.0R
        CustomEnumItem29.AssociatedImage = Nothing
        CustomEnumItem29.CustomName = "40 minutes"
        CustomEnumItem29.MemberName = "40 minutes"
        CustomEnumItem29.NumericValue = 2400.0R
        CustomEnumItem30.AssociatedImage = Nothing
        CustomEnumItem30.CustomName = "45 minutes"
        CustomEnumItem30.MemberName = "45 minutes"
        CustomEnumItem30.NumericValue = 2700.0R
        CustomEnumItem31.AssociatedImage = Nothing
        CustomEnumItem31.CustomName = "50 minutes"
        CustomEnumItem31.MemberName = "50 minutes"
        CustomEnumItem31.NumericValue = 3000.0R
        CustomEnumItem32.AssociatedImage = Nothing
        CustomEnumItem32.CustomName = "55 minutes"
        CustomEnumItem32.MemberName = "55 minutes"
        CustomEnumItem32.NumericValue = 3300.0R
        CustomEnumItem33.AssociatedImage = Nothing
        CustomEnumItem33.CustomName = "60 minutes"
        CustomEnumItem33.MemberName = "60 minutes"
        CustomEnumItem33.NumericValue = 3600.0R
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem7)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem8)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem9)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem10)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem11)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem12)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem13)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem14)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem15)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem16)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem17)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem18)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem19)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem20)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem21)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem22)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem23)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem24)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem25)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem26)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem27)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem28)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem29)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem30)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem31)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem32)
        EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem33)
        EnumPropertyEditor4.DesignEditingControlsLeftOffset = 88
        EnumPropertyEditor4.EditingControlWidth = 85
        EnumPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
        EnumPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
        EnumPropertyEditor4.Location = New System.Drawing.Point(0, 107)
        EnumPropertyEditor4.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        EnumPropertyEditor4.Name = "EnumPropertyEditor4"
        EnumPropertyEditor4.ObjectQuery = "Timeout"
        EnumPropertyEditor4.PropertyName = "Timeout:"
        EnumPropertyEditor4.Size = New System.Drawing.Size(229, 25)
        EnumPropertyEditor4.TabIndex = 63
        '
        'lblReverseCondition
        '
        lblReverseCondition.AutoSize = True
        lblReverseCondition.Location = New System.Drawing.Point(296, 85)
        lblReverseCondition.Name = "lblReverseCondition"
        lblReverseCondition.Size = New System.Drawing.Size(93, 13)
        lblReverseCondition.TabIndex = 58
        lblReverseCondition.Text = "Reverse condition"
        '
        'bpeReverse
        '
        bpeReverse.AutoResizePropertyNameInContainer = True
        bpeReverse.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        bpeReverse.BitMask = 0
        bpeReverse.EditionBackColor = System.Drawing.Color.Empty
        bpeReverse.EditionForeColor = System.Drawing.Color.Empty
        bpeReverse.Location = New System.Drawing.Point(280, 79)
        bpeReverse.Name = "bpeReverse"
        bpeReverse.ObjectQuery = "ReverseCondition"
        bpeReverse.PropertyNameVisible = False
        bpeReverse.Size = New System.Drawing.Size(19, 25)
        bpeReverse.TabIndex = 57
        '
        'tpeSceneText
        '
        tpeSceneText.AllowEmptyString = True
        tpeSceneText.AutoResizePropertyNameInContainer = True
        tpeSceneText.AutoSizePropertyName = False
        tpeSceneText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        tpeSceneText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        tpeSceneText.DesignEditingControlsLeftOffset = 88
        tpeSceneText.EditingControlWidth = 175
        tpeSceneText.EditionBackColor = System.Drawing.Color.Empty
        tpeSceneText.EditionForeColor = System.Drawing.Color.Empty
        tpeSceneText.Location = New System.Drawing.Point(0, 26)
        tpeSceneText.MaxLength = 16
        tpeSceneText.Name = "tpeSceneText"
        tpeSceneText.ObjectQuery = "Text"
        tpeSceneText.PropertyName = "Text:"
        tpeSceneText.Size = New System.Drawing.Size(280, 25)
        tpeSceneText.TabIndex = 53
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(296, 59)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(59, 13)
        Label2.TabIndex = 51
        Label2.Text = "Blink value"
        '
        'lblBlinkTextSection
        '
        lblBlinkTextSection.AutoSize = True
        lblBlinkTextSection.Location = New System.Drawing.Point(296, 6)
        lblBlinkTextSection.Name = "lblBlinkTextSection"
        lblBlinkTextSection.Size = New System.Drawing.Size(87, 13)
        lblBlinkTextSection.TabIndex = 50
        lblBlinkTextSection.Text = "Blink text section"
        '
        'bpeBlinkValue
        '
        bpeBlinkValue.AutoResizePropertyNameInContainer = True
        bpeBlinkValue.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        bpeBlinkValue.BitMask = 0
        bpeBlinkValue.EditionBackColor = System.Drawing.Color.Empty
        bpeBlinkValue.EditionForeColor = System.Drawing.Color.Empty
        bpeBlinkValue.Location = New System.Drawing.Point(280, 53)
        bpeBlinkValue.Name = "bpeBlinkValue"
        bpeBlinkValue.ObjectQuery = "BlinkValue"
        bpeBlinkValue.PropertyNameVisible = False
        bpeBlinkValue.Size = New System.Drawing.Size(19, 25)
        bpeBlinkValue.TabIndex = 49
        '
        'bpeBlinkText
        '
        bpeBlinkText.AutoResizePropertyNameInContainer = True
        bpeBlinkText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.OutsideInComponent
        bpeBlinkText.BitMask = 0
        bpeBlinkText.EditionBackColor = System.Drawing.Color.Empty
        bpeBlinkText.EditionForeColor = System.Drawing.Color.Empty
        bpeBlinkText.Location = New System.Drawing.Point(280, 0)
        bpeBlinkText.Name = "bpeBlinkText"
        bpeBlinkText.ObjectQuery = "BlinkString"
        bpeBlinkText.PropertyName = "Blink"
        bpeBlinkText.PropertyNameVisible = False
        bpeBlinkText.Size = New System.Drawing.Size(19, 25)
        bpeBlinkText.TabIndex = 48
        '
        'epeConditions
        '
        epeConditions.AutoResizePropertyNameInContainer = True
        epeConditions.AutoSizeEditingControl = False
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
        InitializeComponentPart6()
        InitializeComponentPart7()
        InitializeComponentPart8()
    End Sub
End Class
End Namespace
