Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar

Namespace Forms
Partial Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents utmMain As UltraToolbarsManager
    Friend WithEvents _Form1_Toolbars_Dock_Area_Left As UltraToolbarsDockArea
    Friend WithEvents _Form1_Toolbars_Dock_Area_Right As UltraToolbarsDockArea
    Friend WithEvents _Form1_Toolbars_Dock_Area_Top As UltraToolbarsDockArea
    Friend WithEvents _Form1_Toolbars_Dock_Area_Bottom As UltraToolbarsDockArea
    Friend WithEvents usbMain As UltraStatusBar
    Friend WithEvents udmMain As UltraDockManager
    Friend WithEvents _Form1UnpinnedTabAreaLeft As UnpinnedTabArea
    Friend WithEvents _Form1UnpinnedTabAreaRight As UnpinnedTabArea
    Friend WithEvents _Form1UnpinnedTabAreaTop As UnpinnedTabArea
    Friend WithEvents _Form1UnpinnedTabAreaBottom As UnpinnedTabArea
    Friend WithEvents _Form1AutoHideControl As AutoHideControl
    Friend WithEvents mdiManager As Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager
    Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents rtbOutput As Panes.OutputWindow
    Friend WithEvents DockableWindow3 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents WindowDockingArea4 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents lvwStatistics As System.Windows.Forms.ListView
    Friend WithEvents imglstErrorSeverity As System.Windows.Forms.ImageList
    Friend WithEvents projectExplorer As Panes.ProjectExplorer
    Friend WithEvents propertyEditor As Panes.PropertyEditor
    Friend WithEvents DockableWindow4 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents toolbox As Panes.ToolboxManager
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents WindowDockingArea7 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents utmScratchPad As UltraToolbarsManager
    Friend WithEvents DockableWindow8 As DockableWindow
    Friend WithEvents resourcesViewer As UIPlatforms.ResourceViewers.ResourcesViewer
    Friend WithEvents codeLibraryManager As Panes.CodeLibrary.CodeLibraryManager
    Friend WithEvents WindowDockingArea9 As WindowDockingArea
    Friend WithEvents WindowDockingArea5 As WindowDockingArea
    Friend WithEvents WindowDockingArea3 As WindowDockingArea
    Friend WithEvents WindowDockingArea2 As WindowDockingArea
    Friend WithEvents WindowDockingArea8 As WindowDockingArea
    Friend WithEvents searchTreeView As Panes.SymbolicSearch
    Friend WithEvents DockableWindow9 As DockableWindow
    Friend WithEvents WindowDockingArea10 As WindowDockingArea
    Friend WithEvents DockableWindow5 As DockableWindow
    Friend WithEvents DockableWindow10 As DockableWindow
    Friend WithEvents DockableWindow1 As DockableWindow
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
End Class
End Namespace
