Namespace UIPlatforms.ShortStack
Partial Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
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
        Me.utabDisplayOrEdit = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.lblAllowNull = New System.Windows.Forms.Label()
        Me.bpeAllowNull = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lblEditRealTime = New System.Windows.Forms.Label()
        Me.bpeEditRealTime = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.FlowLayoutPanel = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.epeEditedSceneRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.pnlLimits = New Braretix.Network.Win.ObjectPanel()
        Me.btnConfigLimits = New System.Windows.Forms.Button()
        Me.tpeSceneLimit = New Braretix.Network.Win.TextPropertyEditor()
        Me.epeDecimals = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeIncrement = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor4 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lblReverseCondition = New System.Windows.Forms.Label()
        Me.bpeReverse = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.tpeSceneText = New Braretix.Network.Win.TextPropertyEditor()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblBlinkTextSection = New System.Windows.Forms.Label()
        Me.bpeBlinkValue = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.bpeBlinkText = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeSceneRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tpeSceneRegisters = New Braretix.Network.Win.TextPropertyEditor()
        Me.utabPasswordValidation = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.EnumPropertyEditor5 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epePasswordTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor4 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.NumericPropertyEditor14 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tpePasswordSceneText = New Braretix.Network.Win.TextPropertyEditor()
        Me.utabChangeRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.NumericPropertyEditor13 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeChangeRegisterValueRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor9 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeChangeRegisterConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.utabShowHardwareInfo = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeHardwareInfoConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor6 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.utabSelectStringEnum = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.btnStringFilter = New System.Windows.Forms.Button()
        Me.tpeStringAvailability = New Braretix.Network.Win.TextPropertyEditor()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor15 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.tpeStringEnumValue = New Braretix.Network.Win.TextPropertyEditor()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor5 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeStringEnumConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor7 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeSelectStringRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.utabSelectValueEnum = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.opnlStringValueFilter = New Braretix.Network.Win.ObjectPanel()
        Me.btnStringValueFilter = New System.Windows.Forms.Button()
        Me.tpeValueAvailability = New Braretix.Network.Win.TextPropertyEditor()
        Me.EnumPropertyEditor8 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor6 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeValueEnumConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeValueEnumTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lblEditRealTimeSelectValueEnum = New System.Windows.Forms.Label()
        Me.bpeEditRealTimeSelectValueEnum = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor12 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.lblBlinkTextSelectValueEnum = New System.Windows.Forms.Label()
        Me.bpeBlinkTextSelectValueEnum = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.tpeSelectValueEnumText = New Braretix.Network.Win.TextPropertyEditor()
        Me.epeSelectValueRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.utabSelectGroupEnum = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.btnIconFilter = New System.Windows.Forms.Button()
        Me.tpeIconAvailability = New Braretix.Network.Win.TextPropertyEditor()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor10 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeIconEnumConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor9 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeGroupEnumTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor8 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor7 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.tpeGroupEnumSceneText = New Braretix.Network.Win.TextPropertyEditor()
        Me.epeSelectIconRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.utabEditDateTime = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor18 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeEditDateTimeRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeEditDateTimeFormats = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor1 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.BooleanPropertyEditor17 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.epeEditDateTimeConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tpeEditDateTimeSceneText = New Braretix.Network.Win.TextPropertyEditor()
        Me.epeEditDateTimeTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor16 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.utabpScene = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbIconsSelection = New Braretix.Network.Win.ObjectGroupBox()
        Me.SmartVueIconSelection = New SmartVueIconSelection()
        Me.ogbSceneParameters = New Braretix.Network.Win.ObjectGroupBox()
        Me.utabFunction = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage2 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.utabpSubMenu = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbSceneMenu = New Braretix.Network.Win.ObjectGroupBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor14 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeMenuSceneCondition = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor10 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tpeSceneMenuText = New Braretix.Network.Win.TextPropertyEditor()
        Me.utabValueRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbValueRegister = New Braretix.Network.Win.ObjectGroupBox()
        Me.valueRegisterLonworksObject = New SmartVueLonworksObjectPropertyEditor()
        Me.epeUnit = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeDefault = New Braretix.Network.Win.NumericPropertyEditor()
        Me.utabEnumerations = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbEnumeration = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeStartBase = New Braretix.Network.Win.NumericPropertyEditor()
        Me.dgvEnumMembers = New System.Windows.Forms.DataGridView()
        Me.MemberValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MemberName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.utabCompilationErrors = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.gbErrorList = New System.Windows.Forms.GroupBox()
        Me.dgvCompilationErrors = New System.Windows.Forms.DataGridView()
        Me.Scene = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.utabConditions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbConditions = New Braretix.Network.Win.ObjectGroupBox()
        Me.Label18 = New Braretix.Win.Controls.Label()
        Me.utabEnumRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbEnumRegister = New Braretix.Network.Win.ObjectGroupBox()
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.epeEnumRegisterDefault = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeEnum = New Braretix.Network.Win.EnumPropertyEditor()
        Me.enumRegisterLonworksObject = New SmartVueLonworksObjectPropertyEditor()
        Me.epeUnitRegisterSelection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeIconStartBase = New Braretix.Network.Win.NumericPropertyEditor()
        Me.dgvIconMembers = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.utabDelayRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbDelayRegister = New Braretix.Network.Win.ObjectGroupBox()
        Me.delayRegisterLonworksObject = New SmartVueLonworksObjectPropertyEditor()
        Me.NumericPropertyEditor16 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.bpeDisplay = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.utabValidityRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbValidityRegister = New Braretix.Network.Win.ObjectGroupBox()
        Me.validityRegisterLonworksObject = New SmartVueLonworksObjectPropertyEditor()
        Me.utabModuleOptions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbModuleOptions = New Braretix.Network.Win.ObjectGroupBox()
        Me.epeSmartVueModelType = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeCovMaxSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.lblLonworksProps = New System.Windows.Forms.Label()
        Me.npeModuleMacAddress = New Braretix.Network.Win.NumericPropertyEditor()
        Me.utabGeneralOptions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbGeneralOptions = New Braretix.Network.Win.ObjectGroupBox()
        Me.EnumPropertyEditor13 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor12 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor11 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor3 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor2 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeDefaultDatetimeDisplay = New Braretix.Network.Win.EnumPropertyEditor()
        Me.utabAllRegisters = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.gbAllRegisters = New System.Windows.Forms.GroupBox()
        Me.dgvAllRegisters = New System.Windows.Forms.DataGridView()
        Me.Index = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.utabAllConditions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.gbAllConditions = New System.Windows.Forms.GroupBox()
        Me.dgvAllConditions = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.utabAllEnumerations = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.gbAllEnumerations = New System.Windows.Forms.GroupBox()
        Me.dgvAllEnumerations = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Entries = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.utabAllScenes = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.gbAllScenes = New System.Windows.Forms.GroupBox()
        Me.dgvAllScenes = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.uTabInputProps = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbInputProps = New Braretix.Network.Win.ObjectGroupBox()
        Me.tpeInputName = New Braretix.Network.Win.TextPropertyEditor()
        Me.UltraPopupControlContainer1 = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.utwMenu = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.imglstTreeNodes = New System.Windows.Forms.ImageList(Me.components)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.utabMain = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.imglstFanSpeed = New System.Windows.Forms.ImageList(Me.components)
        Me.imglstGreenLevel = New System.Windows.Forms.ImageList(Me.components)
        Me.imglstHvac = New System.Windows.Forms.ImageList(Me.components)
        Me.imglstOccupancy = New System.Windows.Forms.ImageList(Me.components)
        Me.imglstTemp = New System.Windows.Forms.ImageList(Me.components)
        Me.imglstUnits = New System.Windows.Forms.ImageList(Me.components)
        Me.imglstSmartOthers = New System.Windows.Forms.ImageList(Me.components)
        Me.utabDisplayOrEdit.SuspendLayout()
        Me.FlowLayoutPanel.SuspendLayout()
        Me.pnlLimits.SuspendLayout()
        Me.utabPasswordValidation.SuspendLayout()
        CType(Me.NumericPropertyEditor14, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabChangeRegister.SuspendLayout()
        CType(Me.NumericPropertyEditor13, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabShowHardwareInfo.SuspendLayout()
        Me.utabSelectStringEnum.SuspendLayout()
        Me.utabSelectValueEnum.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        Me.opnlStringValueFilter.SuspendLayout()
        Me.utabSelectGroupEnum.SuspendLayout()
        Me.utabEditDateTime.SuspendLayout()
        Me.utabpScene.SuspendLayout()
        Me.ogbIconsSelection.SuspendLayout()
        Me.ogbSceneParameters.SuspendLayout()
        CType(Me.utabFunction, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabFunction.SuspendLayout()
        Me.utabpSubMenu.SuspendLayout()
        Me.ogbSceneMenu.SuspendLayout()
        Me.utabValueRegister.SuspendLayout()
        Me.ogbValueRegister.SuspendLayout()
        CType(Me.npeDefault, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabEnumerations.SuspendLayout()
        Me.ogbEnumeration.SuspendLayout()
        CType(Me.npeStartBase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvEnumMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabCompilationErrors.SuspendLayout()
        Me.gbErrorList.SuspendLayout()
        CType(Me.dgvCompilationErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabConditions.SuspendLayout()
        Me.ogbConditions.SuspendLayout()
        Me.utabEnumRegister.SuspendLayout()
        Me.ogbEnumRegister.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.npeIconStartBase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvIconMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabDelayRegister.SuspendLayout()
        Me.ogbDelayRegister.SuspendLayout()
        CType(Me.NumericPropertyEditor16, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabValidityRegister.SuspendLayout()
        Me.ogbValidityRegister.SuspendLayout()
        Me.utabModuleOptions.SuspendLayout()
        Me.ogbModuleOptions.SuspendLayout()
        CType(Me.npeCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCovMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeModuleMacAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabGeneralOptions.SuspendLayout()
        Me.ogbGeneralOptions.SuspendLayout()
        Me.utabAllRegisters.SuspendLayout()
        Me.gbAllRegisters.SuspendLayout()
        CType(Me.dgvAllRegisters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabAllConditions.SuspendLayout()
        Me.gbAllConditions.SuspendLayout()
        CType(Me.dgvAllConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabAllEnumerations.SuspendLayout()
        Me.gbAllEnumerations.SuspendLayout()
        CType(Me.dgvAllEnumerations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabAllScenes.SuspendLayout()
        Me.gbAllScenes.SuspendLayout()
        CType(Me.dgvAllScenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uTabInputProps.SuspendLayout()
        Me.ogbInputProps.SuspendLayout()
        CType(Me.utwMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.utabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'utabDisplayOrEdit
        '
        Me.utabDisplayOrEdit.Controls.Add(Me.lblAllowNull)
        Me.utabDisplayOrEdit.Controls.Add(Me.bpeAllowNull)
        Me.utabDisplayOrEdit.Controls.Add(Me.epeTextSection)
        Me.utabDisplayOrEdit.Controls.Add(Me.lblEditRealTime)
        Me.utabDisplayOrEdit.Controls.Add(Me.bpeEditRealTime)
        Me.utabDisplayOrEdit.Controls.Add(Me.FlowLayoutPanel)
        Me.utabDisplayOrEdit.Controls.Add(Me.lblReverseCondition)
        Me.utabDisplayOrEdit.Controls.Add(Me.bpeReverse)
        Me.utabDisplayOrEdit.Controls.Add(Me.tpeSceneText)
        Me.utabDisplayOrEdit.Controls.Add(Me.Label2)
        Me.utabDisplayOrEdit.Controls.Add(Me.lblBlinkTextSection)
        Me.utabDisplayOrEdit.Controls.Add(Me.bpeBlinkValue)
        Me.utabDisplayOrEdit.Controls.Add(Me.bpeBlinkText)
        Me.utabDisplayOrEdit.Controls.Add(Me.epeConditions)
        Me.utabDisplayOrEdit.Controls.Add(Me.epeSceneRegisters)
        Me.utabDisplayOrEdit.Controls.Add(Me.tpeSceneRegisters)
        Me.utabDisplayOrEdit.Location = New System.Drawing.Point(0, 0)
        Me.utabDisplayOrEdit.Name = "utabDisplayOrEdit"
        Me.utabDisplayOrEdit.Size = New System.Drawing.Size(508, 239)
        '
        'lblAllowNull
        '
        Me.lblAllowNull.AutoSize = True
        Me.lblAllowNull.Location = New System.Drawing.Point(459, 59)
        Me.lblAllowNull.Name = "lblAllowNull"
        Me.lblAllowNull.Size = New System.Drawing.Size(51, 13)
        Me.lblAllowNull.TabIndex = 70
        Me.lblAllowNull.Text = "Allow null"
        '
        'bpeAllowNull
        '
        Me.bpeAllowNull.AutoResizePropertyNameInContainer = True
        Me.bpeAllowNull.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.bpeAllowNull.BitMask = CType(0, Long)
        Me.bpeAllowNull.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeAllowNull.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeAllowNull.Location = New System.Drawing.Point(444, 53)
        Me.bpeAllowNull.Name = "bpeAllowNull"
        Me.bpeAllowNull.ObjectQuery = "AllowNullValue"
        Me.bpeAllowNull.PropertyNameVisible = False
        Me.bpeAllowNull.Size = New System.Drawing.Size(19, 25)
        Me.bpeAllowNull.TabIndex = 69
        '
        'epeTextSection
        '
        Me.epeTextSection.AutoResizePropertyNameInContainer = True
        Me.epeTextSection.AutoSizeEditingControl = False
        Me.epeTextSection.AutoSizePropertyName = False
        Me.epeTextSection.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.epeTextSection.DesignEditingControlsLeftOffset = 88
        Me.epeTextSection.EditingControlWidth = 175
        Me.epeTextSection.EditionBackColor = System.Drawing.Color.Empty
        Me.epeTextSection.EditionForeColor = System.Drawing.Color.Empty
        Me.epeTextSection.Location = New System.Drawing.Point(0, 0)
        Me.epeTextSection.Name = "epeTextSection"
        Me.epeTextSection.ObjectQuery = "TextSectionData"
        Me.epeTextSection.PropertyName = "Text section:"
        Me.epeTextSection.Size = New System.Drawing.Size(280, 25)
        Me.epeTextSection.TabIndex = 64
        '
        'lblEditRealTime
        '
        Me.lblEditRealTime.AutoSize = True
        Me.lblEditRealTime.Location = New System.Drawing.Point(375, 59)
        Me.lblEditRealTime.Name = "lblEditRealTime"
        Me.lblEditRealTime.Size = New System.Drawing.Size(67, 13)
        Me.lblEditRealTime.TabIndex = 63
        Me.lblEditRealTime.Text = "Edit real time"
        '
        'bpeEditRealTime
        '
        Me.bpeEditRealTime.AutoResizePropertyNameInContainer = True
        Me.bpeEditRealTime.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.bpeEditRealTime.BitMask = CType(0, Long)
        Me.bpeEditRealTime.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeEditRealTime.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeEditRealTime.Location = New System.Drawing.Point(360, 53)
        Me.bpeEditRealTime.Name = "bpeEditRealTime"
        Me.bpeEditRealTime.ObjectQuery = "EditRealTime"
        Me.bpeEditRealTime.PropertyNameVisible = False
        Me.bpeEditRealTime.Size = New System.Drawing.Size(19, 25)
        Me.bpeEditRealTime.TabIndex = 62
        '
        'FlowLayoutPanel
        '
        Me.FlowLayoutPanel.Controls.Add(Me.epeEditedSceneRegisters)
        Me.FlowLayoutPanel.Controls.Add(Me.pnlLimits)
        Me.FlowLayoutPanel.Controls.Add(Me.epeDecimals)
        Me.FlowLayoutPanel.Controls.Add(Me.epeIncrement)
        Me.FlowLayoutPanel.Controls.Add(Me.EnumPropertyEditor4)
        Me.FlowLayoutPanel.Location = New System.Drawing.Point(0, 106)
        Me.FlowLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel.Name = "FlowLayoutPanel"
        Me.FlowLayoutPanel.Size = New System.Drawing.Size(393, 133)
        Me.FlowLayoutPanel.TabIndex = 61
        '
        'epeEditedSceneRegisters
        '
        Me.epeEditedSceneRegisters.AutoResizePropertyNameInContainer = True
        Me.epeEditedSceneRegisters.AutoSizeEditingControl = False
        Me.epeEditedSceneRegisters.AutoSizePropertyName = False
        Me.epeEditedSceneRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.epeEditedSceneRegisters.DesignEditingControlsLeftOffset = 88
        Me.epeEditedSceneRegisters.EditingControlWidth = 175
        Me.epeEditedSceneRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeEditedSceneRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeEditedSceneRegisters.Location = New System.Drawing.Point(0, 0)
        Me.epeEditedSceneRegisters.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.epeEditedSceneRegisters.Name = "epeEditedSceneRegisters"
        Me.epeEditedSceneRegisters.ObjectQuery = "EditedSceneValue"
        Me.epeEditedSceneRegisters.PropertyName = "Edited value:"
        Me.epeEditedSceneRegisters.Size = New System.Drawing.Size(279, 25)
        Me.epeEditedSceneRegisters.TabIndex = 60
        '
        'pnlLimits
        '
        Me.pnlLimits.Controls.Add(Me.btnConfigLimits)
        Me.pnlLimits.Controls.Add(Me.tpeSceneLimit)
        Me.pnlLimits.Location = New System.Drawing.Point(0, 27)
        Me.pnlLimits.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlLimits.Name = "pnlLimits"
        Me.pnlLimits.Size = New System.Drawing.Size(355, 26)
        Me.pnlLimits.TabIndex = 65
        '
        'btnConfigLimits
        '
        Me.btnConfigLimits.Location = New System.Drawing.Point(240, 1)
        Me.btnConfigLimits.Name = "btnConfigLimits"
        Me.btnConfigLimits.Size = New System.Drawing.Size(24, 22)
        Me.btnConfigLimits.TabIndex = 65
        Me.btnConfigLimits.Text = "..."
        Me.btnConfigLimits.UseVisualStyleBackColor = True
        '
        'tpeSceneLimit
        '
        Me.tpeSceneLimit.AutoResizePropertyNameInContainer = True
        Me.tpeSceneLimit.AutoSizePropertyName = False
        Me.tpeSceneLimit.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.tpeSceneLimit.DesignEditingControlsLeftOffset = 88
        Me.tpeSceneLimit.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Label
        Me.tpeSceneLimit.EditingControlWidth = 148
        Me.tpeSceneLimit.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeSceneLimit.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeSceneLimit.Location = New System.Drawing.Point(0, 0)
        Me.tpeSceneLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.tpeSceneLimit.MaxLength = 32767
        Me.tpeSceneLimit.Name = "tpeSceneLimit"
        Me.tpeSceneLimit.ObjectQuery = "TextLimits"
        Me.tpeSceneLimit.PropertyName = "Value limits:"
        Me.tpeSceneLimit.Size = New System.Drawing.Size(265, 25)
        Me.tpeSceneLimit.TabIndex = 64
        '
        'epeDecimals
        '
        Me.epeDecimals.AutoResizePropertyNameInContainer = True
        Me.epeDecimals.AutoSizeEditingControl = False
        Me.epeDecimals.AutoSizePropertyName = False
        Me.epeDecimals.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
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
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem1)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem2)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem3)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem4)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem5)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem6)
        Me.epeDecimals.DesignEditingControlsLeftOffset = 88
        Me.epeDecimals.EditingControlWidth = 85
        Me.epeDecimals.EditionBackColor = System.Drawing.Color.Empty
        Me.epeDecimals.EditionForeColor = System.Drawing.Color.Empty
        Me.epeDecimals.Location = New System.Drawing.Point(0, 53)
        Me.epeDecimals.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.epeDecimals.Name = "epeDecimals"
        Me.epeDecimals.ObjectQuery = "Precision"
        Me.epeDecimals.PropertyName = "Decimals:"
        Me.epeDecimals.Size = New System.Drawing.Size(229, 25)
        Me.epeDecimals.TabIndex = 45
        '
        'epeIncrement
        '
        Me.epeIncrement.AutoResizePropertyNameInContainer = True
        Me.epeIncrement.AutoSizeEditingControl = False
        Me.epeIncrement.AutoSizePropertyName = False
        Me.epeIncrement.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.epeIncrement.DesignEditingControlsLeftOffset = 88
        Me.epeIncrement.EditingControlWidth = 85
        Me.epeIncrement.EditionBackColor = System.Drawing.Color.Empty
        Me.epeIncrement.EditionForeColor = System.Drawing.Color.Empty
        Me.epeIncrement.Location = New System.Drawing.Point(0, 80)
        Me.epeIncrement.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.epeIncrement.Name = "epeIncrement"
        Me.epeIncrement.ObjectQuery = "Increment"
        Me.epeIncrement.PropertyName = "Increment:"
        Me.epeIncrement.Size = New System.Drawing.Size(229, 25)
        Me.epeIncrement.TabIndex = 67
        '
        'EnumPropertyEditor4
        '
        Me.EnumPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor4.AutoSizePropertyName = False
        Me.EnumPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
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
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem7)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem8)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem9)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem10)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem11)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem12)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem13)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem14)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem15)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem16)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem17)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem18)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem19)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem20)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem21)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem22)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem23)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem24)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem25)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem26)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem27)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem28)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem29)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem30)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem31)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem32)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem33)
        Me.EnumPropertyEditor4.DesignEditingControlsLeftOffset = 88
        Me.EnumPropertyEditor4.EditingControlWidth = 85
        Me.EnumPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
        Me.EnumPropertyEditor4.Location = New System.Drawing.Point(0, 107)
        Me.EnumPropertyEditor4.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.EnumPropertyEditor4.Name = "EnumPropertyEditor4"
        Me.EnumPropertyEditor4.ObjectQuery = "Timeout"
        Me.EnumPropertyEditor4.PropertyName = "Timeout:"
        Me.EnumPropertyEditor4.Size = New System.Drawing.Size(229, 25)
        Me.EnumPropertyEditor4.TabIndex = 63
        '
        'lblReverseCondition
        '
        Me.lblReverseCondition.AutoSize = True
        Me.lblReverseCondition.Location = New System.Drawing.Point(298, 85)
        Me.lblReverseCondition.Name = "lblReverseCondition"
        Me.lblReverseCondition.Size = New System.Drawing.Size(93, 13)
        Me.lblReverseCondition.TabIndex = 58
        Me.lblReverseCondition.Text = "Reverse condition"
        '
        'bpeReverse
        '
        Me.bpeReverse.AutoResizePropertyNameInContainer = True
        Me.bpeReverse.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.bpeReverse.BitMask = CType(0, Long)
        Me.bpeReverse.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeReverse.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeReverse.Location = New System.Drawing.Point(282, 79)
        Me.bpeReverse.Name = "bpeReverse"
        Me.bpeReverse.ObjectQuery = "ReverseCondition"
        Me.bpeReverse.PropertyNameVisible = False
        Me.bpeReverse.Size = New System.Drawing.Size(19, 25)
        Me.bpeReverse.TabIndex = 57
        '
        'tpeSceneText
        '
        Me.tpeSceneText.AllowEmptyString = True
        Me.tpeSceneText.AutoResizePropertyNameInContainer = True
        Me.tpeSceneText.AutoSizePropertyName = False
        Me.tpeSceneText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.tpeSceneText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tpeSceneText.DesignEditingControlsLeftOffset = 88
        Me.tpeSceneText.EditingControlWidth = 175
        Me.tpeSceneText.EditionBackColor = System.Drawing.Color.Empty
        Me.tpeSceneText.EditionForeColor = System.Drawing.Color.Empty
        Me.tpeSceneText.Location = New System.Drawing.Point(0, 26)
        Me.tpeSceneText.MaxLength = 16
        Me.tpeSceneText.Name = "tpeSceneText"
        Me.tpeSceneText.ObjectQuery = "Text"
        Me.tpeSceneText.PropertyName = "Text:"
        Me.tpeSceneText.Size = New System.Drawing.Size(280, 25)
        Me.tpeSceneText.TabIndex = 53
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(298, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 51
        Me.Label2.Text = "Blink value"
        '
        'lblBlinkTextSection
        '
        Me.lblBlinkTextSection.AutoSize = True
        Me.lblBlinkTextSection.Location = New System.Drawing.Point(298, 6)
        Me.lblBlinkTextSection.Name = "lblBlinkTextSection"
        Me.lblBlinkTextSection.Size = New System.Drawing.Size(87, 13)
        Me.lblBlinkTextSection.TabIndex = 50
        Me.lblBlinkTextSection.Text = "Blink text section"
        '
        'bpeBlinkValue
        '
        Me.bpeBlinkValue.AutoResizePropertyNameInContainer = True
        Me.bpeBlinkValue.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.bpeBlinkValue.BitMask = CType(0, Long)
        Me.bpeBlinkValue.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeBlinkValue.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeBlinkValue.Location = New System.Drawing.Point(282, 53)
        Me.bpeBlinkValue.Name = "bpeBlinkValue"
        Me.bpeBlinkValue.ObjectQuery = "BlinkValue"
        Me.bpeBlinkValue.PropertyNameVisible = False
        Me.bpeBlinkValue.Size = New System.Drawing.Size(19, 25)
        Me.bpeBlinkValue.TabIndex = 49
        '
        'bpeBlinkText
        '
        Me.bpeBlinkText.AutoResizePropertyNameInContainer = True
        Me.bpeBlinkText.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Me.bpeBlinkText.BitMask = CType(0, Long)
        Me.bpeBlinkText.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeBlinkText.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeBlinkText.Location = New System.Drawing.Point(282, 0)
        Me.bpeBlinkText.Name = "bpeBlinkText"
        Me.bpeBlinkText.ObjectQuery = "BlinkString"
        Me.bpeBlinkText.PropertyName = "Blink"
        Me.bpeBlinkText.PropertyNameVisible = False
        Me.bpeBlinkText.Size = New System.Drawing.Size(19, 25)
        Me.bpeBlinkText.TabIndex = 48
        '
        'epeConditions
        '
        Me.epeConditions.AutoResizePropertyNameInContainer = True
        Me.epeConditions.AutoSizeEditingControl = False
        Me.epeConditions.AutoSizePropertyName = False
        Me.epeConditions.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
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
        '
        'epeSceneRegisters
        '
        Me.epeSceneRegisters.AutoResizePropertyNameInContainer = True
        Me.epeSceneRegisters.AutoSizeEditingControl = False
        Me.epeSceneRegisters.AutoSizePropertyName = False
        Me.epeSceneRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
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
        '
        'tpeSceneRegisters
        '
        Me.tpeSceneRegisters.AutoResizePropertyNameInContainer = True
        Me.tpeSceneRegisters.AutoSizePropertyName = False
        Me.tpeSceneRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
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
        '
        'utabPasswordValidation
        '
        Me.utabPasswordValidation.Controls.Add(Me.EnumPropertyEditor5)
        Me.utabPasswordValidation.Controls.Add(Me.epePasswordTextSection)
        Me.utabPasswordValidation.Controls.Add(Me.Label5)
        Me.utabPasswordValidation.Controls.Add(Me.BooleanPropertyEditor4)
        Me.utabPasswordValidation.Controls.Add(Me.NumericPropertyEditor14)
        Me.utabPasswordValidation.Controls.Add(Me.tpePasswordSceneText)
        Me.utabPasswordValidation.Location = New System.Drawing.Point(-10000, -10000)
        Me.utabPasswordValidation.Name = "utabPasswordValidation"
        Me.utabPasswordValidation.Size = New System.Drawing.Size(508, 239)
        '
        'EnumPropertyEditor5
        '
        Me.EnumPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor5.AutoSizePropertyName = False
        Me.EnumPropertyEditor5.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center

        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
        InitializeComponentPart6()

    End Sub

End Class
End Namespace
