Partial Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    'REMARQUE : la procédure suivante est requise pour le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim CustomEnumItem101 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem102 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem103 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem104 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem105 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem106 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem107 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem108 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem109 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem110 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem111 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem112 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem113 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem114 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem115 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem116 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem117 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem118 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem119 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem120 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem121 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem122 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem123 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem124 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem125 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem126 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem127 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem128 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem129 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem130 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem131 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem132 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem133 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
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
        Me.lblTimeSync = New System.Windows.Forms.Label()
        Me.lblConfigureTimeSyncRecipient = New System.Windows.Forms.LinkLabel()
        Me.tpeEditDateTimeSceneText = New Braretix.Network.Win.TextPropertyEditor()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor18 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeEditDateTimeRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeEditDateTimeFormats = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor13 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.BooleanPropertyEditor17 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.epeEditDateTimeConditions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeEditDateTimeTextSection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor16 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.utabpScene = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbIconsSelection = New Braretix.Network.Win.ObjectGroupBox()
        Me.SmartVueIconSelection = New Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueIconSelection()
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
        Me.npeValueRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeValueRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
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
        Me.epeEnum = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeEnumRegisterDefault = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeEnumRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeEnumRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeUnitRegisterSelection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeIconStartBase = New Braretix.Network.Win.NumericPropertyEditor()
        Me.dgvIconMembers = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.utabDelayRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbDelayRegister = New Braretix.Network.Win.ObjectGroupBox()
        Me.epeDelayRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeDelayRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor16 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.bpeDisplay = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.utabValidityRegister = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbValidityRegister = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeValidityRegisterWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeValidityRegisterBacnetObj = New Braretix.Network.Win.EnumPropertyEditor()
        Me.utabGeneralOptions = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ogbGeneralOptions = New Braretix.Network.Win.ObjectGroupBox()
        Me.EnumPropertyEditor12 = New Braretix.Network.Win.EnumPropertyEditor()
        Me.EnumPropertyEditor1 = New Braretix.Network.Win.EnumPropertyEditor()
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
        Me.utabDynamicUI = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.TextPropertyEditor6 = New Braretix.Network.Win.TextPropertyEditor()
        Me.BacnetUnitPropertyEditor2 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.NumericPropertyEditor6 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor4 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor5 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.UltraPopupControlContainer1 = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.utwMenu = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.imglstNodes = New System.Windows.Forms.ImageList(Me.components)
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
        Me.epeIncrement = New Braretix.Network.Win.EnumPropertyEditor()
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
        CType(Me.npeValueRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.npeEnumRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeIconStartBase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvIconMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabDelayRegister.SuspendLayout()
        Me.ogbDelayRegister.SuspendLayout()
        CType(Me.npeDelayRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor16, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabValidityRegister.SuspendLayout()
        Me.ogbValidityRegister.SuspendLayout()
        CType(Me.npeValidityRegisterWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.NumericPropertyEditor6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.utabDisplayOrEdit.Size = New System.Drawing.Size(516, 239)
        '
        'lblAllowNull
        '
        Me.lblAllowNull.AutoSize = True
        Me.lblAllowNull.Location = New System.Drawing.Point(459, 59)
        Me.lblAllowNull.Name = "lblAllowNull"
        Me.lblAllowNull.Size = New System.Drawing.Size(51, 13)
        Me.lblAllowNull.TabIndex = 68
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
        Me.bpeAllowNull.TabIndex = 67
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
        Me.lblEditRealTime.Location = New System.Drawing.Point(374, 59)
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
        Me.bpeEditRealTime.Location = New System.Drawing.Point(358, 53)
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
        CustomEnumItem101.AssociatedImage = Nothing
        CustomEnumItem101.CustomName = "Auto"
        CustomEnumItem101.MemberName = "Auto"
        CustomEnumItem101.NumericValue = 7.0R
        CustomEnumItem102.AssociatedImage = Nothing
        CustomEnumItem102.CustomName = "0"
        CustomEnumItem102.MemberName = "0"
        CustomEnumItem102.NumericValue = 0.0R
        CustomEnumItem103.AssociatedImage = Nothing
        CustomEnumItem103.CustomName = "1"
        CustomEnumItem103.MemberName = "1"
        CustomEnumItem103.NumericValue = 1.0R
        CustomEnumItem104.AssociatedImage = Nothing
        CustomEnumItem104.CustomName = "2"
        CustomEnumItem104.MemberName = "2"
        CustomEnumItem104.NumericValue = 2.0R
        CustomEnumItem105.AssociatedImage = Nothing
        CustomEnumItem105.CustomName = "3"
        CustomEnumItem105.MemberName = "3"
        CustomEnumItem105.NumericValue = 3.0R
        CustomEnumItem106.AssociatedImage = Nothing
        CustomEnumItem106.CustomName = "4"
        CustomEnumItem106.MemberName = "4"
        CustomEnumItem106.NumericValue = 4.0R
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem101)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem102)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem103)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem104)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem105)
        Me.epeDecimals.CustomEnumItems.Add(CustomEnumItem106)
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
        'EnumPropertyEditor4
        '
        Me.EnumPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor4.AutoSizePropertyName = False
        Me.EnumPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        CustomEnumItem107.AssociatedImage = Nothing
        CustomEnumItem107.CustomName = "No Timeout"
        CustomEnumItem107.MemberName = "No Timeout"
        CustomEnumItem107.NumericValue = 0.0R
        CustomEnumItem108.AssociatedImage = Nothing
        CustomEnumItem108.CustomName = "3 seconds"
        CustomEnumItem108.MemberName = "3 seconds"
        CustomEnumItem108.NumericValue = 3.0R
        CustomEnumItem109.AssociatedImage = Nothing
        CustomEnumItem109.CustomName = "5 seconds"
        CustomEnumItem109.MemberName = "5 seconds"
        CustomEnumItem109.NumericValue = 5.0R
        CustomEnumItem110.AssociatedImage = Nothing
        CustomEnumItem110.CustomName = "10 seconds"
        CustomEnumItem110.MemberName = "10 seconds"
        CustomEnumItem110.NumericValue = 10.0R
        CustomEnumItem111.AssociatedImage = Nothing
        CustomEnumItem111.CustomName = "15 seconds"
        CustomEnumItem111.MemberName = "15 seconds"
        CustomEnumItem111.NumericValue = 15.0R
        CustomEnumItem112.AssociatedImage = Nothing
        CustomEnumItem112.CustomName = "20 seconds"
        CustomEnumItem112.MemberName = "20 seconds"
        CustomEnumItem112.NumericValue = 20.0R
        CustomEnumItem113.AssociatedImage = Nothing
        CustomEnumItem113.CustomName = "25 seconds"
        CustomEnumItem113.MemberName = "25 seconds"
        CustomEnumItem113.NumericValue = 25.0R
        CustomEnumItem114.AssociatedImage = Nothing
        CustomEnumItem114.CustomName = "30 seconds"
        CustomEnumItem114.MemberName = "30 seconds"
        CustomEnumItem114.NumericValue = 30.0R
        CustomEnumItem115.AssociatedImage = Nothing
        CustomEnumItem115.CustomName = "35 seconds"
        CustomEnumItem115.MemberName = "35 seconds"
        CustomEnumItem115.NumericValue = 35.0R
        CustomEnumItem116.AssociatedImage = Nothing
        CustomEnumItem116.CustomName = "40 seconds"
        CustomEnumItem116.MemberName = "40 seconds"
        CustomEnumItem116.NumericValue = 40.0R
        CustomEnumItem117.AssociatedImage = Nothing
        CustomEnumItem117.CustomName = "45 seconds"
        CustomEnumItem117.MemberName = "45 seconds"
        CustomEnumItem117.NumericValue = 45.0R
        CustomEnumItem118.AssociatedImage = Nothing
        CustomEnumItem118.CustomName = "50 seconds"
        CustomEnumItem118.MemberName = "50 seconds"
        CustomEnumItem118.NumericValue = 50.0R
        CustomEnumItem119.AssociatedImage = Nothing
        CustomEnumItem119.CustomName = "55 seconds"
        CustomEnumItem119.MemberName = "55 seconds"
        CustomEnumItem119.NumericValue = 55.0R
        CustomEnumItem120.AssociatedImage = Nothing
        CustomEnumItem120.CustomName = "60 seconds"
        CustomEnumItem120.MemberName = "60 seconds"
        CustomEnumItem120.NumericValue = 60.0R
        CustomEnumItem121.AssociatedImage = Nothing
        CustomEnumItem121.CustomName = "3 minutes"
        CustomEnumItem121.MemberName = "3 minutes"
        CustomEnumItem121.NumericValue = 180.0R
        CustomEnumItem122.AssociatedImage = Nothing
        CustomEnumItem122.CustomName = "5 minutes"
        CustomEnumItem122.MemberName = "5 minutes"
        CustomEnumItem122.NumericValue = 300.0R
        CustomEnumItem123.AssociatedImage = Nothing
        CustomEnumItem123.CustomName = "10 minutes"
        CustomEnumItem123.MemberName = "10 minutes"
        CustomEnumItem123.NumericValue = 600.0R
        CustomEnumItem124.AssociatedImage = Nothing
        CustomEnumItem124.CustomName = "15 minutes"
        CustomEnumItem124.MemberName = "15 minutes"
        CustomEnumItem124.NumericValue = 900.0R
        CustomEnumItem125.AssociatedImage = Nothing
        CustomEnumItem125.CustomName = "20 minutes"
        CustomEnumItem125.MemberName = "20 minutes"
        CustomEnumItem125.NumericValue = 1200.0R
        CustomEnumItem126.AssociatedImage = Nothing
        CustomEnumItem126.CustomName = "25 minutes"
        CustomEnumItem126.MemberName = "25 minutes"
        CustomEnumItem126.NumericValue = 1500.0R
        CustomEnumItem127.AssociatedImage = Nothing
        CustomEnumItem127.CustomName = "30 minutes"
        CustomEnumItem127.MemberName = "30 minutes"
        CustomEnumItem127.NumericValue = 1800.0R
        CustomEnumItem128.AssociatedImage = Nothing
        CustomEnumItem128.CustomName = "35 minutes"
        CustomEnumItem128.MemberName = "35 minutes"
        CustomEnumItem128.NumericValue = 2100.0R
        CustomEnumItem129.AssociatedImage = Nothing
        CustomEnumItem129.CustomName = "40 minutes"
        CustomEnumItem129.MemberName = "40 minutes"
        CustomEnumItem129.NumericValue = 2400.0R
        CustomEnumItem130.AssociatedImage = Nothing
        CustomEnumItem130.CustomName = "45 minutes"
        CustomEnumItem130.MemberName = "45 minutes"
        CustomEnumItem130.NumericValue = 2700.0R
        CustomEnumItem131.AssociatedImage = Nothing
        CustomEnumItem131.CustomName = "50 minutes"
        CustomEnumItem131.MemberName = "50 minutes"
        CustomEnumItem131.NumericValue = 3000.0R
        CustomEnumItem132.AssociatedImage = Nothing
        CustomEnumItem132.CustomName = "55 minutes"
        CustomEnumItem132.MemberName = "55 minutes"
        CustomEnumItem132.NumericValue = 3300.0R
        CustomEnumItem133.AssociatedImage = Nothing
        CustomEnumItem133.CustomName = "60 minutes"
        CustomEnumItem133.MemberName = "60 minutes"
        CustomEnumItem133.NumericValue = 3600.0R
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem107)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem108)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem109)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem110)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem111)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem112)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem113)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem114)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem115)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem116)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem117)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem118)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem119)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem120)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem121)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem122)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem123)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem124)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem125)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem126)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem127)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem128)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem129)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem130)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem131)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem132)
        Me.EnumPropertyEditor4.CustomEnumItems.Add(CustomEnumItem133)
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
        Me.lblReverseCondition.Location = New System.Drawing.Point(296, 85)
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
        Me.bpeReverse.Location = New System.Drawing.Point(280, 79)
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
        Me.Label2.Location = New System.Drawing.Point(296, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 51
        Me.Label2.Text = "Blink value"
        '
        'lblBlinkTextSection
        '
        Me.lblBlinkTextSection.AutoSize = True
        Me.lblBlinkTextSection.Location = New System.Drawing.Point(296, 6)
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
        Me.bpeBlinkValue.Location = New System.Drawing.Point(280, 53)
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
        Me.bpeBlinkText.Location = New System.Drawing.Point(280, 0)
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
        Me.utabPasswordValidation.Size = New System.Drawing.Size(516, 239)
        '
        'EnumPropertyEditor5
        '
        Me.EnumPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.EnumPropertyEditor5.AutoSizePropertyName = False
        Me.EnumPropertyEditor5.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Center
        Call Me.InitializeComponentPart2()
        Call Me.InitializeComponentPart3()
        Call Me.InitializeComponentPart4()
        Call Me.InitializeComponentPart5()
        Call Me.InitializeComponentPart6()
        Call Me.InitializeComponentPart7()
    End Sub

End Class
