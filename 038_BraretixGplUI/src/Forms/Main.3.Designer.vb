Namespace Forms
Partial Class Main
    Inherits System.Windows.Forms.Form
	Implements Braretix.Win.IControlContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponentPart3()
		Dim StatusPanel89 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim StatusPanel90 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim StatusPanel91 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim StatusPanel92 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim StatusPanel93 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim StatusPanel94 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim DockAreaPane11 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedBottom, New System.Guid("ef9abd59-7596-43bb-9321-75fbfe7904b0"))
		Dim DockableControlPane11 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("b872044b-197f-4439-85c0-fc6fe3cfe8f1"), New System.Guid("18434a88-639b-4418-9d37-3c45d1e29f60"), -1, New System.Guid("ef9abd59-7596-43bb-9321-75fbfe7904b0"), 0)
		Dim Appearance74 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
		Dim DockableControlPane12 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("bbf3cfb3-f662-4e77-a7ee-74581bf8edef"), New System.Guid("8f65ee1b-2dd0-4e58-958d-a737f75be861"), -1, New System.Guid("ef9abd59-7596-43bb-9321-75fbfe7904b0"), 0)
		Dim Appearance75 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim DockableControlPane13 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("c4e093e9-1eb4-4991-bf5c-4c5638239be7"), New System.Guid("faab6dd7-8acb-491d-99bf-7a675567fb9d"), -1, New System.Guid("ef9abd59-7596-43bb-9321-75fbfe7904b0"), 0)
		Dim Appearance76 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim DockableControlPane14 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("92a51f58-e5dd-44d9-a17f-887047680a67"), New System.Guid("17a89260-b4cd-4125-8f16-29026b2b3c59"), -1, New System.Guid("ef9abd59-7596-43bb-9321-75fbfe7904b0"), 0)
		Dim Appearance77 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim DockAreaPane12 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("8578fcac-b410-4d3e-b5f5-05daf1a2e123"))
		Dim DockableControlPane15 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("186f7f42-d015-4308-bc19-2ea5f0a419a2"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("8578fcac-b410-4d3e-b5f5-05daf1a2e123"), -1)
		Dim Appearance78 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim DockableControlPane16 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("960bbf46-8fd8-411f-adcf-271648256131"), New System.Guid("561a5be9-f07f-486e-8766-fde1c5537925"), -1, New System.Guid("8578fcac-b410-4d3e-b5f5-05daf1a2e123"), 1)
		Dim Appearance79 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim DockAreaPane13 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, New System.Guid("acec4ac4-7b08-4504-8e5f-00da76cfdebe"))
		Dim DockableControlPane17 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("dab94534-f9e2-49de-b488-a09982a8db41"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("acec4ac4-7b08-4504-8e5f-00da76cfdebe"), -1)
		Dim Appearance80 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim DockableControlPane18 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("55a67108-0344-495f-bebe-81930ca2ef4e"), New System.Guid("df9a4a6c-7732-41ae-be0c-9b4eeff728e4"), -1, New System.Guid("acec4ac4-7b08-4504-8e5f-00da76cfdebe"), 0)
		Dim Appearance81 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim DockAreaPane14 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("8f65ee1b-2dd0-4e58-958d-a737f75be861"))
		Dim DockAreaPane15 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("faab6dd7-8acb-491d-99bf-7a675567fb9d"))
		Dim DockAreaPane16 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("18434a88-639b-4418-9d37-3c45d1e29f60"))
		Dim DockAreaPane17 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("df9a4a6c-7732-41ae-be0c-9b4eeff728e4"))
		Dim DockAreaPane18 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("561a5be9-f07f-486e-8766-fde1c5537925"))
		Dim DockAreaPane19 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("17a89260-b4cd-4125-8f16-29026b2b3c59"))
		Dim Appearance82 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim Appearance83 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Me._Form1_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
		Me._Form1_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
		Me._Form1_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
		Me._Form1_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Form1_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 8
		Me._Form1_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(1027, 164)
		Me._Form1_Toolbars_Dock_Area_Right.Name = "_Form1_Toolbars_Dock_Area_Right"
		Me._Form1_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(8, 497)
		Me._Form1_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
		Me._Form1_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
		Me._Form1_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
		Me._Form1_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
		Me._Form1_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Form1_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
		Me._Form1_Toolbars_Dock_Area_Top.Name = "_Form1_Toolbars_Dock_Area_Top"
		Me._Form1_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(1035, 164)
		Me._Form1_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
		Me._Form1_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
		Me._Form1_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
		Me._Form1_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
		Me._Form1_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Form1_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 661)
		Me._Form1_Toolbars_Dock_Area_Bottom.Name = "_Form1_Toolbars_Dock_Area_Bottom"
		Me._Form1_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(1035, 0)
		Me._Form1_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
		Me.usbMain.BorderStylePanel = Infragistics.Win.UIElementBorderStyle.Solid
		Me.usbMain.Location = New System.Drawing.Point(0, 661)
		Me.usbMain.Name = "usbMain"
		StatusPanel89.Key = "Info"
		StatusPanel89.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
		StatusPanel90.Key = "Extra1"
		StatusPanel90.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StatusText
		StatusPanel90.Visible = False
		StatusPanel91.Key = "DebuggingState"
		StatusPanel91.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StatusText
		StatusPanel91.Visible = False
		StatusPanel91.Width = 64
		StatusPanel92.Key = "ServerStatus"
		StatusPanel92.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StatusText
		StatusPanel93.Key = "NetworkInterface"
		StatusPanel93.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
		StatusPanel93.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StatusText
		StatusPanel93.Visible = False
		StatusPanel94.Key = "DeviceStatus"
		StatusPanel94.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StatusText
		Me.usbMain.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {StatusPanel89, StatusPanel90, StatusPanel91, StatusPanel92, StatusPanel93, StatusPanel94})
		Me.usbMain.Size = New System.Drawing.Size(1035, 23)
		Me.usbMain.TabIndex = 6
		Me.usbMain.ViewStyle = Infragistics.Win.UltraWinStatusBar.ViewStyle.Office2007
		Me.udmMain.AnimationSpeed = Infragistics.Win.UltraWinDock.AnimationSpeed.Fast
		Me.udmMain.AutoHideDelay = 250
		Me.udmMain.CompressUnpinnedTabs = False
		DockAreaPane11.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
		DockAreaPane11.DockedBefore = New System.Guid("8578fcac-b410-4d3e-b5f5-05daf1a2e123")
		DockableControlPane11.Control = Me.rtbOutput
		DockableControlPane11.FlyoutSize = New System.Drawing.Size(-1, 202)
		DockableControlPane11.OriginalControlBounds = New System.Drawing.Rectangle(297, 371, 100, 96)
		DockableControlPane11.Pinned = False
		Appearance74.Image = CType(resources.GetObject("Appearance1.Image"), Object)
		DockableControlPane11.Settings.TabAppearance = Appearance74
		DockableControlPane11.Size = New System.Drawing.Size(100, 100)
		DockableControlPane11.Text = "Output"
		DockableControlPane12.Control = Me.lvwStatistics
		DockableControlPane12.FlyoutSize = New System.Drawing.Size(-1, 211)
		DockableControlPane12.OriginalControlBounds = New System.Drawing.Rectangle(319, 348, 121, 97)
		DockableControlPane12.Pinned = False
		Appearance75.Image = CType(resources.GetObject("Appearance2.Image"), Object)
		DockableControlPane12.Settings.TabAppearance = Appearance75
		DockableControlPane12.Size = New System.Drawing.Size(100, 100)
		DockableControlPane12.Text = "Statistics"
		DockableControlPane13.Control = Me.resourcesViewer
		DockableControlPane13.FlyoutSize = New System.Drawing.Size(-1, 313)
		DockableControlPane13.OriginalControlBounds = New System.Drawing.Rectangle(21, 151, 899, 160)
		DockableControlPane13.Pinned = False
		Appearance76.Image = CType(resources.GetObject("Appearance3.Image"), Object)
		DockableControlPane13.Settings.TabAppearance = Appearance76
		DockableControlPane13.Size = New System.Drawing.Size(100, 100)
		DockableControlPane13.Text = "Resource Viewer"
		DockableControlPane14.Control = Me.searchTreeView
		DockableControlPane14.FlyoutSize = New System.Drawing.Size(-1, 188)
		DockableControlPane14.OriginalControlBounds = New System.Drawing.Rectangle(137, 238, 551, 159)
		DockableControlPane14.Pinned = False
		Appearance77.Image = CType(resources.GetObject("Appearance4.Image"), Object)
		DockableControlPane14.Settings.TabAppearance = Appearance77
		DockableControlPane14.Size = New System.Drawing.Size(100, 100)
		DockableControlPane14.Text = "Search Results"
		DockAreaPane11.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane11, DockableControlPane12, DockableControlPane13, DockableControlPane14})
		DockAreaPane11.SelectedTabIndex = 2
		DockAreaPane11.Size = New System.Drawing.Size(977, 188)
		DockAreaPane12.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
		DockAreaPane12.DockedBefore = New System.Guid("acec4ac4-7b08-4504-8e5f-00da76cfdebe")
		DockableControlPane15.Control = Me.projectExplorer
		DockableControlPane15.FlyoutSize = New System.Drawing.Size(199, -1)
		DockableControlPane15.OriginalControlBounds = New System.Drawing.Rectangle(482, 199, 121, 97)
		DockableControlPane15.Pinned = False
		Appearance78.Image = CType(resources.GetObject("Appearance5.Image"), Object)
		DockableControlPane15.Settings.TabAppearance = Appearance78
		DockableControlPane15.Size = New System.Drawing.Size(100, 100)
		DockableControlPane15.Text = "Project Explorer"
		DockableControlPane16.Control = Me.propertyEditor
		DockableControlPane16.FlyoutSize = New System.Drawing.Size(241, -1)
		DockableControlPane16.OriginalControlBounds = New System.Drawing.Rectangle(476, 133, 130, 249)
		DockableControlPane16.Pinned = False
		Appearance79.Image = CType(resources.GetObject("Appearance6.Image"), Object)
		DockableControlPane16.Settings.TabAppearance = Appearance79
		DockableControlPane16.Size = New System.Drawing.Size(100, 100)
		DockableControlPane16.Text = "Properties"
		DockAreaPane12.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane15, DockableControlPane16})
		DockAreaPane12.SelectedTabIndex = 1
		DockAreaPane12.Size = New System.Drawing.Size(199, 448)
		DockAreaPane13.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
		DockAreaPane13.DockedBefore = New System.Guid("8f65ee1b-2dd0-4e58-958d-a737f75be861")
		DockableControlPane17.Control = Me.toolbox
		DockableControlPane17.FlyoutSize = New System.Drawing.Size(197, -1)
		DockableControlPane17.OriginalControlBounds = New System.Drawing.Rectangle(336, 185, 175, 230)
		DockableControlPane17.Pinned = False
		Appearance80.Image = CType(resources.GetObject("Appearance7.Image"), Object)
		DockableControlPane17.Settings.TabAppearance = Appearance80
		DockableControlPane17.Size = New System.Drawing.Size(100, 100)
		DockableControlPane17.Text = "Toolbox"
		DockableControlPane18.Control = Me.codeLibraryManager
		DockableControlPane18.FlyoutSize = New System.Drawing.Size(245, -1)
		DockableControlPane18.OriginalControlBounds = New System.Drawing.Rectangle(157, 107, 231, 345)
		DockableControlPane18.Pinned = False
		Appearance81.Image = CType(resources.GetObject("Appearance8.Image"), Object)
		DockableControlPane18.Settings.TabAppearance = Appearance81
		DockableControlPane18.Size = New System.Drawing.Size(100, 100)
		DockableControlPane18.Text = "Code Library"
		DockAreaPane13.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane17, DockableControlPane18})
		DockAreaPane13.SelectedTabIndex = 1
		DockAreaPane13.Size = New System.Drawing.Size(200, 483)
		DockAreaPane14.DockedBefore = New System.Guid("faab6dd7-8acb-491d-99bf-7a675567fb9d")
		DockAreaPane14.FloatingLocation = New System.Drawing.Point(465, 490)
		DockAreaPane14.Size = New System.Drawing.Size(750, 131)
		DockAreaPane15.DockedBefore = New System.Guid("18434a88-639b-4418-9d37-3c45d1e29f60")
		DockAreaPane15.FloatingLocation = New System.Drawing.Point(538, 514)
		DockAreaPane15.Size = New System.Drawing.Size(750, 95)
		DockAreaPane16.DockedBefore = New System.Guid("df9a4a6c-7732-41ae-be0c-9b4eeff728e4")
		DockAreaPane16.FloatingLocation = New System.Drawing.Point(64, 535)
		DockAreaPane16.Size = New System.Drawing.Size(750, 95)
		DockAreaPane17.DockedBefore = New System.Guid("561a5be9-f07f-486e-8766-fde1c5537925")
		DockAreaPane17.FloatingLocation = New System.Drawing.Point(500, 245)
		DockAreaPane17.Size = New System.Drawing.Size(245, 448)
		DockAreaPane18.DockedBefore = New System.Guid("17a89260-b4cd-4125-8f16-29026b2b3c59")
		DockAreaPane18.FloatingLocation = New System.Drawing.Point(622, 402)
		DockAreaPane18.Size = New System.Drawing.Size(229, 532)
		DockAreaPane19.FloatingLocation = New System.Drawing.Point(40, 521)
		DockAreaPane19.Size = New System.Drawing.Size(750, 148)
		Me.udmMain.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane11, DockAreaPane12, DockAreaPane13, DockAreaPane14, DockAreaPane15, DockAreaPane16, DockAreaPane17, DockAreaPane18, DockAreaPane19})
		Me.udmMain.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.ExactWindow
		Me.udmMain.HostControl = Me
		Appearance82.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(219, Byte), Integer))
		Appearance82.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(83, Byte), Integer))
		Appearance82.BackGradientStyle = Infragistics.Win.GradientStyle.GlassTop37
		Me.udmMain.NavigatorSettings.SelectedItemAppearance = Appearance82
		Me.udmMain.SettingsKey = "Main.udmMain"
		Me.udmMain.WindowStyle = Infragistics.Win.UltraWinDock.WindowStyle.Office2007
		Me._Form1UnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
		Me._Form1UnpinnedTabAreaLeft.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._Form1UnpinnedTabAreaLeft.Location = New System.Drawing.Point(8, 164)
		Me._Form1UnpinnedTabAreaLeft.Name = "_Form1UnpinnedTabAreaLeft"
		Me._Form1UnpinnedTabAreaLeft.Owner = Me.udmMain
		Me._Form1UnpinnedTabAreaLeft.Size = New System.Drawing.Size(21, 497)
		Me._Form1UnpinnedTabAreaLeft.TabIndex = 7
		Me._Form1UnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
		Me._Form1UnpinnedTabAreaRight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._Form1UnpinnedTabAreaRight.Location = New System.Drawing.Point(1006, 164)
		Me._Form1UnpinnedTabAreaRight.Name = "_Form1UnpinnedTabAreaRight"
		Me._Form1UnpinnedTabAreaRight.Owner = Me.udmMain
		Me._Form1UnpinnedTabAreaRight.Size = New System.Drawing.Size(21, 497)
		Me._Form1UnpinnedTabAreaRight.TabIndex = 8
		Me._Form1UnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
		Me._Form1UnpinnedTabAreaTop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._Form1UnpinnedTabAreaTop.Location = New System.Drawing.Point(29, 164)
		Me._Form1UnpinnedTabAreaTop.Name = "_Form1UnpinnedTabAreaTop"
		Me._Form1UnpinnedTabAreaTop.Owner = Me.udmMain
		Me._Form1UnpinnedTabAreaTop.Size = New System.Drawing.Size(977, 0)
		Me._Form1UnpinnedTabAreaTop.TabIndex = 9
		Me._Form1UnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
		Me._Form1UnpinnedTabAreaBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._Form1UnpinnedTabAreaBottom.Location = New System.Drawing.Point(29, 640)
		Me._Form1UnpinnedTabAreaBottom.Name = "_Form1UnpinnedTabAreaBottom"
		Me._Form1UnpinnedTabAreaBottom.Owner = Me.udmMain
		Me._Form1UnpinnedTabAreaBottom.Size = New System.Drawing.Size(977, 21)
		Me._Form1UnpinnedTabAreaBottom.TabIndex = 10
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow3)
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow9)
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow5)
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow10)
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow2)
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow4)
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow1)
		Me._Form1AutoHideControl.Controls.Add(Me.DockableWindow8)
		Me._Form1AutoHideControl.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._Form1AutoHideControl.Location = New System.Drawing.Point(946, 189)
		Me._Form1AutoHideControl.Name = "_Form1AutoHideControl"
		Me._Form1AutoHideControl.Owner = Me.udmMain
		Me._Form1AutoHideControl.Size = New System.Drawing.Size(60, 451)
		Me._Form1AutoHideControl.TabIndex = 11
		Me.DockableWindow3.Controls.Add(Me.rtbOutput)
		Me.DockableWindow3.Location = New System.Drawing.Point(5, 0)
		Me.DockableWindow3.Name = "DockableWindow3"
		Me.DockableWindow3.Owner = Me.udmMain
		Me.DockableWindow3.Size = New System.Drawing.Size(199, 476)
		Me.DockableWindow3.TabIndex = 81
		Me.DockableWindow9.Controls.Add(Me.lvwStatistics)
		Me.DockableWindow9.Location = New System.Drawing.Point(0, 5)
		Me.DockableWindow9.Name = "DockableWindow9"
		Me.DockableWindow9.Owner = Me.udmMain
		Me.DockableWindow9.Size = New System.Drawing.Size(197, 480)
		Me.DockableWindow9.TabIndex = 82
		Me.DockableWindow5.Controls.Add(Me.resourcesViewer)
		Me.DockableWindow5.Location = New System.Drawing.Point(0, 5)
		Me.DockableWindow5.Name = "DockableWindow5"
		Me.DockableWindow5.Owner = Me.udmMain
		Me.DockableWindow5.Size = New System.Drawing.Size(985, 313)
		Me.DockableWindow5.TabIndex = 83
		Me.DockableWindow10.Controls.Add(Me.searchTreeView)
		Me.DockableWindow10.Location = New System.Drawing.Point(0, 0)
		Me.DockableWindow10.Name = "DockableWindow10"
		Me.DockableWindow10.Owner = Me.udmMain
		Me.DockableWindow10.Size = New System.Drawing.Size(245, 480)
		Me.DockableWindow10.TabIndex = 84
		Me.DockableWindow2.Controls.Add(Me.projectExplorer)
		Me.DockableWindow2.Location = New System.Drawing.Point(-10000, 0)
		Me.DockableWindow2.Name = "DockableWindow2"
		Me.DockableWindow2.Owner = Me.udmMain
		Me.DockableWindow2.Size = New System.Drawing.Size(199, 451)
		Me.DockableWindow2.TabIndex = 85
		Me.DockableWindow4.Controls.Add(Me.propertyEditor)
		Me.DockableWindow4.Location = New System.Drawing.Point(-10000, 5)
		Me.DockableWindow4.Name = "DockableWindow4"
		Me.DockableWindow4.Owner = Me.udmMain
		Me.DockableWindow4.Size = New System.Drawing.Size(241, 476)
		Me.DockableWindow4.TabIndex = 86
		Me.DockableWindow1.Controls.Add(Me.toolbox)
		Me.DockableWindow1.Location = New System.Drawing.Point(0, 0)
		Me.DockableWindow1.Name = "DockableWindow1"
		Me.DockableWindow1.Owner = Me.udmMain
		Me.DockableWindow1.Size = New System.Drawing.Size(199, 451)
		Me.DockableWindow1.TabIndex = 87
		Me.DockableWindow8.Controls.Add(Me.codeLibraryManager)
		Me.DockableWindow8.Location = New System.Drawing.Point(0, 5)
		Me.DockableWindow8.Name = "DockableWindow8"
		Me.DockableWindow8.Owner = Me.udmMain
		Me.DockableWindow8.Size = New System.Drawing.Size(241, 451)
		Me.DockableWindow8.TabIndex = 88
		Me.mdiManager.MdiParent = Me
		Appearance83.Tag = "7"
		Me.mdiManager.SplitterAppearance = Appearance83
		Me.mdiManager.TabGroupSettings.CloseButtonLocation = Infragistics.Win.UltraWinTabs.TabCloseButtonLocation.BeforeTabs
		Me.mdiManager.TabGroupSettings.ScrollButtons = Infragistics.Win.UltraWinTabbedMdi.DefaultableTabScrollButtons.Rightmost
		Me.mdiManager.TabGroupSettings.ScrollButtonTypes = Infragistics.Win.UltraWinTabs.ScrollButtonTypes.PreviousNextArrow
		Me.mdiManager.TabSettings.DisplayFormIcon = Infragistics.Win.DefaultableBoolean.[True]
		Me.mdiManager.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2007
		Me.WindowDockingArea3.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.WindowDockingArea3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea3.Location = New System.Drawing.Point(4, 157)
		Me.WindowDockingArea3.Name = "WindowDockingArea3"
		Me.WindowDockingArea3.Owner = Me.udmMain
		Me.WindowDockingArea3.Size = New System.Drawing.Size(977, 193)
		Me.WindowDockingArea3.TabIndex = 0
		Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Right
		Me.WindowDockingArea1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea1.Location = New System.Drawing.Point(0, 74)
		Me.WindowDockingArea1.Name = "WindowDockingArea1"
		Me.WindowDockingArea1.Owner = Me.udmMain
		Me.WindowDockingArea1.Size = New System.Drawing.Size(204, 448)
		Me.WindowDockingArea1.TabIndex = 75
		Me.WindowDockingArea5.Dock = System.Windows.Forms.DockStyle.Left
		Me.WindowDockingArea5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea5.Location = New System.Drawing.Point(4, 4)
		Me.WindowDockingArea5.Name = "WindowDockingArea5"
		Me.WindowDockingArea5.Owner = Me.udmMain
		Me.WindowDockingArea5.Size = New System.Drawing.Size(205, 483)
		Me.WindowDockingArea5.TabIndex = 0
		Me.WindowDockingArea9.Dock = System.Windows.Forms.DockStyle.Fill
		Me.WindowDockingArea9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea9.Location = New System.Drawing.Point(29, 447)
		Me.WindowDockingArea9.Name = "WindowDockingArea9"
		Me.WindowDockingArea9.Owner = Me.udmMain
		Me.WindowDockingArea9.Size = New System.Drawing.Size(750, 131)
		Me.WindowDockingArea9.TabIndex = 0
		Me.WindowDockingArea4.Dock = System.Windows.Forms.DockStyle.Fill
		Me.WindowDockingArea4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea4.Location = New System.Drawing.Point(21, 350)
		Me.WindowDockingArea4.Name = "WindowDockingArea4"
		Me.WindowDockingArea4.Owner = Me.udmMain
		Me.WindowDockingArea4.Size = New System.Drawing.Size(750, 95)
		Me.WindowDockingArea4.TabIndex = 24
		Me.WindowDockingArea2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.WindowDockingArea2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea2.Location = New System.Drawing.Point(21, 350)
		Me.WindowDockingArea2.Name = "WindowDockingArea2"
		Me.WindowDockingArea2.Owner = Me.udmMain
		Me.WindowDockingArea2.Size = New System.Drawing.Size(750, 95)
		Me.WindowDockingArea2.TabIndex = 0
		Me.WindowDockingArea8.Dock = System.Windows.Forms.DockStyle.Fill
		Me.WindowDockingArea8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea8.Location = New System.Drawing.Point(4, 4)
		Me.WindowDockingArea8.Name = "WindowDockingArea8"
		Me.WindowDockingArea8.Owner = Me.udmMain
		Me.WindowDockingArea8.Size = New System.Drawing.Size(245, 448)
		Me.WindowDockingArea8.TabIndex = 0
		Me.WindowDockingArea7.Dock = System.Windows.Forms.DockStyle.Fill
		Me.WindowDockingArea7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea7.Location = New System.Drawing.Point(588, 74)
		Me.WindowDockingArea7.Name = "WindowDockingArea7"
		Me.WindowDockingArea7.Owner = Me.udmMain
		Me.WindowDockingArea7.Size = New System.Drawing.Size(229, 532)
		Me.WindowDockingArea7.TabIndex = 0
		Me.WindowDockingArea10.Dock = System.Windows.Forms.DockStyle.Fill
		Me.WindowDockingArea10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WindowDockingArea10.Location = New System.Drawing.Point(4, 4)
		Me.WindowDockingArea10.Name = "WindowDockingArea10"
		Me.WindowDockingArea10.Owner = Me.udmMain
		Me.WindowDockingArea10.Size = New System.Drawing.Size(750, 148)
		Me.WindowDockingArea10.TabIndex = 0
		'
		'UltraToolTipManager1
		'
		Me.UltraToolTipManager1.ContainingControl = Me
		'
		'Main
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1035, 684)
		Me.Controls.Add(Me._Form1AutoHideControl)
		Me.Controls.Add(Me.WindowDockingArea3)
		Me.Controls.Add(Me.WindowDockingArea1)
		Me.Controls.Add(Me.WindowDockingArea5)
		Me.Controls.Add(Me._Form1UnpinnedTabAreaTop)
		Me.Controls.Add(Me._Form1UnpinnedTabAreaBottom)
		Me.Controls.Add(Me._Form1UnpinnedTabAreaLeft)
		Me.Controls.Add(Me._Form1UnpinnedTabAreaRight)
		Me.Controls.Add(Me._Form1_Toolbars_Dock_Area_Left)
		Me.Controls.Add(Me._Form1_Toolbars_Dock_Area_Right)
		Me.Controls.Add(Me._Form1_Toolbars_Dock_Area_Bottom)
		Me.Controls.Add(Me.usbMain)
		Me.Controls.Add(Me._Form1_Toolbars_Dock_Area_Top)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.IsMdiContainer = True
		Me.Name = "Main"
		Me.Text = "Braretix Controls Graphical Programming Tool"
		CType(Me.searchTreeView, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.projectExplorer, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.usbMain, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.udmMain, System.ComponentModel.ISupportInitialize).EndInit()
		Me._Form1AutoHideControl.ResumeLayout(False)
		Me.DockableWindow3.ResumeLayout(False)
		Me.DockableWindow9.ResumeLayout(False)
		Me.DockableWindow5.ResumeLayout(False)
		Me.DockableWindow10.ResumeLayout(False)
		Me.DockableWindow2.ResumeLayout(False)
		Me.DockableWindow4.ResumeLayout(False)
		Me.DockableWindow1.ResumeLayout(False)
		Me.DockableWindow8.ResumeLayout(False)
		CType(Me.mdiManager, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
