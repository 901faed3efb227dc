Imports System.ComponentModel

Namespace Forms
Partial Class Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container()
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Override3 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Override4 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Override5 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Override6 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim BackstageOptionsButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Options")
        Dim BackstageQuitButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Quit")
        Dim BackstageNewButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewProject")
        Dim BackstageCloseButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CloseProject")
        Dim BackstageSavePopup As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("SavePopup")
        Dim BackstageImportPopup As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("ImportPopup")
        Dim BackstageConvertProjectPopup As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("ConvertProjectPopup")
        Dim BackstagePrintPopup As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("PrintPopup")
        Dim RecentProjectsConnectButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ConnectToServer")
        Dim RecentProjectsFillerButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SpaceFiller1")
        Dim RecentProjectsListLabel As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("RecentProjectsLabel")
        Dim RecentProjectsList As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("RecentProjectList")
        Dim RecentProjectsClearMruListButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearMruList")
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim DrawingToolsContextualTabGroup As Infragistics.Win.UltraWinToolbars.ContextualTabGroup = New Infragistics.Win.UltraWinToolbars.ContextualTabGroup("DrawingTools")
        Dim HomeTabItem As Infragistics.Win.UltraWinToolbars.RibbonTab = New Infragistics.Win.UltraWinToolbars.RibbonTab("Home")
        Dim ClipboardToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Clipboard")
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim CopyButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim CutButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
        Dim PasteButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim EditingToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Editing")
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UndoButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Undo")
        Dim RedoButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Redo")
        Dim DeleteButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim DuplicateButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Duplicate")
        Dim SelectAllButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectAll")
        Dim AutoIncrementNumberToggleButton As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("AutoIncrementNumber", "")
        Dim FindButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Find")
        Dim ReplaceButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Replace")
        Dim ProjectToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Project")
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ProjectAddPopupMenu As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Add")
        Dim BuildProjectButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BuildProject")
        Dim ProjectSendToDeviceButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SendToDevice")
        Dim SynchronizeButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Synchronize")
        Dim ProjectWorkOfflinePopup As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("WorkOffline")
        Dim DebuggingToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Debugging")
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim StartDebuggingButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("StartDebugging")
        Dim StopDebuggingButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("StopDebugging")
        Dim GenerateDebugToggleButton As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GenerateDebug", "")
        Dim RoundDebugValuesToggleButton As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("RoundDebugValues", "")
        Dim ClearDebugValuesButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearDebugValues")
        Dim DrawingTabItem As Infragistics.Win.UltraWinToolbars.RibbonTab = New Infragistics.Win.UltraWinToolbars.RibbonTab("Drawing")
        Dim AlignmentToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Alignment")
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim AlignBottomsButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlignBottoms")
        Dim AlignCentersButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlignCenters")
        Dim AlignLeftsButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlignLefts")
        Dim AlignMiddlesButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlignMiddles")
        Dim AlignRightsButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlignRights")
        Dim AlignTopsButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlignTops")
        Dim DistributionToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Distribution")
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim HorizontalSpacingEqualButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HorizontalSpacingEqual")
        Dim VerticalSpacingEqualButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("VerticalSpacingEqual")
        Dim SizeToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Size")
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim SameWidthButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SameWidth")
        Dim ViewTabItem As Infragistics.Win.UltraWinToolbars.RibbonTab = New Infragistics.Win.UltraWinToolbars.RibbonTab("View")
        Dim ZoomToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Zoom")
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ZoomInButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomIn")
        Dim ZoomPopupMenu As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Zoom")
        Dim ZoomOutButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomOut")
        Dim FullScreenToggleButton As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("FullScreen", "")
        Dim ShowHideToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("ShowHide")
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ThumbnailToggleButton As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Thumbnail", "")
        Dim GridlinesToggleButton As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Gridlines", "")
        Dim PanesToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Panes")
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolboxButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Toolbox")
        Dim ViewCodeLibraryButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ViewCodeLibrary")
        Dim PropertiesButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Properties")
        Dim ErrorListButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ErrorList")
        Dim ViewOutputButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ViewOutput")
        Dim ProjectExplorerButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ProjectExplorer")
        Dim WatchListButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("WatchList")
        Dim StatisticsButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Statistics")
        Dim ResourcesViewerButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ResourcesViewer")
        Dim ViewMessageHistoryButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ViewMessageHistory")
        Dim TaskViewerButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TaskViewer")
        Dim ToolsTabItem As Infragistics.Win.UltraWinToolbars.RibbonTab = New Infragistics.Win.UltraWinToolbars.RibbonTab("Tools")
        Dim ToolsToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Tools")
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim BuildToolboxButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BuildToolbox")
        Dim ConnectToDeviceTool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ConnectToDevice")
        Dim GenerateClassButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GenerateClass")
        Dim CurrentPlatformToolsToolbar As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("CurrentPlatformTools")
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim DeviceInformationButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeviceInformation")
        Dim UndoToolBarButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Undo")
        Dim RedoToolBarButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Redo")
        Dim SaveNoSubMenus As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Save")
        Dim ImportFromFileNoSubMenus As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportFromFile")
        Dim ExportToFileNoSubMenus As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExportToFile")
        Dim PrintPreviewButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PrintPreview")
        Dim PrintButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Print")
        Dim ZoomInQuickAccessButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomIn")
        Dim ZoomOutQuickAccessButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomOut")
        Dim SynchronizeToolBarButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Synchronize")
        Dim StartDebuggingQuickAccessButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("StartDebugging")
        Dim StopDebuggingToolBarButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("StopDebugging")
        Dim ConnectToDeviceButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ConnectToDevice")
        Dim HelpOnSelectedObjectButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpOnSelectedObject")
        Dim HelpContentsButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpContents")
        Dim HelpAboutButton As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("About")
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(Main))
        Me.rtbOutput = New Panes.OutputWindow()
        Me.lvwStatistics = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.resourcesViewer = New UIPlatforms.ResourceViewers.ResourcesViewer()
        Me.searchTreeView = New Panes.SymbolicSearch()
        Me.projectExplorer = New Panes.ProjectExplorer()
        Me.propertyEditor = New Panes.PropertyEditor()
        Me.toolbox = New Panes.ToolboxManager()
        Me.codeLibraryManager = New Panes.CodeLibrary.CodeLibraryManager()
        Me.imglstErrorSeverity = New System.Windows.Forms.ImageList(Me.components)
        Me._Form1_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._Form1_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._Form1_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._Form1_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.usbMain = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.udmMain = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._Form1UnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._Form1UnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._Form1UnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._Form1UnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._Form1AutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.DockableWindow3 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow9 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow5 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow10 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow4 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow8 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.mdiManager = New Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager(Me.components)
        Me.WindowDockingArea3 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea5 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea9 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea4 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea2 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea8 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea7 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea10 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        CType(Me.searchTreeView, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.projectExplorer, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.usbMain, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udmMain, ComponentModel.ISupportInitialize).BeginInit()
        Me._Form1AutoHideControl.SuspendLayout()
        Me.DockableWindow3.SuspendLayout()
        Me.DockableWindow9.SuspendLayout()
        Me.DockableWindow5.SuspendLayout()
        Me.DockableWindow10.SuspendLayout()
        Me.DockableWindow2.SuspendLayout()
        Me.DockableWindow4.SuspendLayout()
        Me.DockableWindow1.SuspendLayout()
        Me.DockableWindow8.SuspendLayout()
        CType(Me.mdiManager, ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rtbOutput
        '
        Me.rtbOutput.BackColor = System.Drawing.SystemColors.Window
        Me.rtbOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.utmMain.SetContextMenuUltra(Me.rtbOutput, "RichText")
        Me.rtbOutput.Location = New System.Drawing.Point(0, 18)
        Me.rtbOutput.Name = "rtbOutput"
        Me.rtbOutput.ReadOnly = True
        Me.rtbOutput.Size = New System.Drawing.Size(977, 184)
        Me.rtbOutput.TabIndex = 14
        Me.rtbOutput.Text = ""
        '
        'lvwStatistics
        '
        Me.lvwStatistics.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.lvwStatistics.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwStatistics.HideSelection = False
        Me.lvwStatistics.Location = New System.Drawing.Point(0, 18)
        Me.lvwStatistics.Name = "lvwStatistics"
        Me.lvwStatistics.Size = New System.Drawing.Size(985, 193)
        Me.lvwStatistics.TabIndex = 25
        Me.lvwStatistics.UseCompatibleStateImageBehavior = False
        Me.lvwStatistics.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 738
        '
        'resourcesViewer
        '
        Me.resourcesViewer.Application = Nothing
        Me.resourcesViewer.Location = New System.Drawing.Point(0, 18)
        Me.resourcesViewer.Margin = New System.Windows.Forms.Padding(4)
        Me.resourcesViewer.Name = "resourcesViewer"
        Me.resourcesViewer.Size = New System.Drawing.Size(985, 295)
        Me.resourcesViewer.TabIndex = 96
        '
        'searchTreeView
        '
        Me.searchTreeView.Location = New System.Drawing.Point(0, 18)
        Me.searchTreeView.Name = "searchTreeView"
        Override2.ColumnSetIndex = 0
        Override2.ShowColumns = Infragistics.Win.DefaultableBoolean.[True]
        Override4.ColumnSetIndex = 0
        Override4.ShowColumns = Infragistics.Win.DefaultableBoolean.[True]
        Me.searchTreeView.NodeLevelOverrides.Add(Override1)
        Me.searchTreeView.NodeLevelOverrides.Add(Override2)
        Me.searchTreeView.NodeLevelOverrides.Add(Override3)
        Me.searchTreeView.NodeLevelOverrides.Add(Override4)
        Override5.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.searchTreeView.Override = Override5
        Me.searchTreeView.Size = New System.Drawing.Size(1032, 170)
        Me.searchTreeView.TabIndex = 81
        '
        'projectExplorer
        '
        Me.projectExplorer.AllowDrop = True
        Me.projectExplorer.DisplayMode = Panes.ProjectExplorerDisplayMode.ShowAll
        Me.projectExplorer.HideSelection = False
        Me.projectExplorer.IsOnMainUI = True
        Me.projectExplorer.Location = New System.Drawing.Point(0, 18)
        Me.projectExplorer.Name = "projectExplorer"
        Override6.LabelEdit = Infragistics.Win.DefaultableBoolean.[True]
        Override6.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.projectExplorer.Override = Override6
        Me.projectExplorer.ProjectManager = Nothing
        Me.projectExplorer.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
        Me.projectExplorer.Size = New System.Drawing.Size(199, 433)
        Me.projectExplorer.TabIndex = 39
        '
        'propertyEditor
        '
        Me.utmMain.SetContextMenuUltra(Me.propertyEditor, "ResetPropertyGrid")
        Me.propertyEditor.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.propertyEditor.Location = New System.Drawing.Point(0, 18)
        Me.propertyEditor.Margin = New System.Windows.Forms.Padding(4)
        Me.propertyEditor.Name = "propertyEditor"
        Me.propertyEditor.Size = New System.Drawing.Size(241, 433)
        Me.propertyEditor.TabIndex = 46
        '
        'toolbox
        '
        Me.toolbox.BackColor = System.Drawing.Color.White
        Me.toolbox.Location = New System.Drawing.Point(0, 18)
        Me.toolbox.Name = "toolbox"
        Me.toolbox.Size = New System.Drawing.Size(197, 458)
        Me.toolbox.TabIndex = 74
        '
        'codeLibraryManager
        '
        Me.codeLibraryManager.AllowDrop = True
        Me.codeLibraryManager.LabelEdit = True
        Me.codeLibraryManager.Location = New System.Drawing.Point(0, 18)
        Me.codeLibraryManager.Margin = New System.Windows.Forms.Padding(4)
        Me.codeLibraryManager.MultiSelect = True
        Me.codeLibraryManager.Name = "codeLibraryManager"
        Me.codeLibraryManager.Size = New System.Drawing.Size(245, 458)
        Me.codeLibraryManager.TabIndex = 103
        Me.codeLibraryManager.WatchFileForChange = True
        '
        'imglstErrorSeverity
        '
        Me.imglstErrorSeverity.ImageStream = CType(resources.GetObject("imglstErrorSeverity.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstErrorSeverity.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstErrorSeverity.Images.SetKeyName(0, "Error - 16x16.png")
        Me.imglstErrorSeverity.Images.SetKeyName(1, "Warning - 16x16.png")
        Me.imglstErrorSeverity.Images.SetKeyName(2, "Information - 16x16.png")
        '
        '_Form1_Toolbars_Dock_Area_Left
        '
        Me._Form1_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._Form1_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._Form1_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._Form1_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Form1_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 8
        Me._Form1_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 164)
        Me._Form1_Toolbars_Dock_Area_Left.Name = "_Form1_Toolbars_Dock_Area_Left"
        Me._Form1_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(8, 497)
        Me._Form1_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.Slide
        Me.utmMain.Office2007UICompatibility = False
        Me.utmMain.Ribbon.ApplicationMenu.FooterToolbar.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {BackstageOptionsButton, BackstageQuitButton})
        Me.utmMain.Ribbon.ApplicationMenu.ToolAreaLeft.MinWidth = 25
        BackstageSavePopup.InstanceProps.IsFirstInGroup = True
        BackstagePrintPopup.InstanceProps.IsFirstInGroup = True
        RecentProjectsConnectButton.InstanceProps.IsFirstInGroup = True
        Me.utmMain.Ribbon.ApplicationMenu.ToolAreaLeft.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {BackstageNewButton, BackstageCloseButton, BackstageSavePopup, BackstageImportPopup, BackstageConvertProjectPopup, BackstagePrintPopup, RecentProjectsConnectButton, RecentProjectsFillerButton})
        Me.utmMain.Ribbon.ApplicationMenu.ToolAreaLeft.Settings.ShowToolTips = Infragistics.Win.DefaultableBoolean.[False]
        Me.utmMain.Ribbon.ApplicationMenu.ToolAreaLeft.Settings.UseLargeImages = Infragistics.Win.DefaultableBoolean.[True]
        RecentProjectsListLabel.InstanceProps.IsFirstInGroup = True
        RecentProjectsClearMruListButton.InstanceProps.IsFirstInGroup = True
        Me.utmMain.Ribbon.ApplicationMenu.ToolAreaRight.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {RecentProjectsListLabel, RecentProjectsList, RecentProjectsClearMruListButton})
        Me.utmMain.Ribbon.ApplicationMenuButtonImage = CType(resources.GetObject("utmMain.Ribbon.ApplicationMenuButtonImage"), System.Drawing.Image)
        Appearance10.FontData.Name = "Tahoma"
        Me.utmMain.Ribbon.CaptionAreaAppearance = Appearance10
        DrawingToolsContextualTabGroup.Caption = "Drawing Tools"
        DrawingToolsContextualTabGroup.Key = "DrawingTools"
        DrawingToolsContextualTabGroup.Visible = False
        Me.utmMain.Ribbon.NonInheritedContextualTabGroups.AddRange(New Infragistics.Win.UltraWinToolbars.ContextualTabGroup() {DrawingToolsContextualTabGroup})
        HomeTabItem.Caption = "Home"
        ClipboardToolbar.Caption = "Clipboard"
        Appearance11.Image = CType(resources.GetObject("Appearance11.Image"), Object)
        ClipboardToolbar.Settings.CollapsedAppearance = Appearance11
        ClipboardToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {CopyButton, CutButton, PasteButton})
        EditingToolbar.Caption = "Editing"
        Appearance12.Image = CType(resources.GetObject("Appearance12.Image"), Object)
        EditingToolbar.Settings.CollapsedAppearance = Appearance12
        AutoIncrementNumberToggleButton.Checked = True
        AutoIncrementNumberToggleButton.ToolbarDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonToolbarDisplayStyle.Glyph
        FindButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        FindButton.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ReplaceButton.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        EditingToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {UndoButton, RedoButton, DeleteButton, DuplicateButton, SelectAllButton, AutoIncrementNumberToggleButton, FindButton, ReplaceButton})
        ProjectToolbar.Caption = "Project"
        ProjectToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance13.Image = CType(resources.GetObject("Appearance13.Image"), Object)
        ProjectToolbar.Settings.CollapsedAppearance = Appearance13
        ProjectAddPopupMenu.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        BuildProjectButton.InstanceProps.IsFirstInGroup = True
        BuildProjectButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ProjectSendToDeviceButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        SynchronizeButton.InstanceProps.IsFirstInGroup = True
        SynchronizeButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ProjectWorkOfflinePopup.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ProjectToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ProjectAddPopupMenu, BuildProjectButton, ProjectSendToDeviceButton, SynchronizeButton, ProjectWorkOfflinePopup})
        DebuggingToolbar.Caption = "Debugging"
        DebuggingToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance14.Image = CType(resources.GetObject("Appearance14.Image"), Object)
        DebuggingToolbar.Settings.CollapsedAppearance = Appearance14
        StartDebuggingButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        StopDebuggingButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        GenerateDebugToggleButton.Checked = True
        GenerateDebugToggleButton.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
        GenerateDebugToggleButton.ToolbarDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonToolbarDisplayStyle.Glyph
        RoundDebugValuesToggleButton.Checked = True
        RoundDebugValuesToggleButton.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
        RoundDebugValuesToggleButton.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
        RoundDebugValuesToggleButton.ToolbarDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonToolbarDisplayStyle.Glyph
        ClearDebugValuesButton.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
        DebuggingToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {StartDebuggingButton, StopDebuggingButton, GenerateDebugToggleButton, RoundDebugValuesToggleButton, ClearDebugValuesButton})
        HomeTabItem.Groups.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonGroup() {ClipboardToolbar, EditingToolbar, ProjectToolbar, DebuggingToolbar})
        DrawingTabItem.Caption = "Drawing"
        AlignmentToolbar.Caption = "Alignment"
        AlignmentToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance15.Image = CType(resources.GetObject("Appearance15.Image"), Object)
        AlignmentToolbar.Settings.CollapsedAppearance = Appearance15
        AlignBottomsButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        AlignCentersButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        AlignLeftsButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        AlignMiddlesButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        AlignRightsButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        AlignTopsButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        AlignmentToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {AlignBottomsButton, AlignCentersButton, AlignLeftsButton, AlignMiddlesButton, AlignRightsButton, AlignTopsButton})
        DistributionToolbar.Caption = "Distribution"
        DistributionToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance16.Image = CType(resources.GetObject("Appearance16.Image"), Object)
        DistributionToolbar.Settings.CollapsedAppearance = Appearance16
        HorizontalSpacingEqualButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        VerticalSpacingEqualButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        DistributionToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {HorizontalSpacingEqualButton, VerticalSpacingEqualButton})
        SizeToolbar.Caption = "Size"
        SizeToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance17.Image = CType(resources.GetObject("Appearance17.Image"), Object)
        SizeToolbar.Settings.CollapsedAppearance = Appearance17
        SameWidthButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        SizeToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {SameWidthButton})
        DrawingTabItem.Groups.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonGroup() {AlignmentToolbar, DistributionToolbar, SizeToolbar})
        ViewTabItem.Caption = "View"
        ZoomToolbar.Caption = "Zoom"
        ZoomToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance18.Image = CType(resources.GetObject("Appearance18.Image"), Object)
        ZoomToolbar.Settings.CollapsedAppearance = Appearance18
        ZoomInButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ZoomPopupMenu.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ZoomOutButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        FullScreenToggleButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        FullScreenToggleButton.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
        ZoomToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ZoomInButton, ZoomPopupMenu, ZoomOutButton, FullScreenToggleButton})
        ShowHideToolbar.Caption = "Show/Hide"
        ShowHideToolbar.LayoutAlignment = Infragistics.Win.UltraWinToolbars.RibbonGroupLayoutAlignment.Top
        ShowHideToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance19.Image = CType(resources.GetObject("Appearance19.Image"), Object)
        ShowHideToolbar.Settings.CollapsedAppearance = Appearance19
        ThumbnailToggleButton.Checked = True
        ThumbnailToggleButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
        ThumbnailToggleButton.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
        ThumbnailToggleButton.ToolbarDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonToolbarDisplayStyle.Glyph
        GridlinesToggleButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
        GridlinesToggleButton.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
        GridlinesToggleButton.ToolbarDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonToolbarDisplayStyle.Glyph
        ShowHideToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ThumbnailToggleButton, GridlinesToggleButton})
        PanesToolbar.Caption = "Panes"
        PanesToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance20.Image = CType(resources.GetObject("Appearance20.Image"), Object)
        PanesToolbar.Settings.CollapsedAppearance = Appearance20
        ToolboxButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ViewCodeLibraryButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        PropertiesButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ErrorListButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ProjectExplorerButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        WatchListButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        StatisticsButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ResourcesViewerButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ViewMessageHistoryButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        PanesToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ToolboxButton, ViewCodeLibraryButton, PropertiesButton, ErrorListButton, ViewOutputButton, ProjectExplorerButton, WatchListButton, StatisticsButton, ResourcesViewerButton, ViewMessageHistoryButton, TaskViewerButton})
        ViewTabItem.Groups.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonGroup() {ZoomToolbar, ShowHideToolbar, PanesToolbar})
        ToolsTabItem.Caption = "Tools"
        ToolsToolbar.Caption = "Tools"
        ToolsToolbar.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        Appearance21.Image = CType(resources.GetObject("Appearance21.Image"), Object)
        ToolsToolbar.Settings.CollapsedAppearance = Appearance21
        BuildToolboxButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ConnectToDeviceTool.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ConnectToDeviceTool.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        GenerateClassButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        ToolsToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {BuildToolboxButton, ConnectToDeviceTool, GenerateClassButton})
        CurrentPlatformToolsToolbar.Caption = "Current Platform Tools"
        Appearance22.Image = CType(resources.GetObject("Appearance22.Image"), Object)
        CurrentPlatformToolsToolbar.Settings.CollapsedAppearance = Appearance22
        DeviceInformationButton.InstanceProps.MinimumSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.ImageOnly
        CurrentPlatformToolsToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {DeviceInformationButton})
        ToolsTabItem.Groups.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonGroup() {ToolsToolbar, CurrentPlatformToolsToolbar})
        Me.utmMain.Ribbon.NonInheritedRibbonTabs.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonTab() {HomeTabItem, DrawingTabItem, ViewTabItem, ToolsTabItem})
        Me.utmMain.Ribbon.QuickAccessToolbar.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {UndoToolBarButton, RedoToolBarButton, SaveNoSubMenus, ImportFromFileNoSubMenus, ExportToFileNoSubMenus, PrintPreviewButton, PrintButton, ZoomInQuickAccessButton, ZoomOutQuickAccessButton, SynchronizeToolBarButton, StartDebuggingQuickAccessButton, StopDebuggingToolBarButton, ConnectToDeviceButton})
        HelpAboutButton.InstanceProps.IsFirstInGroup = True
        Me.utmMain.Ribbon.TabItemToolbar.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {HelpOnSelectedObjectButton, HelpContentsButton, HelpAboutButton})
        Me.utmMain.Ribbon.Visible = True
        Me.utmMain.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.utmMain.SettingsKey = "Main.utmMain"
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.ShowShortcutsInToolTips = True
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007

        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
    End Sub

End Class
End Namespace
