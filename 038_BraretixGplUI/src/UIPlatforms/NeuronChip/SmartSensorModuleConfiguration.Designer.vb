Namespace UIPlatforms.NeuronChip
    Partial Public Class SmartSensorModuleConfiguration
        Inherits Braretix.Network.Win.ObjectForm

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim ValueEditorItem1 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem2 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem3 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem4 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem5 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem6 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem7 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem8 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem9 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem10 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem11 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem12 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem13 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem14 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem15 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem16 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem17 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem18 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem19 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem20 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem21 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem22 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem23 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem24 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem25 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem26 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem27 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem28 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem29 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem30 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem31 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem32 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem33 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem34 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem35 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem36 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem37 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem38 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem39 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem40 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim ValueEditorItem41 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmartSensorModuleConfiguration))
            Dim CheckBoxlListItem1 As Braretix.Win.CheckBoxlListItem = New Braretix.Win.CheckBoxlListItem
            Dim CheckBoxlListItem2 As Braretix.Win.CheckBoxlListItem = New Braretix.Win.CheckBoxlListItem
            Dim CheckBoxlListItem3 As Braretix.Win.CheckBoxlListItem = New Braretix.Win.CheckBoxlListItem
            Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
            Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
            Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
            Dim FanSpeedPopup As Infragistics.Win.UltraWinToolbars.PopupControlContainerTool = New Infragistics.Win.UltraWinToolbars.PopupControlContainerTool("FanSpeedPopup")
            Dim HvacModePopup As Infragistics.Win.UltraWinToolbars.PopupControlContainerTool = New Infragistics.Win.UltraWinToolbars.PopupControlContainerTool("HvacModePopup")
            Me.ogbCustomValues = New Braretix.Network.Win.ObjectGroupBox
            Me.chklstCustom = New System.Windows.Forms.CheckedListBox
            Me.pnlCustom3 = New System.Windows.Forms.Panel
            Me.veCustomDescription = New Braretix.Network.Win.Lon.ValueEditor
            Me.veCustomUnits = New Braretix.Network.Win.Lon.ValueEditor
            Me.veCustomNumberOfDecimals = New Braretix.Network.Win.Lon.ValueEditor
            Me.gbScrollingDisplay = New Braretix.Network.Win.ObjectGroupBox
            Me.bfeDisplayFlag15 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeDisplayFlag9 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeDisplayFlag8 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeDisplayFlag7 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeDisplayFlag14 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeDisplayFlag10 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.gbStaticDisplay = New System.Windows.Forms.GroupBox
            Me.bfeHomePageFlag15 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHomePageFlag14 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHomePageFlag10 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.utpKfactor = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.Panel2 = New System.Windows.Forms.Panel
            Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
            Me.gbDisplay = New Braretix.Network.Win.ObjectGroupBox
            Me.bfeHomePageFlag3 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.veModuleType = New Braretix.Network.Win.Lon.ValueEditor
            Me.gbSpaceTemp = New Braretix.Network.Win.ObjectGroupBox
            Me.veComInputConfigOffset0 = New Braretix.Network.Win.Lon.ValueEditor
            Me.gbSetpoint = New Braretix.Network.Win.ObjectGroupBox
            Me.bfeHomePageFlag9 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeComInputConfigSetpointOffset1 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.veComInputConfigMaxRange1 = New Braretix.Network.Win.Lon.ValueEditor
            Me.veComInputConfigMinRange1 = New Braretix.Network.Win.Lon.ValueEditor
            Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel
            Me.btnFanSpeed = New System.Windows.Forms.Button
            Me.btnHvacMode = New System.Windows.Forms.Button
            Me.GroupBox3 = New System.Windows.Forms.GroupBox
            Me.bfeUseSiTempUnit = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.Panel3 = New System.Windows.Forms.Panel
            Me.FlowLayoutPanel2 = New Braretix.Network.Win.ObjectFlowLayoutPanel
            Me.GroupBox2 = New System.Windows.Forms.GroupBox
            Me.Label2 = New System.Windows.Forms.Label
            Me.Label1 = New System.Windows.Forms.Label
            Me.txtWelcomeMessageTop = New System.Windows.Forms.TextBox
            Me.txtWelcomeMessageBottom = New System.Windows.Forms.TextBox
            Me.bfeDisplayFlag0 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.UltraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.Panel4 = New System.Windows.Forms.Panel
            Me.pnlHvacMode = New Braretix.Network.Win.ObjectPanel
            Me.objHvacMode3 = New Braretix.Network.Win.ObjectPanel
            Me.bfeHvacModeFlag2_14 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag2_11 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag2_13 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag2_12 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag2_15 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.objHvacMode1 = New Braretix.Network.Win.ObjectPanel
            Me.bfeHvacModeFlag1_08 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_15 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_03 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_12 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_11 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_14 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_07 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_09 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_04 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_05 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_02 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_06 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_13 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_10 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.objHvacMode2 = New Braretix.Network.Win.ObjectPanel
            Me.bfeHvacModeFlag1_01 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeHvacModeFlag1_00 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.objFanSpeed = New Braretix.Network.Win.ObjectPanel
            Me.bfeFanSpeedFlag7 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeFanSpeedFlag4 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeFanSpeedFlag5 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeFanSpeedFlag6 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeFanSpeedFlag2 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.bfeFanSpeedFlag3 = New Braretix.Network.Win.Lon.BitFieldEditor
            Me.UltraTabPageControl7 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.Panel5 = New System.Windows.Forms.Panel
            Me.UltraTabPageControl5 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.UltraTabPageControl6 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.objPanel = New Braretix.Network.Win.ObjectPanel
            Me.utcBalancingInterface = New Infragistics.Win.UltraWinTabControl.UltraTabControl
            Me.btnCancel = New System.Windows.Forms.Button
            Me.btnOK = New System.Windows.Forms.Button
            Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
            Me.Panel1 = New System.Windows.Forms.Panel
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
            Dim UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
            Me.ogbCustomValues.SuspendLayout()
            Me.pnlCustom3.SuspendLayout()
            CType(Me.veCustomDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.veCustomUnits, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.veCustomNumberOfDecimals, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.gbScrollingDisplay.SuspendLayout()
            CType(Me.bfeDisplayFlag15, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeDisplayFlag9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeDisplayFlag8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeDisplayFlag7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeDisplayFlag14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeDisplayFlag10, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.gbStaticDisplay.SuspendLayout()
            CType(Me.bfeHomePageFlag15, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHomePageFlag14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHomePageFlag10, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.utpKfactor.SuspendLayout()
            Me.Panel2.SuspendLayout()
            Me.TableLayoutPanel1.SuspendLayout()
            Me.gbDisplay.SuspendLayout()
            CType(Me.bfeHomePageFlag3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.veModuleType, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.gbSpaceTemp.SuspendLayout()
            CType(Me.veComInputConfigOffset0, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.gbSetpoint.SuspendLayout()
            CType(Me.bfeHomePageFlag9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeComInputConfigSetpointOffset1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.veComInputConfigMaxRange1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.veComInputConfigMinRange1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.FlowLayoutPanel1.SuspendLayout()
            Me.GroupBox3.SuspendLayout()
            CType(Me.bfeUseSiTempUnit, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.UltraTabPageControl1.SuspendLayout()
            Me.Panel3.SuspendLayout()
            Me.FlowLayoutPanel2.SuspendLayout()
            Me.GroupBox2.SuspendLayout()
            CType(Me.bfeDisplayFlag0, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.UltraTabPageControl4.SuspendLayout()
            Me.Panel4.SuspendLayout()
            Me.pnlHvacMode.SuspendLayout()
            Me.objHvacMode3.SuspendLayout()
            CType(Me.bfeHvacModeFlag2_14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag2_11, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag2_13, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag2_12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag2_15, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.objHvacMode1.SuspendLayout()
            CType(Me.bfeHvacModeFlag1_08, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_15, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_03, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_11, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_07, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_09, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_04, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_05, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_02, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_06, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_13, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_10, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.objHvacMode2.SuspendLayout()
            CType(Me.bfeHvacModeFlag1_01, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeHvacModeFlag1_00, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.objFanSpeed.SuspendLayout()
            CType(Me.bfeFanSpeedFlag7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeFanSpeedFlag4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeFanSpeedFlag5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeFanSpeedFlag6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeFanSpeedFlag2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.bfeFanSpeedFlag3, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.UltraTabPageControl7.SuspendLayout()
            Me.objPanel.SuspendLayout()
            CType(Me.utcBalancingInterface, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.utcBalancingInterface.SuspendLayout()
            Me.Panel1.SuspendLayout()
            CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'UltraTabSharedControlsPage1
            '
            UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
            UltraTabSharedControlsPage1.Name = "UltraTabSharedControl1"
            UltraTabSharedControlsPage1.Size = New System.Drawing.Size(439, 364)
            '
            'ogbCustomValues
            '
            Me.ogbCustomValues.Controls.Add(Me.chklstCustom)
            Me.ogbCustomValues.Controls.Add(Me.pnlCustom3)
            Me.ogbCustomValues.Location = New System.Drawing.Point(3, 291)
            Me.ogbCustomValues.Name = "ogbCustomValues"
            Me.ogbCustomValues.Size = New System.Drawing.Size(401, 118)
            Me.ogbCustomValues.TabIndex = 3
            Me.ogbCustomValues.TabStop = False
            Me.ogbCustomValues.Text = "Custom Values"
            '
            'chklstCustom
            '
            Me.chklstCustom.FormattingEnabled = True
            Me.chklstCustom.Items.AddRange(New Object() {"Custom 1", "Custom 2", "Custom 3", "Custom 4", "Custom 5"})
            Me.chklstCustom.Location = New System.Drawing.Point(10, 24)
            Me.chklstCustom.Name = "chklstCustom"
            Me.chklstCustom.Size = New System.Drawing.Size(97, 79)
            Me.chklstCustom.TabIndex = 0
            '
            'pnlCustom3
            '
            Me.pnlCustom3.Controls.Add(Me.veCustomDescription)
            Me.pnlCustom3.Controls.Add(Me.veCustomUnits)
            Me.pnlCustom3.Controls.Add(Me.veCustomNumberOfDecimals)
            Me.pnlCustom3.Location = New System.Drawing.Point(113, 24)
            Me.pnlCustom3.Name = "pnlCustom3"
            Me.pnlCustom3.Size = New System.Drawing.Size(271, 79)
            Me.pnlCustom3.TabIndex = 15
            '
            'veCustomDescription
            '
            Me.veCustomDescription.AllowComboEditing = False
            Me.veCustomDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.veCustomDescription.EditorLeft = 120
            Me.veCustomDescription.EditorSize = New System.Drawing.Size(130, 20)
            Me.veCustomDescription.FieldName = "Description:"
            Me.veCustomDescription.InheritObject = False
            Me.veCustomDescription.Location = New System.Drawing.Point(3, 30)
            Me.veCustomDescription.MaxLength = 8
            Me.veCustomDescription.Name = "veCustomDescription"
            Me.veCustomDescription.RangeVisible = False
            Me.veCustomDescription.Size = New System.Drawing.Size(263, 22)
            Me.veCustomDescription.TabIndex = 1
            Me.veCustomDescription.UnitsVisible = False
            '
            'veCustomUnits
            '
            Me.veCustomUnits.AllowComboEditing = False
            Me.veCustomUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.veCustomUnits.CustomEnumEnabled = True
            ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem1.DisplayName = "No units"
            ValueEditorItem1.NumericValue = 0
            ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem2.DisplayName = "°C"
            ValueEditorItem2.NumericValue = 1
            ValueEditorItem3.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem3.DisplayName = "°C as offset"
            ValueEditorItem3.NumericValue = 129
            ValueEditorItem4.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem4.DisplayName = "°F"
            ValueEditorItem4.NumericValue = 2
            ValueEditorItem5.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem5.DisplayName = "°F as offset"
            ValueEditorItem5.NumericValue = 130
            ValueEditorItem6.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem6.DisplayName = "L/s"
            ValueEditorItem6.NumericValue = 3
            ValueEditorItem7.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem7.DisplayName = "CFM"
            ValueEditorItem7.NumericValue = 4
            ValueEditorItem8.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem8.DisplayName = "mm"
            ValueEditorItem8.NumericValue = 5
            ValueEditorItem9.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem9.DisplayName = "in"
            ValueEditorItem9.NumericValue = 6
            ValueEditorItem10.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem10.DisplayName = "sec"
            ValueEditorItem10.NumericValue = 7
            ValueEditorItem11.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem11.DisplayName = "min"
            ValueEditorItem11.NumericValue = 8
            ValueEditorItem12.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem12.DisplayName = "%"
            ValueEditorItem12.NumericValue = 9
            ValueEditorItem13.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem13.DisplayName = "inWC"
            ValueEditorItem13.NumericValue = 10
            ValueEditorItem14.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem14.DisplayName = "Amp"
            ValueEditorItem14.NumericValue = 12
            ValueEditorItem15.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem15.DisplayName = "Pa"
            ValueEditorItem15.NumericValue = 13
            ValueEditorItem16.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem16.DisplayName = "ppm"
            ValueEditorItem16.NumericValue = 14
            ValueEditorItem17.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem17.DisplayName = "BTU"
            ValueEditorItem17.NumericValue = 15
            ValueEditorItem18.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem18.DisplayName = "kJ"
            ValueEditorItem18.NumericValue = 16
            ValueEditorItem19.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem19.DisplayName = "Occupancy state"
            ValueEditorItem19.NumericValue = 17
            ValueEditorItem20.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem20.DisplayName = "Fan speed"
            ValueEditorItem20.NumericValue = 18
            ValueEditorItem21.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem21.DisplayName = "Hvac mode"
            ValueEditorItem21.NumericValue = 19
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem1)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem2)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem3)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem4)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem5)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem6)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem7)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem8)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem9)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem10)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem11)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem12)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem13)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem14)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem15)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem16)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem17)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem18)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem19)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem20)
            Me.veCustomUnits.CustomEnumItems.Add(ValueEditorItem21)
            Me.veCustomUnits.EditorLeft = 120
            Me.veCustomUnits.EditorSize = New System.Drawing.Size(130, 20)
            Me.veCustomUnits.FieldName = "Units:"
            Me.veCustomUnits.InheritObject = False
            Me.veCustomUnits.Location = New System.Drawing.Point(3, 56)
            Me.veCustomUnits.Name = "veCustomUnits"
            Me.veCustomUnits.RangeVisible = False
            Me.veCustomUnits.Size = New System.Drawing.Size(263, 22)
            Me.veCustomUnits.TabIndex = 2
            Me.veCustomUnits.UnitsVisible = False
            '
            'veCustomNumberOfDecimals
            '
            Me.veCustomNumberOfDecimals.AllowComboEditing = False
            Me.veCustomNumberOfDecimals.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.veCustomNumberOfDecimals.CustomEnumEnabled = True
            ValueEditorItem22.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Numeric
            ValueEditorItem22.DisplayName = "0"
            ValueEditorItem22.NumericValue = 0
            ValueEditorItem23.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Numeric
            ValueEditorItem23.DisplayName = "01"
            ValueEditorItem23.NumericValue = 1
            ValueEditorItem24.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Numeric
            ValueEditorItem24.DisplayName = "02"
            ValueEditorItem24.NumericValue = 2
            Me.veCustomNumberOfDecimals.CustomEnumItems.Add(ValueEditorItem22)
            Me.veCustomNumberOfDecimals.CustomEnumItems.Add(ValueEditorItem23)
            Me.veCustomNumberOfDecimals.CustomEnumItems.Add(ValueEditorItem24)
            Me.veCustomNumberOfDecimals.EditorLeft = 120
            Me.veCustomNumberOfDecimals.EditorSize = New System.Drawing.Size(130, 20)
            Me.veCustomNumberOfDecimals.FieldName = "Number of decimals:"
            Me.veCustomNumberOfDecimals.InheritObject = False
            Me.veCustomNumberOfDecimals.Location = New System.Drawing.Point(3, 2)
            Me.veCustomNumberOfDecimals.MaximumValue = 4
            Me.veCustomNumberOfDecimals.MinimumValue = 0
            Me.veCustomNumberOfDecimals.Name = "veCustomNumberOfDecimals"
            Me.veCustomNumberOfDecimals.RangeVisible = False
            Me.veCustomNumberOfDecimals.Size = New System.Drawing.Size(263, 22)
            Me.veCustomNumberOfDecimals.TabIndex = 0
            Me.veCustomNumberOfDecimals.UnitsVisible = False
            '
            'gbScrollingDisplay
            '
            Me.gbScrollingDisplay.Controls.Add(Me.bfeDisplayFlag15)
            Me.gbScrollingDisplay.Controls.Add(Me.bfeDisplayFlag9)
            Me.gbScrollingDisplay.Controls.Add(Me.bfeDisplayFlag8)
            Me.gbScrollingDisplay.Controls.Add(Me.bfeDisplayFlag7)
            Me.gbScrollingDisplay.Controls.Add(Me.bfeDisplayFlag14)
            Me.gbScrollingDisplay.Controls.Add(Me.bfeDisplayFlag10)
            Me.gbScrollingDisplay.Location = New System.Drawing.Point(3, 3)
            Me.gbScrollingDisplay.Name = "gbScrollingDisplay"
            Me.gbScrollingDisplay.ObjectQuery = "DisplayFlag/RootFieldNode"
            Me.gbScrollingDisplay.Size = New System.Drawing.Size(403, 102)
            Me.gbScrollingDisplay.TabIndex = 0
            Me.gbScrollingDisplay.TabStop = False
            Me.gbScrollingDisplay.Text = "Rolling Display Options"
            '
            'bfeDisplayFlag15
            '
            Me.bfeDisplayFlag15.EditorLeft = 3
            Me.bfeDisplayFlag15.FieldNameVisible = False
            Me.bfeDisplayFlag15.LabelOn = "Room temperature"
            Me.bfeDisplayFlag15.Location = New System.Drawing.Point(6, 19)
            Me.bfeDisplayFlag15.Name = "bfeDisplayFlag15"
            Me.bfeDisplayFlag15.ObjectQuery = "Nodes(15)"
            Me.bfeDisplayFlag15.Size = New System.Drawing.Size(125, 20)
            Me.bfeDisplayFlag15.TabIndex = 0
            '
            'bfeDisplayFlag9
            '
            Me.bfeDisplayFlag9.EditorLeft = 3
            Me.bfeDisplayFlag9.FieldNameVisible = False
            Me.bfeDisplayFlag9.LabelOn = "Fan speed"
            Me.bfeDisplayFlag9.Location = New System.Drawing.Point(171, 69)
            Me.bfeDisplayFlag9.Name = "bfeDisplayFlag9"
            Me.bfeDisplayFlag9.ObjectQuery = "Nodes(9)"
            Me.bfeDisplayFlag9.Size = New System.Drawing.Size(164, 20)
            Me.bfeDisplayFlag9.TabIndex = 5
            '
            'bfeDisplayFlag8
            '
            Me.bfeDisplayFlag8.EditorLeft = 3
            Me.bfeDisplayFlag8.FieldNameVisible = False
            Me.bfeDisplayFlag8.LabelOn = "Occupancy state"
            Me.bfeDisplayFlag8.Location = New System.Drawing.Point(171, 43)
            Me.bfeDisplayFlag8.Name = "bfeDisplayFlag8"
            Me.bfeDisplayFlag8.ObjectQuery = "Nodes(8)"
            Me.bfeDisplayFlag8.Size = New System.Drawing.Size(164, 20)
            Me.bfeDisplayFlag8.TabIndex = 4
            '
            'bfeDisplayFlag7
            '
            Me.bfeDisplayFlag7.EditorLeft = 3
            Me.bfeDisplayFlag7.FieldNameVisible = False
            Me.bfeDisplayFlag7.LabelOn = "Hvac mode"
            Me.bfeDisplayFlag7.Location = New System.Drawing.Point(171, 19)
            Me.bfeDisplayFlag7.Name = "bfeDisplayFlag7"
            Me.bfeDisplayFlag7.ObjectQuery = "Nodes(7)"
            Me.bfeDisplayFlag7.Size = New System.Drawing.Size(81, 20)
            Me.bfeDisplayFlag7.TabIndex = 3
            '
            'bfeDisplayFlag14
            '
            Me.bfeDisplayFlag14.EditorLeft = 3
            Me.bfeDisplayFlag14.FieldNameVisible = False
            Me.bfeDisplayFlag14.LabelOn = "Setpoint"
            Me.bfeDisplayFlag14.Location = New System.Drawing.Point(6, 43)
            Me.bfeDisplayFlag14.Name = "bfeDisplayFlag14"
            Me.bfeDisplayFlag14.ObjectQuery = "Nodes(14)"
            Me.bfeDisplayFlag14.Size = New System.Drawing.Size(81, 20)
            Me.bfeDisplayFlag14.TabIndex = 1
            '
            'bfeDisplayFlag10
            '
            Me.bfeDisplayFlag10.EditorLeft = 3
            Me.bfeDisplayFlag10.FieldNameVisible = False
            Me.bfeDisplayFlag10.LabelOn = "Welcome message"
            Me.bfeDisplayFlag10.Location = New System.Drawing.Point(6, 69)
            Me.bfeDisplayFlag10.Name = "bfeDisplayFlag10"
            Me.bfeDisplayFlag10.ObjectQuery = "Nodes(10)"
            Me.bfeDisplayFlag10.Size = New System.Drawing.Size(125, 20)
            Me.bfeDisplayFlag10.TabIndex = 2
            '
            'gbStaticDisplay
            '
            Me.gbStaticDisplay.Controls.Add(Me.bfeHomePageFlag15)
            Me.gbStaticDisplay.Controls.Add(Me.bfeHomePageFlag14)
            Me.gbStaticDisplay.Controls.Add(Me.bfeHomePageFlag10)
            Me.gbStaticDisplay.Location = New System.Drawing.Point(3, 111)
            Me.gbStaticDisplay.Name = "gbStaticDisplay"
            Me.gbStaticDisplay.Size = New System.Drawing.Size(401, 95)
            Me.gbStaticDisplay.TabIndex = 1
            Me.gbStaticDisplay.TabStop = False
            Me.gbStaticDisplay.Text = "Static Display Options"
            '
            'bfeHomePageFlag15
            '
            Me.bfeHomePageFlag15.EditorLeft = 3
            Me.bfeHomePageFlag15.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.CheckBox
            Me.bfeHomePageFlag15.FieldNameVisible = False
            Me.bfeHomePageFlag15.LabelOn = "Room temperature"
            Me.bfeHomePageFlag15.Location = New System.Drawing.Point(6, 18)
            Me.bfeHomePageFlag15.Name = "bfeHomePageFlag15"
            Me.bfeHomePageFlag15.ObjectQuery = "HomePageFlag/RootFieldNode/Nodes(15)"
            Me.bfeHomePageFlag15.OffRadioButtonVisible = False
            Me.bfeHomePageFlag15.Size = New System.Drawing.Size(145, 20)
            Me.bfeHomePageFlag15.TabIndex = 0
            '
            'bfeHomePageFlag14
            '
            Me.bfeHomePageFlag14.EditorLeft = 3
            Me.bfeHomePageFlag14.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.CheckBox
            Me.bfeHomePageFlag14.FieldNameVisible = False
            Me.bfeHomePageFlag14.LabelOn = "Setpoint"
            Me.bfeHomePageFlag14.Location = New System.Drawing.Point(6, 42)
            Me.bfeHomePageFlag14.Name = "bfeHomePageFlag14"
            Me.bfeHomePageFlag14.ObjectQuery = "HomePageFlag/RootFieldNode/Nodes(14)"
            Me.bfeHomePageFlag14.OffRadioButtonVisible = False
            Me.bfeHomePageFlag14.Size = New System.Drawing.Size(81, 20)
            Me.bfeHomePageFlag14.TabIndex = 1
            '
            'bfeHomePageFlag10
            '
            Me.bfeHomePageFlag10.EditorLeft = 3
            Me.bfeHomePageFlag10.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.CheckBox
            Me.bfeHomePageFlag10.FieldNameVisible = False
            Me.bfeHomePageFlag10.LabelOn = "Welcome message"
            Me.bfeHomePageFlag10.Location = New System.Drawing.Point(6, 68)
            Me.bfeHomePageFlag10.Name = "bfeHomePageFlag10"
            Me.bfeHomePageFlag10.ObjectQuery = "HomePageFlag/RootFieldNode/Nodes(10)"
            Me.bfeHomePageFlag10.OffRadioButtonVisible = False
            Me.bfeHomePageFlag10.Size = New System.Drawing.Size(125, 20)
            Me.bfeHomePageFlag10.TabIndex = 2
            '
            'utpKfactor
            '
            Me.utpKfactor.Controls.Add(Me.Panel2)
            Me.utpKfactor.Location = New System.Drawing.Point(1, 23)
            Me.utpKfactor.Name = "utpKfactor"
            Me.utpKfactor.Size = New System.Drawing.Size(439, 364)
            '
            'Panel2
            '
            Me.Panel2.BackColor = System.Drawing.Color.Transparent
            Me.Panel2.Controls.Add(Me.TableLayoutPanel1)
            Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel2.Location = New System.Drawing.Point(0, 0)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Padding = New System.Windows.Forms.Padding(8)
            Me.Panel2.Size = New System.Drawing.Size(439, 364)
            Me.Panel2.TabIndex = 0
            '
            'TableLayoutPanel1
            '
            Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TableLayoutPanel1.ColumnCount = 1
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.TableLayoutPanel1.Controls.Add(Me.gbDisplay, 0, 0)
            Me.TableLayoutPanel1.Controls.Add(Me.gbSpaceTemp, 0, 1)
            Me.TableLayoutPanel1.Controls.Add(Me.gbSetpoint, 0, 2)
            Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 4)
            Me.TableLayoutPanel1.Controls.Add(Me.GroupBox3, 0, 3)
            Me.TableLayoutPanel1.Location = New System.Drawing.Point(11, 11)
            Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
            Me.TableLayoutPanel1.RowCount = 5
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
            Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 345)
            Me.TableLayoutPanel1.TabIndex = 0
            '
            'gbDisplay
            '
            Me.gbDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbDisplay.Controls.Add(Me.bfeHomePageFlag3)
            Me.gbDisplay.Controls.Add(Me.veModuleType)
            Me.gbDisplay.Location = New System.Drawing.Point(3, 3)
            Me.gbDisplay.Name = "gbDisplay"
            Me.gbDisplay.Size = New System.Drawing.Size(411, 70)
            Me.gbDisplay.TabIndex = 0
            Me.gbDisplay.TabStop = False
            Me.gbDisplay.Text = "Module Selection"
            '
            'bfeHomePageFlag3
            '
            Me.bfeHomePageFlag3.EditorLeft = 3
            Me.bfeHomePageFlag3.FieldNameVisible = False
            Me.bfeHomePageFlag3.LabelOn = "Enable all buttons override"
            Me.bfeHomePageFlag3.Location = New System.Drawing.Point(7, 44)
            Me.bfeHomePageFlag3.Name = "bfeHomePageFlag3"
            Me.bfeHomePageFlag3.ObjectQuery = "HomePageFlag/RootFieldNode/Nodes(3)"
            Me.bfeHomePageFlag3.Size = New System.Drawing.Size(392, 20)
            Me.bfeHomePageFlag3.TabIndex = 1
            '
            'veModuleType
            '
            Me.veModuleType.AllowComboEditing = False
            Me.veModuleType.CustomEnumEnabled = True
            ValueEditorItem25.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem25.DisplayName = "EC-SmartSensor 100"
            ValueEditorItem25.NumericValue = 0
            ValueEditorItem26.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem26.DisplayName = "EC-SmartSensor 200"
            ValueEditorItem26.NumericValue = 1
            ValueEditorItem27.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem27.DisplayName = "EC-SmartSensor FC"
            ValueEditorItem27.NumericValue = 2
            ValueEditorItem28.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem28.DisplayName = "EC-SmartSensor FCCF"
            ValueEditorItem28.NumericValue = 3
            Me.veModuleType.CustomEnumItems.Add(ValueEditorItem25)
            Me.veModuleType.CustomEnumItems.Add(ValueEditorItem26)
            Me.veModuleType.CustomEnumItems.Add(ValueEditorItem27)
            Me.veModuleType.CustomEnumItems.Add(ValueEditorItem28)
            Me.veModuleType.EditorLeft = 102
            Me.veModuleType.EditorSize = New System.Drawing.Size(194, 20)
            Me.veModuleType.FieldName = "Module type:"
            Me.veModuleType.Location = New System.Drawing.Point(6, 19)
            Me.veModuleType.MaximumValue = 4
            Me.veModuleType.MinimumValue = 0
            Me.veModuleType.Name = "veModuleType"
            Me.veModuleType.ObjectQuery = "ModuleType"
            Me.veModuleType.RangeVisible = False
            Me.veModuleType.Size = New System.Drawing.Size(297, 22)
            Me.veModuleType.TabIndex = 0
            Me.veModuleType.UnitsVisible = False
            '
            'gbSpaceTemp
            '
            Me.gbSpaceTemp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbSpaceTemp.Controls.Add(Me.veComInputConfigOffset0)
            Me.gbSpaceTemp.Location = New System.Drawing.Point(3, 79)
            Me.gbSpaceTemp.Name = "gbSpaceTemp"
            Me.gbSpaceTemp.ObjectQuery = "GetRelationsAsSource():ToResource.OutputType=Temp/ToResource/ComInputConfig/RootFi" & _
                "eldNode"
            Me.gbSpaceTemp.Size = New System.Drawing.Size(411, 51)
            Me.gbSpaceTemp.TabIndex = 1
            Me.gbSpaceTemp.TabStop = False
            Me.gbSpaceTemp.Text = "Space Temperature"
            '
            'veComInputConfigOffset0
            '
            Me.veComInputConfigOffset0.AllowComboEditing = False
            ValueEditorItem29.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem29.MemberName = "PR_NUL"
            ValueEditorItem29.NumericValue = -1
            ValueEditorItem30.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem30.MemberName = "PR_LEVEL_0"
            ValueEditorItem30.NumericValue = 0
            ValueEditorItem31.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem31.MemberName = "PR_LEVEL_1"
            ValueEditorItem31.NumericValue = 1
            ValueEditorItem32.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem32.MemberName = "PR_LEVEL_2"
            ValueEditorItem32.NumericValue = 2
            ValueEditorItem33.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem33.MemberName = "PR_LEVEL_3"
            ValueEditorItem33.NumericValue = 3
            ValueEditorItem34.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem34.MemberName = "PR_1"
            ValueEditorItem34.NumericValue = 4
            ValueEditorItem35.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem35.MemberName = "PR_2"
            ValueEditorItem35.NumericValue = 5
            ValueEditorItem36.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem36.MemberName = "PR_3"
            ValueEditorItem36.NumericValue = 6
            ValueEditorItem37.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem37.MemberName = "PR_4"
            ValueEditorItem37.NumericValue = 7
            ValueEditorItem38.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem38.MemberName = "PR_6"
            ValueEditorItem38.NumericValue = 8
            ValueEditorItem39.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem39.MemberName = "PR_8"
            ValueEditorItem39.NumericValue = 9
            ValueEditorItem40.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem40.MemberName = "PR_10"
            ValueEditorItem40.NumericValue = 10
            ValueEditorItem41.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
            ValueEditorItem41.MemberName = "PR_16"
            ValueEditorItem41.NumericValue = 11
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem29)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem30)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem31)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem32)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem33)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem34)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem35)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem36)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem37)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem38)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem39)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem40)
            Me.veComInputConfigOffset0.CustomEnumItems.Add(ValueEditorItem41)
            Me.veComInputConfigOffset0.EditorLeft = 110
            Me.veComInputConfigOffset0.EditorSize = New System.Drawing.Size(100, 20)
            Me.veComInputConfigOffset0.FieldName = "Offset:"
            Me.veComInputConfigOffset0.Location = New System.Drawing.Point(6, 19)
            Me.veComInputConfigOffset0.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
            Me.veComInputConfigOffset0.Name = "veComInputConfigOffset0"
            Me.veComInputConfigOffset0.ObjectQuery = "Nodes(4)"
            Me.veComInputConfigOffset0.Size = New System.Drawing.Size(329, 22)
            Me.veComInputConfigOffset0.TabIndex = 0
            '
            'gbSetpoint
            '
            Me.gbSetpoint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbSetpoint.Controls.Add(Me.bfeHomePageFlag9)
            Me.gbSetpoint.Controls.Add(Me.bfeComInputConfigSetpointOffset1)
            Me.gbSetpoint.Controls.Add(Me.veComInputConfigMaxRange1)
            Me.gbSetpoint.Controls.Add(Me.veComInputConfigMinRange1)
            Me.gbSetpoint.Location = New System.Drawing.Point(3, 136)
            Me.gbSetpoint.Name = "gbSetpoint"
            Me.gbSetpoint.ObjectQuery = "GetRelationsAsSource():ToResource.OutputType=Setpoint/ToResource/ComInputConfig/R" & _
                "ootFieldNode"
            Me.gbSetpoint.Size = New System.Drawing.Size(411, 117)
            Me.gbSetpoint.TabIndex = 2
            Me.gbSetpoint.TabStop = False
            Me.gbSetpoint.Text = "Setpoint"
            '
            'bfeHomePageFlag9
            '
            Me.bfeHomePageFlag9.EditorLeft = 3
            Me.bfeHomePageFlag9.FieldNameVisible = False
            Me.bfeHomePageFlag9.InheritObject = False
            Me.bfeHomePageFlag9.LabelOn = "Setpoint read-only"
            Me.bfeHomePageFlag9.Location = New System.Drawing.Point(7, 19)
            Me.bfeHomePageFlag9.Name = "bfeHomePageFlag9"
            Me.bfeHomePageFlag9.ObjectQuery = "HomePageFlag/RootFieldNode/Nodes(9)"
            Me.bfeHomePageFlag9.OffValue = Braretix.Network.Win.Lon.BitFieldEditorOffValue.Custom
            Me.bfeHomePageFlag9.Size = New System.Drawing.Size(138, 16)
            Me.bfeHomePageFlag9.TabIndex = 0
            '
            'bfeComInputConfigSetpointOffset1
            '
            Me.bfeComInputConfigSetpointOffset1.EditorLeft = 110
            Me.bfeComInputConfigSetpointOffset1.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.CheckBox
            Me.bfeComInputConfigSetpointOffset1.FieldName = "Setpoint:"
            Me.bfeComInputConfigSetpointOffset1.LabelOff = "Absolute"
            Me.bfeComInputConfigSetpointOffset1.LabelOn = "Relative"
            Me.bfeComInputConfigSetpointOffset1.Location = New System.Drawing.Point(6, 41)
            Me.bfeComInputConfigSetpointOffset1.Name = "bfeComInputConfigSetpointOffset1"
            Me.bfeComInputConfigSetpointOffset1.ObjectQuery = "Nodes(8)"
            Me.bfeComInputConfigSetpointOffset1.Size = New System.Drawing.Size(250, 16)
            Me.bfeComInputConfigSetpointOffset1.TabIndex = 1
            '
            'veComInputConfigMaxRange1
            '
            Me.veComInputConfigMaxRange1.AllowComboEditing = False
            Me.veComInputConfigMaxRange1.EditorLeft = 110
            Me.veComInputConfigMaxRange1.EditorSize = New System.Drawing.Size(100, 20)
            Me.veComInputConfigMaxRange1.FieldName = "Max range:"
            Me.veComInputConfigMaxRange1.Location = New System.Drawing.Point(6, 88)
            Me.veComInputConfigMaxRange1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
            Me.veComInputConfigMaxRange1.MinimumValue = -273
            Me.veComInputConfigMaxRange1.Name = "veComInputConfigMaxRange1"
            Me.veComInputConfigMaxRange1.ObjectQuery = "Nodes(3)"
            Me.veComInputConfigMaxRange1.Size = New System.Drawing.Size(307, 22)
            Me.veComInputConfigMaxRange1.TabIndex = 3
            '
            'veComInputConfigMinRange1
            '
            Me.veComInputConfigMinRange1.AllowComboEditing = False
            Me.veComInputConfigMinRange1.EditorLeft = 110
            Me.veComInputConfigMinRange1.EditorSize = New System.Drawing.Size(100, 20)
            Me.veComInputConfigMinRange1.FieldName = "Min range:"
            Me.veComInputConfigMinRange1.Location = New System.Drawing.Point(6, 63)
            Me.veComInputConfigMinRange1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
            Me.veComInputConfigMinRange1.MinimumValue = -273
            Me.veComInputConfigMinRange1.Name = "veComInputConfigMinRange1"
            Me.veComInputConfigMinRange1.ObjectQuery = "Nodes(2)"
            Me.veComInputConfigMinRange1.Size = New System.Drawing.Size(307, 22)
            Me.veComInputConfigMinRange1.TabIndex = 2
            '
            'FlowLayoutPanel1
            '
            Me.FlowLayoutPanel1.Controls.Add(Me.btnFanSpeed)
            Me.FlowLayoutPanel1.Controls.Add(Me.btnHvacMode)
            Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 311)
            Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
            Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
            Me.FlowLayoutPanel1.Size = New System.Drawing.Size(270, 29)
            Me.FlowLayoutPanel1.TabIndex = 4
            '
            'btnFanSpeed
            '
            Me.btnFanSpeed.Image = CType(resources.GetObject("btnFanSpeed.Image"), System.Drawing.Image)
            Me.btnFanSpeed.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.btnFanSpeed.Location = New System.Drawing.Point(3, 3)
            Me.btnFanSpeed.Name = "btnFanSpeed"
            Me.btnFanSpeed.Size = New System.Drawing.Size(127, 23)
            Me.btnFanSpeed.TabIndex = 1
            Me.btnFanSpeed.Text = "Fan Speed Options"
            Me.btnFanSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnFanSpeed.UseVisualStyleBackColor = True
            '
            'btnHvacMode
            '
            Me.btnHvacMode.Image = CType(resources.GetObject("btnHvacMode.Image"), System.Drawing.Image)
            Me.btnHvacMode.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.btnHvacMode.Location = New System.Drawing.Point(136, 3)
            Me.btnHvacMode.Name = "btnHvacMode"
            Me.btnHvacMode.Size = New System.Drawing.Size(127, 23)
            Me.btnHvacMode.TabIndex = 0
            Me.btnHvacMode.Text = "Hvac Mode Options"
            Me.btnHvacMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnHvacMode.UseVisualStyleBackColor = True
            '
            'GroupBox3
            '
            Me.GroupBox3.Controls.Add(Me.bfeUseSiTempUnit)
            Me.GroupBox3.Location = New System.Drawing.Point(3, 259)
            Me.GroupBox3.Name = "GroupBox3"
            Me.GroupBox3.Size = New System.Drawing.Size(405, 46)
            Me.GroupBox3.TabIndex = 3
            Me.GroupBox3.TabStop = False
            Me.GroupBox3.Text = "Temperature Units"
            '
            'bfeUseSiTempUnit
            '
            Me.bfeUseSiTempUnit.EditorLeft = 3
            Me.bfeUseSiTempUnit.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.CheckBox
            Me.bfeUseSiTempUnit.FieldName = ""
            Me.bfeUseSiTempUnit.FieldNameVisible = False
            Me.bfeUseSiTempUnit.LabelOff = "U.S."
            Me.bfeUseSiTempUnit.LabelOn = "Metric"
            Me.bfeUseSiTempUnit.Location = New System.Drawing.Point(6, 19)
            Me.bfeUseSiTempUnit.Name = "bfeUseSiTempUnit"
            Me.bfeUseSiTempUnit.ObjectQuery = "UseSiTempUnit"
            Me.bfeUseSiTempUnit.Size = New System.Drawing.Size(399, 20)
            Me.bfeUseSiTempUnit.TabIndex = 0
            '
            'UltraTabPageControl1
            '
            Me.UltraTabPageControl1.Controls.Add(Me.Panel3)
            Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
            Me.UltraTabPageControl1.Size = New System.Drawing.Size(439, 364)
            '
            'Panel3
            '
            Me.Panel3.BackColor = System.Drawing.Color.Transparent
            Me.Panel3.Controls.Add(Me.FlowLayoutPanel2)
            Me.Panel3.Controls.Add(Me.bfeDisplayFlag0)
            Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel3.Location = New System.Drawing.Point(0, 0)
            Me.Panel3.Name = "Panel3"
            Me.Panel3.Padding = New System.Windows.Forms.Padding(8)
            Me.Panel3.Size = New System.Drawing.Size(439, 364)
            Me.Panel3.TabIndex = 0
            '
            'FlowLayoutPanel2
            '
            Me.FlowLayoutPanel2.Controls.Add(Me.gbScrollingDisplay)
            Me.FlowLayoutPanel2.Controls.Add(Me.gbStaticDisplay)
            Me.FlowLayoutPanel2.Controls.Add(Me.GroupBox2)
            Me.FlowLayoutPanel2.Controls.Add(Me.ogbCustomValues)
            Me.FlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
            Me.FlowLayoutPanel2.Location = New System.Drawing.Point(11, 37)
            Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
            Me.FlowLayoutPanel2.Size = New System.Drawing.Size(411, 417)
            Me.FlowLayoutPanel2.TabIndex = 6
            '
            'GroupBox2
            '
            Me.GroupBox2.Controls.Add(Me.Label2)
            Me.GroupBox2.Controls.Add(Me.Label1)
            Me.GroupBox2.Controls.Add(Me.txtWelcomeMessageTop)
            Me.GroupBox2.Controls.Add(Me.txtWelcomeMessageBottom)
            Me.GroupBox2.Location = New System.Drawing.Point(3, 212)
            Me.GroupBox2.Name = "GroupBox2"
            Me.GroupBox2.Size = New System.Drawing.Size(401, 73)
            Me.GroupBox2.TabIndex = 2
            Me.GroupBox2.TabStop = False
            Me.GroupBox2.Text = "Welcome Message"
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(6, 48)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(39, 13)
            Me.Label2.TabIndex = 2
            Me.Label2.Text = "Line 2:"
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(6, 22)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(39, 13)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "Line 1:"
            '
            'txtWelcomeMessageTop
            '
            Me.txtWelcomeMessageTop.Location = New System.Drawing.Point(53, 19)
            Me.txtWelcomeMessageTop.MaxLength = 8
            Me.txtWelcomeMessageTop.Name = "txtWelcomeMessageTop"
            Me.txtWelcomeMessageTop.Size = New System.Drawing.Size(167, 20)
            Me.txtWelcomeMessageTop.TabIndex = 1
            '
            'txtWelcomeMessageBottom
            '
            Me.txtWelcomeMessageBottom.Location = New System.Drawing.Point(53, 45)
            Me.txtWelcomeMessageBottom.MaxLength = 8
            Me.txtWelcomeMessageBottom.Name = "txtWelcomeMessageBottom"
            Me.txtWelcomeMessageBottom.Size = New System.Drawing.Size(167, 20)
            Me.txtWelcomeMessageBottom.TabIndex = 3
            '
            'bfeDisplayFlag0
            '
            CheckBoxlListItem1.ControlAction = Braretix.Win.CheckBoxControlAction.EnabledWhenChecked
            CheckBoxlListItem1.ControlItem = Me.ogbCustomValues
            CheckBoxlListItem2.ControlAction = Braretix.Win.CheckBoxControlAction.EnabledWhenChecked
            CheckBoxlListItem2.ControlItem = Me.gbScrollingDisplay
            CheckBoxlListItem3.ControlAction = Braretix.Win.CheckBoxControlAction.VisibleWhenChecked
            CheckBoxlListItem3.ControlItem = Me.gbStaticDisplay
            Me.bfeDisplayFlag0.ControlList.Add(CheckBoxlListItem1)
            Me.bfeDisplayFlag0.ControlList.Add(CheckBoxlListItem2)
            Me.bfeDisplayFlag0.ControlList.Add(CheckBoxlListItem3)
            Me.bfeDisplayFlag0.ControlListEnabled = True
            Me.bfeDisplayFlag0.EditorLeft = 3
            Me.bfeDisplayFlag0.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.CheckBox
            Me.bfeDisplayFlag0.FieldNameVisible = False
            Me.bfeDisplayFlag0.LabelOff = "Static display"
            Me.bfeDisplayFlag0.LabelOn = "Rolling display"
            Me.bfeDisplayFlag0.Location = New System.Drawing.Point(14, 11)
            Me.bfeDisplayFlag0.Name = "bfeDisplayFlag0"
            Me.bfeDisplayFlag0.ObjectQuery = "DisplayFlag/RootFieldNode/Nodes(0)"
            Me.bfeDisplayFlag0.Size = New System.Drawing.Size(405, 20)
            Me.bfeDisplayFlag0.TabIndex = 0
            '
            'UltraTabPageControl4
            '
            Me.UltraTabPageControl4.Controls.Add(Me.Panel4)
            Me.UltraTabPageControl4.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
            Me.UltraTabPageControl4.Size = New System.Drawing.Size(439, 364)
            '
            'Panel4
            '
            Me.Panel4.Controls.Add(Me.pnlHvacMode)
            Me.Panel4.Controls.Add(Me.objFanSpeed)
            Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel4.Location = New System.Drawing.Point(0, 0)
            Me.Panel4.Name = "Panel4"
            Me.Panel4.Size = New System.Drawing.Size(439, 364)
            Me.Panel4.TabIndex = 0
            '
            'pnlHvacMode
            '
            Me.pnlHvacMode.Controls.Add(Me.objHvacMode3)
            Me.pnlHvacMode.Controls.Add(Me.objHvacMode1)
            Me.pnlHvacMode.Controls.Add(Me.objHvacMode2)
            Me.pnlHvacMode.Location = New System.Drawing.Point(3, 116)
            Me.pnlHvacMode.Name = "pnlHvacMode"
            Me.pnlHvacMode.Size = New System.Drawing.Size(383, 148)
            Me.pnlHvacMode.TabIndex = 0
            Me.pnlHvacMode.ProgrammerVisible = False
            '
            'objHvacMode3
            '
            Me.objHvacMode3.Controls.Add(Me.bfeHvacModeFlag2_14)
            Me.objHvacMode3.Controls.Add(Me.bfeHvacModeFlag2_11)
            Me.objHvacMode3.Controls.Add(Me.bfeHvacModeFlag2_13)
            Me.objHvacMode3.Controls.Add(Me.bfeHvacModeFlag2_12)
            Me.objHvacMode3.Controls.Add(Me.bfeHvacModeFlag2_15)
            Me.objHvacMode3.Location = New System.Drawing.Point(252, 42)
            Me.objHvacMode3.Name = "objHvacMode3"
            Me.objHvacMode3.ObjectQuery = "HvacModeFlag2/RootFieldNode"
            Me.objHvacMode3.Size = New System.Drawing.Size(128, 99)
            Me.objHvacMode3.TabIndex = 9
            '
            'bfeHvacModeFlag2_14
            '
            Me.bfeHvacModeFlag2_14.EditorLeft = 3
            Me.bfeHvacModeFlag2_14.FieldNameVisible = False
            Me.bfeHvacModeFlag2_14.LabelOn = "Emergency steam"
            Me.bfeHvacModeFlag2_14.Location = New System.Drawing.Point(3, 21)
            Me.bfeHvacModeFlag2_14.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag2_14.Name = "bfeHvacModeFlag2_14"
            Me.bfeHvacModeFlag2_14.ObjectQuery = "Nodes(14)"
            Me.bfeHvacModeFlag2_14.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag2_14.TabIndex = 1
            '
            'bfeHvacModeFlag2_11
            '
            Me.bfeHvacModeFlag2_11.EditorLeft = 3
            Me.bfeHvacModeFlag2_11.FieldNameVisible = False
            Me.bfeHvacModeFlag2_11.LabelOn = "No load"
            Me.bfeHvacModeFlag2_11.Location = New System.Drawing.Point(3, 81)
            Me.bfeHvacModeFlag2_11.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag2_11.Name = "bfeHvacModeFlag2_11"
            Me.bfeHvacModeFlag2_11.ObjectQuery = "Nodes(11)"
            Me.bfeHvacModeFlag2_11.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag2_11.TabIndex = 4
            '
            'bfeHvacModeFlag2_13
            '
            Me.bfeHvacModeFlag2_13.EditorLeft = 3
            Me.bfeHvacModeFlag2_13.FieldNameVisible = False
            Me.bfeHvacModeFlag2_13.LabelOn = "Max cool"
            Me.bfeHvacModeFlag2_13.Location = New System.Drawing.Point(3, 41)
            Me.bfeHvacModeFlag2_13.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag2_13.Name = "bfeHvacModeFlag2_13"
            Me.bfeHvacModeFlag2_13.ObjectQuery = "Nodes(13)"
            Me.bfeHvacModeFlag2_13.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag2_13.TabIndex = 2
            '
            'bfeHvacModeFlag2_12
            '
            Me.bfeHvacModeFlag2_12.EditorLeft = 3
            Me.bfeHvacModeFlag2_12.FieldNameVisible = False
            Me.bfeHvacModeFlag2_12.LabelOn = "Hvac load "
            Me.bfeHvacModeFlag2_12.Location = New System.Drawing.Point(3, 61)
            Me.bfeHvacModeFlag2_12.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag2_12.Name = "bfeHvacModeFlag2_12"
            Me.bfeHvacModeFlag2_12.ObjectQuery = "Nodes(12)"
            Me.bfeHvacModeFlag2_12.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag2_12.TabIndex = 3
            '
            'bfeHvacModeFlag2_15
            '
            Me.bfeHvacModeFlag2_15.EditorLeft = 3
            Me.bfeHvacModeFlag2_15.FieldNameVisible = False
            Me.bfeHvacModeFlag2_15.LabelOn = "Emergency cool"
            Me.bfeHvacModeFlag2_15.Location = New System.Drawing.Point(3, 1)
            Me.bfeHvacModeFlag2_15.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag2_15.Name = "bfeHvacModeFlag2_15"
            Me.bfeHvacModeFlag2_15.ObjectQuery = "Nodes(15)"
            Me.bfeHvacModeFlag2_15.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag2_15.TabIndex = 0
            '
            'objHvacMode1
            '
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_08)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_15)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_03)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_12)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_11)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_14)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_07)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_09)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_04)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_05)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_02)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_06)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_13)
            Me.objHvacMode1.Controls.Add(Me.bfeHvacModeFlag1_10)
            Me.objHvacMode1.Location = New System.Drawing.Point(0, 0)
            Me.objHvacMode1.Name = "objHvacMode1"
            Me.objHvacMode1.ObjectQuery = "HvacModeFlag1/RootFieldNode"
            Me.objHvacMode1.Size = New System.Drawing.Size(247, 146)
            Me.objHvacMode1.TabIndex = 0
            '
            'bfeHvacModeFlag1_08
            '
            Me.bfeHvacModeFlag1_08.EditorLeft = 3
            Me.bfeHvacModeFlag1_08.FieldNameVisible = False
            Me.bfeHvacModeFlag1_08.LabelOn = "Test"
            Me.bfeHvacModeFlag1_08.Location = New System.Drawing.Point(129, 3)
            Me.bfeHvacModeFlag1_08.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_08.Name = "bfeHvacModeFlag1_08"
            Me.bfeHvacModeFlag1_08.ObjectQuery = "Nodes(8)"
            Me.bfeHvacModeFlag1_08.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_08.TabIndex = 1
            '
            'bfeHvacModeFlag1_15
            '
            Me.bfeHvacModeFlag1_15.EditorLeft = 3
            Me.bfeHvacModeFlag1_15.FieldNameVisible = False
            Me.bfeHvacModeFlag1_15.LabelOn = "Auto"
            Me.bfeHvacModeFlag1_15.Location = New System.Drawing.Point(3, 3)
            Me.bfeHvacModeFlag1_15.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_15.Name = "bfeHvacModeFlag1_15"
            Me.bfeHvacModeFlag1_15.ObjectQuery = "Nodes(15)"
            Me.bfeHvacModeFlag1_15.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_15.TabIndex = 0
            '
            'bfeHvacModeFlag1_03
            '
            Me.bfeHvacModeFlag1_03.EditorLeft = 3
            Me.bfeHvacModeFlag1_03.FieldNameVisible = False
            Me.bfeHvacModeFlag1_03.LabelOn = "Max heat"
            Me.bfeHvacModeFlag1_03.Location = New System.Drawing.Point(129, 103)
            Me.bfeHvacModeFlag1_03.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_03.Name = "bfeHvacModeFlag1_03"
            Me.bfeHvacModeFlag1_03.ObjectQuery = "Nodes(3)"
            Me.bfeHvacModeFlag1_03.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_03.TabIndex = 11
            '
            'bfeHvacModeFlag1_12
            '
            Me.bfeHvacModeFlag1_12.EditorLeft = 3
            Me.bfeHvacModeFlag1_12.FieldNameVisible = False
            Me.bfeHvacModeFlag1_12.LabelOn = "Cool"
            Me.bfeHvacModeFlag1_12.Location = New System.Drawing.Point(3, 63)
            Me.bfeHvacModeFlag1_12.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_12.Name = "bfeHvacModeFlag1_12"
            Me.bfeHvacModeFlag1_12.ObjectQuery = "Nodes(12)"
            Me.bfeHvacModeFlag1_12.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_12.TabIndex = 6
            '
            'bfeHvacModeFlag1_11
            '
            Me.bfeHvacModeFlag1_11.EditorLeft = 3
            Me.bfeHvacModeFlag1_11.FieldNameVisible = False
            Me.bfeHvacModeFlag1_11.LabelOn = "Night purge"
            Me.bfeHvacModeFlag1_11.Location = New System.Drawing.Point(3, 83)
            Me.bfeHvacModeFlag1_11.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_11.Name = "bfeHvacModeFlag1_11"
            Me.bfeHvacModeFlag1_11.ObjectQuery = "Nodes(11)"
            Me.bfeHvacModeFlag1_11.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_11.TabIndex = 8
            '
            'bfeHvacModeFlag1_14
            '
            Me.bfeHvacModeFlag1_14.EditorLeft = 3
            Me.bfeHvacModeFlag1_14.FieldNameVisible = False
            Me.bfeHvacModeFlag1_14.LabelOn = "Heat"
            Me.bfeHvacModeFlag1_14.Location = New System.Drawing.Point(3, 23)
            Me.bfeHvacModeFlag1_14.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_14.Name = "bfeHvacModeFlag1_14"
            Me.bfeHvacModeFlag1_14.ObjectQuery = "Nodes(14)"
            Me.bfeHvacModeFlag1_14.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_14.TabIndex = 2
            '
            'bfeHvacModeFlag1_07
            '
            Me.bfeHvacModeFlag1_07.EditorLeft = 3
            Me.bfeHvacModeFlag1_07.FieldNameVisible = False
            Me.bfeHvacModeFlag1_07.LabelOn = "Emergency heat"
            Me.bfeHvacModeFlag1_07.Location = New System.Drawing.Point(129, 23)
            Me.bfeHvacModeFlag1_07.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_07.Name = "bfeHvacModeFlag1_07"
            Me.bfeHvacModeFlag1_07.ObjectQuery = "Nodes(7)"
            Me.bfeHvacModeFlag1_07.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_07.TabIndex = 3
            '
            'bfeHvacModeFlag1_09
            '
            Me.bfeHvacModeFlag1_09.EditorLeft = 3
            Me.bfeHvacModeFlag1_09.FieldNameVisible = False
            Me.bfeHvacModeFlag1_09.LabelOn = "Off"
            Me.bfeHvacModeFlag1_09.Location = New System.Drawing.Point(3, 123)
            Me.bfeHvacModeFlag1_09.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_09.Name = "bfeHvacModeFlag1_09"
            Me.bfeHvacModeFlag1_09.ObjectQuery = "Nodes(9)"
            Me.bfeHvacModeFlag1_09.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_09.TabIndex = 12
            '
            'bfeHvacModeFlag1_04
            '
            Me.bfeHvacModeFlag1_04.EditorLeft = 3
            Me.bfeHvacModeFlag1_04.FieldNameVisible = False
            Me.bfeHvacModeFlag1_04.LabelOn = "Ice"
            Me.bfeHvacModeFlag1_04.Location = New System.Drawing.Point(129, 83)
            Me.bfeHvacModeFlag1_04.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_04.Name = "bfeHvacModeFlag1_04"
            Me.bfeHvacModeFlag1_04.ObjectQuery = "Nodes(4)"
            Me.bfeHvacModeFlag1_04.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_04.TabIndex = 9
            '
            'bfeHvacModeFlag1_05
            '
            Me.bfeHvacModeFlag1_05.EditorLeft = 3
            Me.bfeHvacModeFlag1_05.FieldNameVisible = False
            Me.bfeHvacModeFlag1_05.LabelOn = "Free cool"
            Me.bfeHvacModeFlag1_05.Location = New System.Drawing.Point(129, 63)
            Me.bfeHvacModeFlag1_05.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_05.Name = "bfeHvacModeFlag1_05"
            Me.bfeHvacModeFlag1_05.ObjectQuery = "Nodes(5)"
            Me.bfeHvacModeFlag1_05.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_05.TabIndex = 7
            '
            'bfeHvacModeFlag1_02
            '
            Me.bfeHvacModeFlag1_02.EditorLeft = 3
            Me.bfeHvacModeFlag1_02.FieldNameVisible = False
            Me.bfeHvacModeFlag1_02.LabelOn = "Economy"
            Me.bfeHvacModeFlag1_02.Location = New System.Drawing.Point(129, 123)
            Me.bfeHvacModeFlag1_02.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_02.Name = "bfeHvacModeFlag1_02"
            Me.bfeHvacModeFlag1_02.ObjectQuery = "Nodes(2)"
            Me.bfeHvacModeFlag1_02.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_02.TabIndex = 13
            '
            'bfeHvacModeFlag1_06
            '
            Me.bfeHvacModeFlag1_06.EditorLeft = 3
            Me.bfeHvacModeFlag1_06.FieldNameVisible = False
            Me.bfeHvacModeFlag1_06.LabelOn = "Fan only"
            Me.bfeHvacModeFlag1_06.Location = New System.Drawing.Point(129, 43)
            Me.bfeHvacModeFlag1_06.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_06.Name = "bfeHvacModeFlag1_06"
            Me.bfeHvacModeFlag1_06.ObjectQuery = "Nodes(6)"
            Me.bfeHvacModeFlag1_06.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_06.TabIndex = 5
            '
            'bfeHvacModeFlag1_13
            '
            Me.bfeHvacModeFlag1_13.EditorLeft = 3
            Me.bfeHvacModeFlag1_13.FieldNameVisible = False
            Me.bfeHvacModeFlag1_13.LabelOn = "Morning warmup"
            Me.bfeHvacModeFlag1_13.Location = New System.Drawing.Point(3, 43)
            Me.bfeHvacModeFlag1_13.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_13.Name = "bfeHvacModeFlag1_13"
            Me.bfeHvacModeFlag1_13.ObjectQuery = "Nodes(13)"
            Me.bfeHvacModeFlag1_13.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_13.TabIndex = 4
            '
            'bfeHvacModeFlag1_10
            '
            Me.bfeHvacModeFlag1_10.EditorLeft = 3
            Me.bfeHvacModeFlag1_10.FieldNameVisible = False
            Me.bfeHvacModeFlag1_10.LabelOn = "Precool"
            Me.bfeHvacModeFlag1_10.Location = New System.Drawing.Point(3, 103)
            Me.bfeHvacModeFlag1_10.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_10.Name = "bfeHvacModeFlag1_10"
            Me.bfeHvacModeFlag1_10.ObjectQuery = "Nodes(10)"
            Me.bfeHvacModeFlag1_10.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_10.TabIndex = 10
            '
            'objHvacMode2
            '
            Me.objHvacMode2.Controls.Add(Me.bfeHvacModeFlag1_01)
            Me.objHvacMode2.Controls.Add(Me.bfeHvacModeFlag1_00)
            Me.objHvacMode2.Location = New System.Drawing.Point(252, 0)
            Me.objHvacMode2.Name = "objHvacMode2"
            Me.objHvacMode2.ObjectQuery = "HvacModeFlag1/RootFieldNode"
            Me.objHvacMode2.Size = New System.Drawing.Size(128, 43)
            Me.objHvacMode2.TabIndex = 8
            '
            'bfeHvacModeFlag1_01
            '
            Me.bfeHvacModeFlag1_01.EditorLeft = 3
            Me.bfeHvacModeFlag1_01.FieldNameVisible = False
            Me.bfeHvacModeFlag1_01.LabelOn = "Dehumidification"
            Me.bfeHvacModeFlag1_01.Location = New System.Drawing.Point(3, 3)
            Me.bfeHvacModeFlag1_01.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_01.Name = "bfeHvacModeFlag1_01"
            Me.bfeHvacModeFlag1_01.ObjectQuery = "Nodes(1)"
            Me.bfeHvacModeFlag1_01.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_01.TabIndex = 0
            '
            'bfeHvacModeFlag1_00
            '
            Me.bfeHvacModeFlag1_00.EditorLeft = 3
            Me.bfeHvacModeFlag1_00.FieldNameVisible = False
            Me.bfeHvacModeFlag1_00.LabelOn = "Calibrate"
            Me.bfeHvacModeFlag1_00.Location = New System.Drawing.Point(3, 23)
            Me.bfeHvacModeFlag1_00.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeHvacModeFlag1_00.Name = "bfeHvacModeFlag1_00"
            Me.bfeHvacModeFlag1_00.ObjectQuery = "Nodes(0)"
            Me.bfeHvacModeFlag1_00.Size = New System.Drawing.Size(120, 16)
            Me.bfeHvacModeFlag1_00.TabIndex = 1
            '
            'objFanSpeed
            '
            Me.objFanSpeed.Controls.Add(Me.bfeFanSpeedFlag7)
            Me.objFanSpeed.Controls.Add(Me.bfeFanSpeedFlag4)
            Me.objFanSpeed.Controls.Add(Me.bfeFanSpeedFlag5)
            Me.objFanSpeed.Controls.Add(Me.bfeFanSpeedFlag6)
            Me.objFanSpeed.Controls.Add(Me.bfeFanSpeedFlag2)
            Me.objFanSpeed.Controls.Add(Me.bfeFanSpeedFlag3)
            Me.objFanSpeed.Location = New System.Drawing.Point(167, 3)
            Me.objFanSpeed.Name = "objFanSpeed"
            Me.objFanSpeed.ObjectQuery = "FanSpeedFlag/RootFieldNode"
            Me.objFanSpeed.Size = New System.Drawing.Size(78, 125)
            Me.objFanSpeed.TabIndex = 6
            Me.objFanSpeed.ProgrammerVisible = False
            '
            'bfeFanSpeedFlag7
            '
            Me.bfeFanSpeedFlag7.EditorLeft = 3
            Me.bfeFanSpeedFlag7.FieldNameVisible = False
            Me.bfeFanSpeedFlag7.LabelOn = "Auto"
            Me.bfeFanSpeedFlag7.Location = New System.Drawing.Point(3, 3)
            Me.bfeFanSpeedFlag7.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeFanSpeedFlag7.Name = "bfeFanSpeedFlag7"
            Me.bfeFanSpeedFlag7.ObjectQuery = "Nodes(7)"
            Me.bfeFanSpeedFlag7.Size = New System.Drawing.Size(69, 16)
            Me.bfeFanSpeedFlag7.TabIndex = 0
            '
            'bfeFanSpeedFlag4
            '
            Me.bfeFanSpeedFlag4.EditorLeft = 3
            Me.bfeFanSpeedFlag4.FieldNameVisible = False
            Me.bfeFanSpeedFlag4.LabelOn = "Medium"
            Me.bfeFanSpeedFlag4.Location = New System.Drawing.Point(3, 83)
            Me.bfeFanSpeedFlag4.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeFanSpeedFlag4.Name = "bfeFanSpeedFlag4"
            Me.bfeFanSpeedFlag4.ObjectQuery = "Nodes(4)"
            Me.bfeFanSpeedFlag4.Size = New System.Drawing.Size(69, 16)
            Me.bfeFanSpeedFlag4.TabIndex = 4
            '
            'bfeFanSpeedFlag5
            '
            Me.bfeFanSpeedFlag5.EditorLeft = 3
            Me.bfeFanSpeedFlag5.FieldNameVisible = False
            Me.bfeFanSpeedFlag5.LabelOn = "Low"
            Me.bfeFanSpeedFlag5.Location = New System.Drawing.Point(3, 63)
            Me.bfeFanSpeedFlag5.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeFanSpeedFlag5.Name = "bfeFanSpeedFlag5"
            Me.bfeFanSpeedFlag5.ObjectQuery = "Nodes(5)"
            Me.bfeFanSpeedFlag5.OffRadioButtonVisible = False
            Me.bfeFanSpeedFlag5.Size = New System.Drawing.Size(69, 16)
            Me.bfeFanSpeedFlag5.TabIndex = 3
            '
            'bfeFanSpeedFlag6
            '
            Me.bfeFanSpeedFlag6.EditorLeft = 3
            Me.bfeFanSpeedFlag6.FieldNameVisible = False
            Me.bfeFanSpeedFlag6.LabelOn = "Off"
            Me.bfeFanSpeedFlag6.Location = New System.Drawing.Point(3, 23)
            Me.bfeFanSpeedFlag6.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeFanSpeedFlag6.Name = "bfeFanSpeedFlag6"
            Me.bfeFanSpeedFlag6.ObjectQuery = "Nodes(6)"
            Me.bfeFanSpeedFlag6.Size = New System.Drawing.Size(69, 16)
            Me.bfeFanSpeedFlag6.TabIndex = 1
            '
            'bfeFanSpeedFlag2
            '
            Me.bfeFanSpeedFlag2.EditorLeft = 3
            Me.bfeFanSpeedFlag2.FieldNameVisible = False
            Me.bfeFanSpeedFlag2.Location = New System.Drawing.Point(3, 43)
            Me.bfeFanSpeedFlag2.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeFanSpeedFlag2.Name = "bfeFanSpeedFlag2"
            Me.bfeFanSpeedFlag2.ObjectQuery = "Nodes(2)"
            Me.bfeFanSpeedFlag2.Size = New System.Drawing.Size(69, 16)
            Me.bfeFanSpeedFlag2.TabIndex = 2
            '
            'bfeFanSpeedFlag3
            '
            Me.bfeFanSpeedFlag3.EditorLeft = 3
            Me.bfeFanSpeedFlag3.FieldNameVisible = False
            Me.bfeFanSpeedFlag3.LabelOn = "High"
            Me.bfeFanSpeedFlag3.Location = New System.Drawing.Point(3, 103)
            Me.bfeFanSpeedFlag3.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.bfeFanSpeedFlag3.Name = "bfeFanSpeedFlag3"
            Me.bfeFanSpeedFlag3.ObjectQuery = "Nodes(3)"
            Me.bfeFanSpeedFlag3.Size = New System.Drawing.Size(69, 16)
            Me.bfeFanSpeedFlag3.TabIndex = 5
            '
            'UltraTabPageControl7
            '
            Me.UltraTabPageControl7.Controls.Add(Me.Panel5)
            Me.UltraTabPageControl7.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabPageControl7.Name = "UltraTabPageControl7"
            Me.UltraTabPageControl7.Size = New System.Drawing.Size(433, 452)
            '
            'Panel5
            '
            Me.Panel5.BackColor = System.Drawing.Color.Transparent
            Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel5.Location = New System.Drawing.Point(0, 0)
            Me.Panel5.Name = "Panel5"
            Me.Panel5.Padding = New System.Windows.Forms.Padding(8)
            Me.Panel5.Size = New System.Drawing.Size(433, 452)
            Me.Panel5.TabIndex = 0
            '
            'UltraTabPageControl5
            '
            Me.UltraTabPageControl5.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabPageControl5.Name = "UltraTabPageControl5"
            Me.UltraTabPageControl5.Size = New System.Drawing.Size(547, 541)
            '
            'UltraTabPageControl6
            '
            Me.UltraTabPageControl6.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabPageControl6.Name = "UltraTabPageControl6"
            Me.UltraTabPageControl6.Size = New System.Drawing.Size(547, 541)
            '
            'objPanel
            '
            Me.objPanel.Controls.Add(Me.utcBalancingInterface)
            Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.objPanel.Location = New System.Drawing.Point(0, 0)
            Me.objPanel.Name = "objPanel"
            Me.objPanel.Padding = New System.Windows.Forms.Padding(8, 8, 8, 0)
            Me.objPanel.Size = New System.Drawing.Size(459, 398)
            Me.objPanel.TabIndex = 0
            '
            'utcBalancingInterface
            '
            Me.utcBalancingInterface.Controls.Add(UltraTabSharedControlsPage1)
            Me.utcBalancingInterface.Controls.Add(Me.utpKfactor)
            Me.utcBalancingInterface.Controls.Add(Me.UltraTabPageControl1)
            Me.utcBalancingInterface.Controls.Add(Me.UltraTabPageControl4)
            Me.utcBalancingInterface.Dock = System.Windows.Forms.DockStyle.Fill
            Me.utcBalancingInterface.Location = New System.Drawing.Point(8, 8)
            Me.utcBalancingInterface.Name = "utcBalancingInterface"
            Me.utcBalancingInterface.SharedControlsPage = UltraTabSharedControlsPage1
            Me.utcBalancingInterface.Size = New System.Drawing.Size(443, 390)
            Me.utcBalancingInterface.TabIndex = 0
            UltraTab2.TabPage = Me.utpKfactor
            UltraTab2.Text = "General"
            UltraTab3.TabPage = Me.UltraTabPageControl1
            UltraTab3.Text = "Display"
            UltraTab4.TabPage = Me.UltraTabPageControl4
            UltraTab4.Text = "Temp"
            UltraTab4.Visible = False
            Me.utcBalancingInterface.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab2, UltraTab3, UltraTab4})
            Me.utcBalancingInterface.TabStop = False
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(376, 10)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 1
            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOK.Location = New System.Drawing.Point(295, 10)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 0
            Me.btnOK.Text = "OK"
            Me.btnOK.UseVisualStyleBackColor = True
            '
            'UltraTabPageControl2
            '
            Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
            Me.UltraTabPageControl2.Size = New System.Drawing.Size(566, 529)
            '
            'UltraTabPageControl3
            '
            Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
            Me.UltraTabPageControl3.Size = New System.Drawing.Size(566, 529)
            '
            'Panel1
            '
            Me.Panel1.Controls.Add(Me.btnCancel)
            Me.Panel1.Controls.Add(Me.btnOK)
            Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.Panel1.Location = New System.Drawing.Point(0, 398)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(459, 42)
            Me.Panel1.TabIndex = 1
            '
            '_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left
            '
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.Name = "_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left"
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 440)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
            '
            'utmMain
            '
            Me.utmMain.DesignerFlags = 0
            Me.utmMain.DockWithinContainer = Me
            Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
            Me.utmMain.ShowFullMenusDelay = 500
            FanSpeedPopup.ControlName = "objFanSpeed"
            FanSpeedPopup.SharedPropsInternal.Caption = "FanSpeedPopup"
            HvacModePopup.ControlName = "pnlHvacMode"
            HvacModePopup.SharedPropsInternal.Caption = "HvacModePopup"
            Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {FanSpeedPopup, HvacModePopup})
            '
            '_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right
            '
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(459, 0)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.Name = "_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right"
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 440)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
            '
            '_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top
            '
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.Name = "_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top"
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(459, 0)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
            '
            '_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom
            '
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 440)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.Name = "_SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom"
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(459, 0)
            Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
            '
            'HelpProvider1
            '
            Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
            '
            'SmartSensorModuleConfiguration
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(459, 440)
            Me.Controls.Add(Me.objPanel)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left)
            Me.Controls.Add(Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right)
            Me.Controls.Add(Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top)
            Me.Controls.Add(Me._SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.HelpButton = True
            Me.HelpProvider1.SetHelpKeyword(Me, "138")
            Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "SmartSensorModuleConfiguration"
            Me.HelpProvider1.SetShowHelp(Me, True)
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Smart Sensor Module Configuration"
            Me.ogbCustomValues.ResumeLayout(False)
            Me.pnlCustom3.ResumeLayout(False)
            CType(Me.veCustomDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.veCustomUnits, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.veCustomNumberOfDecimals, System.ComponentModel.ISupportInitialize).EndInit()
            Me.gbScrollingDisplay.ResumeLayout(False)
            CType(Me.bfeDisplayFlag15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeDisplayFlag9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeDisplayFlag8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeDisplayFlag7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeDisplayFlag14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeDisplayFlag10, System.ComponentModel.ISupportInitialize).EndInit()
            Me.gbStaticDisplay.ResumeLayout(False)
            CType(Me.bfeHomePageFlag15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHomePageFlag14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHomePageFlag10, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utpKfactor.ResumeLayout(False)
            Me.Panel2.ResumeLayout(False)
            Me.TableLayoutPanel1.ResumeLayout(False)
            Me.gbDisplay.ResumeLayout(False)
            CType(Me.bfeHomePageFlag3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.veModuleType, System.ComponentModel.ISupportInitialize).EndInit()
            Me.gbSpaceTemp.ResumeLayout(False)
            CType(Me.veComInputConfigOffset0, System.ComponentModel.ISupportInitialize).EndInit()
            Me.gbSetpoint.ResumeLayout(False)
            CType(Me.bfeHomePageFlag9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeComInputConfigSetpointOffset1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.veComInputConfigMaxRange1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.veComInputConfigMinRange1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.FlowLayoutPanel1.ResumeLayout(False)
            Me.GroupBox3.ResumeLayout(False)
            CType(Me.bfeUseSiTempUnit, System.ComponentModel.ISupportInitialize).EndInit()
            Me.UltraTabPageControl1.ResumeLayout(False)
            Me.Panel3.ResumeLayout(False)
            Me.FlowLayoutPanel2.ResumeLayout(False)
            Me.GroupBox2.ResumeLayout(False)
            Me.GroupBox2.PerformLayout()
            CType(Me.bfeDisplayFlag0, System.ComponentModel.ISupportInitialize).EndInit()
            Me.UltraTabPageControl4.ResumeLayout(False)
            Me.Panel4.ResumeLayout(False)
            Me.pnlHvacMode.ResumeLayout(False)
            Me.objHvacMode3.ResumeLayout(False)
            CType(Me.bfeHvacModeFlag2_14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag2_11, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag2_13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag2_12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag2_15, System.ComponentModel.ISupportInitialize).EndInit()
            Me.objHvacMode1.ResumeLayout(False)
            CType(Me.bfeHvacModeFlag1_08, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_03, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_11, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_07, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_09, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_04, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_05, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_02, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_06, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_10, System.ComponentModel.ISupportInitialize).EndInit()
            Me.objHvacMode2.ResumeLayout(False)
            CType(Me.bfeHvacModeFlag1_01, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeHvacModeFlag1_00, System.ComponentModel.ISupportInitialize).EndInit()
            Me.objFanSpeed.ResumeLayout(False)
            CType(Me.bfeFanSpeedFlag7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeFanSpeedFlag4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeFanSpeedFlag5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeFanSpeedFlag6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeFanSpeedFlag2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.bfeFanSpeedFlag3, System.ComponentModel.ISupportInitialize).EndInit()
            Me.UltraTabPageControl7.ResumeLayout(False)
            Me.objPanel.ResumeLayout(False)
            CType(Me.utcBalancingInterface, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utcBalancingInterface.ResumeLayout(False)
            Me.Panel1.ResumeLayout(False)
            CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
