' Wires the main form's docked controls and panes to the application object, adds extra toolbar
' tools, configures file and print dialogs and status-bar panels, and handles shutdown. The
' constructor copies the form's controls into fields and gives each pane a back-reference to the
' application. It then runs LoadOdmUI, InitializeComponents and InitializeApplication in that
' order before the form's final initialization. StopApplication ends any debugging session,
' disposes the UI platform, saves toolbar and dock layouts, closes the object server and releases
' the device resource. Dispose closes the server connection if one exists and disposes the
' toolbox.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO

Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Gpl.UI.Panes
Imports Braretix.Gpl.UI.Controls
Imports Braretix.Gpl.UI.UIPlatforms

Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Documents.Views

Imports Braretix.Win.Runtime

Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model
Imports Braretix.Network.Data

Imports Infragistics.Win
Imports Infragistics.Win.Printing
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Braretix.Gpl.Model.Platforms

Partial Public Class GplApplication : Implements IDisposable

   ''' <summary>
   ''' Guards the "Device" resource under the device access key name; StopApplication releases it
   ''' during shutdown.
   ''' </summary>
   Private m_DeviceAccessManager As New ResourceAccessManager("Device", Braretix.Network.Data.Device.AccessKeyName)
   Private WithEvents m_ErrorList As New Panes.ErrorList
   Private m_WatchListViewer As New Panes.WatchListViewer
   Private m_TasksViewer As New Panes.TasksViewer

   Private m_SaveProjectDialog As New SaveFileDialog
   Private m_OpenProjectDialog As New OpenFileDialog
   Private m_PrintDialog As New PrintDialog
   Private m_PrintPreviewDialog As New UltraPrintPreviewDialog
   Private m_PageSetupDialog As New Printing.PageSetupDialog
   Private m_DefaultPrintDocument As New System.Drawing.Printing.PrintDocument
   Private m_ReportPrintDocument As New System.Drawing.Printing.PrintDocument
   Private m_Report As New Reports.Report

   Private m_SearchWindow As New Forms.FindSymbol

   Private m_HelpProvider As New HelpProvider

   Private m_DeviceReadLocked As Boolean = False
   Private m_CodeLibraries As New List(Of Model.CodeLibrary.CodeLibrary)

   ''' <summary>
   ''' Named actions stored as untyped delegates, so callers must invoke them with a matching
   ''' signature.
   ''' </summary>
   Private m_Actions As New Dictionary(Of String, [Delegate])

   Private m_AskToSaveProjectOnQuit As Boolean = True

   Public Event DevicePlatformInitialized As DevicePlatformInitializedEventHandler
   Public Event UndoStarted As UndoStartedEventHandler
   Public Event UndoFinished As UndoFinishedEventHandler
   Public Event ServerConnectionStateChanged As ServerConnectionStateChangedEventHandler
   Public Event DeviceConnectionStateChanged As DeviceConnectionStateChangedEventHandler
   Public Event ProjectConversionStarted As ProjectConversionStartedEventHandler
   Public Event ProjectConversionCompleted As ProjectConversionCompletedEventHandler
   Public Event RefreshingToolbarsState As RefreshingToolbarsStateEventHandler

   ''' <summary>
   ''' The form's controls are copied into fields first because LoadOdmUI and InitializeComponents
   ''' read m_ToolBars, StatusBar and the dialogs through those fields, and the panes need their
   ''' Application set before any initialization can reach them.
   ''' </summary>
   Public Sub New(mainForm As Forms.Main)
      Me.m_MainForm = mainForm
      Me.m_Toolbox = m_MainForm.toolbox
      Me.m_PropertyEditor = m_MainForm.propertyEditor
      Me.m_ToolBars = m_MainForm.utmMain
      Me.m_ProjectExplorer = m_MainForm.projectExplorer
      Me.m_MdiManager = m_MainForm.mdiManager
      Me.m_DockManager = m_MainForm.udmMain

      Me.m_StatsListView = m_MainForm.lvwStatistics
      Me.m_StatusBar = m_MainForm.usbMain
      Me.m_ResourcesViewer = m_MainForm.resourcesViewer
      Me.m_CodeLibraryManager = m_MainForm.codeLibraryManager
      Me.m_OutputWindow = m_MainForm.rtbOutput
      Me.m_SearchResultsPane = m_MainForm.searchTreeView

      Me.m_ResourcesViewer.Application = Me
      Me.m_ProjectExplorer.Application = Me
      Me.m_PropertyEditor.Application = Me
      Me.m_SearchWindow.Application = Me
      Me.m_SearchResultsPane.Application = Me
      Me.m_WatchListViewer.Application = Me
      Me.m_TasksViewer.Application = Me
      Me.m_Toolbox.Application = Me
      Me.m_ErrorList.Application = Me

      m_CopyManager = New ShapeCopyManager
      m_LayoutManager = New ShapeLayoutManager

      Me.m_DocumentSupportManager = New DocumentSupportManager(Me)
      ' TryCast with the null-conditional operator leaves the path Nothing when the plugin starter
      ' does not provide a landing document path.
      Me.m_LandingDocumentPath = TryCast(Startup.GplApplicationRuntimeManager.Instance.PluginStarter, Startup.ILandingDocumentPathProvider)?.LandingDocumentPath

      LoadOdmUI()
      InitializeComponents()
      InitializeApplication()

      MainForm.FinalInitialization()
   End Sub

   Private Sub LoadOdmUI()
      m_MainForm.Icon = OdmInfo.MainIcon
      m_ToolBars.Ribbon.ApplicationMenuButtonImage = OdmInfo.MainIcon.ToBitmap()

      m_ToolBars.Tools("Options").SharedProps.Caption = $"{OdmInfo.ProductName} Options"

      ' Boolean.Parse accepts only "True" or "False" (case-insensitive, surrounding whitespace
      ' allowed) and throws on any other text, which would abort construction.
      If Not Boolean.Parse(OdmInfo.SupportsDirectConnection) Then
         m_ToolBars.Tools("ConnectToServer").SharedProps.Visible = False
      End If

      RefreshMainFormText()
   End Sub

   Private Sub CreateExtraTools()
      ' Inserted at position 2 of the drawing context menu; the collapse tool then goes to
      ' position 3, so it sits directly after Replace Block.
      Dim tool = New PopupMenuTool("ReplaceBlock")
      tool.SharedPropsInternal.Caption = "Replace Block"
      tool.SharedPropsInternal.Category = "Drawing"
      m_ToolBars.Tools.Add(tool)
      CType(m_ToolBars.Tools("DrawingContext"), PopupMenuTool).Tools.InsertTool(2, tool.Key)

      Dim collapseExpandBlockTool = New ButtonTool(CollapseExpandToolKey)
      collapseExpandBlockTool.SharedPropsInternal.Caption = "Collapse"
      ' Ctrl+W toggles the collapse or expand command from anywhere the toolbar shortcuts apply.
      collapseExpandBlockTool.SharedProps.Shortcut = Shortcut.CtrlW
      m_ToolBars.Tools.Add(collapseExpandBlockTool)
      CType(m_ToolBars.Tools("DrawingContext"), PopupMenuTool).Tools.InsertTool(3, collapseExpandBlockTool.Key)
   End Sub

   Private Sub InitializeComponents()
      CreateExtraTools()

      Dim controlDockingManager As New ControlDockingManager(Me)
      controlDockingManager.VerifyDockedControls()

      m_ToolBars.Tools("GenerateClass").SharedProps.Visible = Platform.IsDebugVersion
      m_ToolBars.Tools("HexDisplay").SharedProps.Visible = Platform.IsDebugVersion

      If SystemInformation.IsMenuAnimationEnabled Then
         m_ToolBars.MenuAnimationStyle = MenuAnimationStyle.Fade
      Else
         m_ToolBars.MenuAnimationStyle = MenuAnimationStyle.None
      End If

      CType(m_ToolBars.Tools("Thumbnail"), StateButtonTool).Checked = My.Settings.ThumbnailVisible
      CType(m_ToolBars.Tools("Gridlines"), StateButtonTool).Checked = My.Settings.GridlinesVisible

      If Not Platform.IsDebugVersion Then
         m_ToolBars.Tools("AutoConvertProject").SharedProps.DescriptionOnMenu = String.Empty
         m_ToolBars.Tools("AutoConvertProject").SharedProps.Caption = "Convert Project"
         m_ToolBars.Ribbon.ApplicationMenu.ToolAreaLeft.Tools.InsertTool(
            m_ToolBars.Ribbon.ApplicationMenu.ToolAreaLeft.Tools.IndexOf("ConvertProjectPopup"), "AutoConvertProject")
         m_ToolBars.Ribbon.ApplicationMenu.ToolAreaLeft.Tools.Remove(m_ToolBars.Tools("ConvertProjectPopup"))
      End If

      ' File save dialogs
      m_SaveProjectDialog.Filter = OdmInfo.ProductName & " Projects |*" & OdmInfo.ProjectSaveExtension
      m_SaveProjectDialog.Title = "Save As..."
      m_SaveProjectDialog.AddExtension = True

      m_OpenProjectDialog.Filter = OdmInfo.ProductName & " Projects |" & FileExtensionsManager.Instance.GetFormattedProjectOpenExtensions()

      ' Print preview dialog
      m_PrintPreviewDialog.Style = ToolbarStyle.Office2007
      m_PrintPreviewDialog.ToolbarsManager.Tools("Page Setup").SharedProps.Visible = False
      m_PrintPreviewDialog.ToolbarsManager.RuntimeCustomizationOptions = RuntimeCustomizationOptions.None

      ' Printer settings
      InitPrinterSettings()

      LoadCodeLibraries()

      m_CodeLibraryManager.Application = Me

      m_FormStateManager = New FormStateManager(m_MainForm)

      m_BackgroundCompiler = New BackgroundCompiler(Me)

      'Initialize new Status Panel Control (DebuggingStatus)
      Dim m_DebuggingStatus As New DebuggingStatus()
      m_DebuggingStatus.Application = Me
      m_DebuggingStatus.Panel = Me.StatusBar.Panels("DebuggingState")
      StatusBar.Panels("DebuggingState").Control = m_DebuggingStatus

      'Initialize new Status Panel Control (ServerConnectionstatus)
      Dim m_ServerConnectionStatus As New ServerConnectionStatus()
      m_ServerConnectionStatus.Application = Me
      m_ServerConnectionStatus.Panel = Me.StatusBar.Panels("ServerStatus")
      StatusBar.Panels("ServerStatus").Control = m_ServerConnectionStatus

      'Initialize new Status Panel Control (DeviceConnectionstatus)
      Dim m_DeviceConnectionStatus As New DeviceConnectionStatus()
      m_DeviceConnectionStatus.Application = Me
      m_DeviceConnectionStatus.Panel = Me.StatusBar.Panels("DeviceStatus")
      StatusBar.Panels("DeviceStatus").Control = m_DeviceConnectionStatus

      'Initialize new Status Panel Control (NetworkInterfaceStatus)
      Dim m_NetworkInterfacesStatus As New NetworkInterfaceStatus()
      m_NetworkInterfacesStatus.Application = Me
      m_NetworkInterfacesStatus.Panel = Me.StatusBar.Panels("NetworkInterface")
      StatusBar.Panels("NetworkInterface").Control = m_NetworkInterfacesStatus

      'Initialize Font
      StatusBar.Appearance.FontData.Name = "Tahoma"
      StatusBar.Appearance.FontData.SizeInPoints = 8.5F

   End Sub

   ''' <summary>
   ''' Handlers are attached to the shared ProjectResolving and ProjectResolved events and to the
   ''' runtime manager's server-connected event, so they stay registered for the life of those
   ''' publishers.
   ''' </summary>
   Public Sub InitializeApplication()
      VerifyMeasurementSystemSetting()
      CreateBasicActions()
      RefreshMainFormText()

      AddHandler Model.Project.ProjectResolved, AddressOf Me.OnProjectResolved
      AddHandler Model.Project.ProjectResolving, AddressOf Me.OnProjectResolving

      LoadMruProjects()

      ' Command states are set after the MRU list is loaded and before extensions register.
      ActivateOrDeactivateCommands()

      AddHandler Startup.GplApplicationRuntimeManager.Instance.ObjectServerConnected, AddressOf Me.OnObjectServerConnected

      ApplicationExtensionManager.RegisterApplicationExtensions()

      WorkOfflineManager.InitializeWorkOfflineGroupTools()
   End Sub

   Public Sub StopApplication()
      ' The wait cursor stays shown while debugging stops, settings are saved and the server
      ' connection closes.
      Cursor.Current = Cursors.WaitCursor

      ' Stop the debugging session if it is currently active
      If m_DevicePlatform IsNot Nothing AndAlso m_DevicePlatform.Debugger IsNot Nothing Then
         ' The debugger is stopped first, while the device platform is still available.
         m_DevicePlatform.Debugger.StopDebugging()
      End If

      ' Dispose the UI Platform
      If m_UIPlatform IsNot Nothing Then
         m_UIPlatform.Dispose()
         m_UIPlatform = Nothing
      End If

      ' Save the application settings
      Try
         ' A failure to save either layout is only logged, so shutdown still goes on to close the
         ' server and release the device.
         m_ToolBars.SaveComponentSettings()
         m_DockManager.SaveComponentSettings()
      Catch ex As Exception
         Logger.Error("Error to save settings in StopApplication", ex)
      End Try

      Logger.Info("Closing object server...")

      If ObjectServer IsNot Nothing Then
         If TypeOf ObjectServer Is IEventSynchronizable Then
            ' The synchronizer is removed before the connection closes when the server supports
            ' event synchronization.
            CType(ObjectServer, IEventSynchronizable).Synchronizer = Nothing
         End If

         ' The flag is set just before CloseConnection so that code reacting to the disconnect can
         ' tell the application is closing.
         m_ClosingApplication = True
         ObjectServer.CloseConnection()
      End If

      ' The device resource is released even when no object server exists.
      m_DeviceAccessManager.ReleaseResource()

      ApplicationExtensionManager.UnregisterApplicationExtensions()
   End Sub

#Region "IDisposable interface"
   ''' <summary>
   ''' Closes the server connection if one is present and disposes the toolbox; the other panes and
   ''' dialogs are not disposed here.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      If ObjectServer IsNot Nothing Then
         ObjectServer.CloseConnection()
      End If

      ' Dispose of the ToolBox
      m_Toolbox.Dispose()
   End Sub
#End Region

End Class
