Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing.Printing
Imports System.IO
Imports Braretix.Win
Imports Braretix.Win.Runtime
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.CodeLibrary.Timing
Imports Braretix.Gpl.Model.[Event]
Imports Braretix.Gpl.Model.FB
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shared
Imports Braretix.Gpl.Model.Types
Imports Braretix.Gpl.Model.Validation
Imports Braretix.Gpl.UI.Commands
Imports Braretix.Gpl.UI.Documents, Braretix.Gpl.UI.Extensions, Braretix.Gpl.UI.Forms, Braretix.Gpl.UI.Panes, Braretix.Gpl.UI.Panes.CodeLibrary, Braretix.Gpl.UI.Plugins, Braretix.Gpl.UI.Printing, Braretix.Gpl.UI.Reports, Braretix.Gpl.UI.Shapes.External, Braretix.Gpl.UI.Startup, Braretix.Gpl.UI.UIPlatforms, Braretix.Gpl.UI.UIPlatforms.ResourceViewers, Braretix.Gpl.UI.Utils, Braretix.Network.Data, Infragistics.Win.Printing, Infragistics.Win.UltraWinTabbedMdi, Infragistics.Win.UltraWinToolbars, NLog

''' <summary>
'''     Central class giving access to the various GPL app services.
''' </summary>
Partial Public Class GplApplication
    Implements IDisposable
#Region "Protected Constants"
    Private Const CollapseExpandToolKey As String = "Collapse/Expand"
#End Region

#Region "Private Properties"
    ''' <summary>
    ''' The WithEvents fields let Handles clauses in this class receive their events. Assigning
    ''' a new object to such a field detaches those handlers from the old object and attaches
    ''' them to the new one, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents m_MainForm As Forms.Main
    Private m_Toolbox As Panes.ToolboxManager
    Private WithEvents m_PropertyEditor As Panes.PropertyEditor
    Private WithEvents m_DockManager As Infragistics.Win.UltraWinDock.UltraDockManager
    Private m_CopyManager As Utils.ShapeCopyManager
    Private m_LayoutManager As Utils.ShapeLayoutManager
    Private WithEvents m_ToolBars As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Private WithEvents m_MdiManager As UltraTabbedMdiManager
    Private m_ProjectExplorer As Panes.ProjectExplorer
    Private WithEvents m_ProjectManager As Documents.ProjectManager
    Private m_ObjectServer As IObjectServer
    Private m_DevicePlatform As Platform
    Private m_UIPlatform As UIPlatforms.UIPlatform
    Private m_StatsListView As System.Windows.Forms.ListView
    Private m_StatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Private m_OutputWindow As OutputWindow
    Private m_SearchResultsPane As SymbolicSearch
    Private m_ResourcesViewer As Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourcesViewer
    Private m_CodeLibraryManager As CodeLibraryManager
    Private m_FormStateManager As FormStateManager
    Private m_BackgroundCompiler As BackgroundCompiler
    Private m_ClosingApplication As Boolean
    Private m_ApplicationExtensionManager As GplApplicationExtensionManager
    Private m_DocumentSupportManager As Documents.DocumentSupportManager
    Private m_ProjectOpening As Boolean
    Private m_Synchronizing As Boolean
    Private m_WorkOfflineManager As WorkOfflineManager
    Private m_LandingDocumentPath As String
#End Region
    Private Property Logger As Logger = LogManager.GetLogger(Logging.LoggerNameProvider.GplApplication)

#Region "Debug Events"
#Region "Debug Session Starting"
    ''' <summary>
    '''     Defines the debug session is in the process of starting.
    ''' </summary>
    ''' <param name="sender">The object sending the event.</param>
    ''' <param name="args">The <see cref="EventArgs" /> containing the event arguments.</param>
    Public Delegate Sub DebugSessionStartingEventHandler(sender As Object, args As EventArgs)

    ''' <summary>
    '''     Raised when GPL is starting a debug session.
    ''' </summary>
    <SuppressMessage("NotPropagated.Global_GplApplicationEventHandlerRule", "ED001:NotPropagated", Scope:="member", Target:="BraretixUIPlatform.#DebugSessionStarting")> _
    Public Event DebugSessionStarting As DebugSessionStartingEventHandler
#End Region

#Region "Debug Session Started"
    ''' <summary>
    '''     Defines the debug session has started.
    ''' </summary>
    ''' <param name="sender">The object sending the event.</param>
    ''' <param name="args">The <see cref="EventArgs" /> containing the event arguments.</param>
    Public Delegate Sub DebugSessionStartedEventHandler(sender As Object, args As EventArgs)

    ''' <summary>
    '''     Raised when GPL has started a debug session.
    ''' </summary>
    <SuppressMessage("NotPropagated.Global_GplApplicationEventHandlerRule", "ED001:NotPropagated", Scope:="member", Target:="BraretixUIPlatform.#DebugSessionStarted")> _
    Public Event DebugSessionStarted As DebugSessionStartedEventHandler
#End Region

#Region "Debug Session Finished"
    ''' <summary>
    '''     Defines the debug session is finished.
    ''' </summary>
    ''' <param name="sender">The object sending the event.</param>
    ''' <param name="args">The <see cref="EventArgs" /> containing the event arguments.</param>
    Public Delegate Sub DebugSessionFinishedEventHandler(sender As Object, args As EventArgs)

    ''' <summary>
    '''     Raised when GPL is finished with a debug session.
    ''' </summary>
    <SuppressMessage("NotPropagated.Global_GplApplicationEventHandlerRule", "ED001:NotPropagated", Scope:="member", Target:="BraretixUIPlatform.#DebugSessionFinished")> _
    Public Event DebugSessionFinished As DebugSessionFinishedEventHandler
#End Region

#End Region

#Region "Project Events"
#Region "Project Conflict Resolving"
    ''' <summary>
    '''     Defines a project conflict is under resolution.
    ''' </summary>
    ''' <param name="sender">The object sending the event.</param>
    ''' <param name="args">The <see cref="ProjectConflictResolvingEventArgs" /> containing the event arguments.</param>
    Public Delegate Sub ProjectConflictResolvingEventHandler(sender As Object, args As ProjectConflictResolvingEventArgs)

    ''' <summary>
    '''     Raised when GPL is trying to solve a project conflict.
    ''' </summary>
    <SuppressMessage("NotPropagated.Global_GplApplicationEventHandlerRule", "ED001:NotPropagated", Scope:="member", Target:="BraretixUIPlatform.#ProjectConflictResolving")> _
    Public Event ProjectConflictResolving As ProjectConflictResolvingEventHandler
#End Region

#Region "Project Changing"
    ''' <summary>
    '''     Defines the GPL project is about to change (closing & loading a new project).
    ''' </summary>
    ''' <param name="sender">The object sending the event.</param>
    ''' <param name="args">The <see cref="ProjectChangingEventArgs" /> containing the event arguments.</param>
    Public Delegate Sub ProjectChangingEventHandler(sender As Object, args As ProjectChangingEventArgs)

    ''' <summary>
    '''     Raised before GPL is loading a new project.
    ''' </summary>
    <SuppressMessage("NotPropagated.Global_GplApplicationEventHandlerRule", "ED001:NotPropagated", Scope:="member", Target:="BraretixUIPlatform.#ProjectChanging")> _
    Public Event ProjectChanging As ProjectChangingEventHandler
#End Region

#Region "Project Changed"
    ''' <summary>
    '''     Defines the GPL project was changed.
    ''' </summary>
    ''' <param name="sender">The object sending the event.</param>
    ''' <param name="args">The <see cref="ProjectChangedEventArgs" /> containing the event arguments.</param>
    Public Delegate Sub ProjectChangedEventHandler(sender As Object, args As ProjectChangedEventArgs)

    ''' <summary>
    '''     Raised when GPL opens a new project.
    ''' </summary>
    <SuppressMessage("NotPropagated.Global_GplApplicationEventHandlerRule", "ED001:NotPropagated", Scope:="member", Target:="BraretixUIPlatform.#ProjectChanged")> _
    Public Event ProjectChanged As ProjectChangedEventHandler
#End Region

#End Region

#Region "Device Platform Events"

#Region "Device Platform Changed"
    ''' <summary>
    '''     Defines the GPL device platform is changed.
    ''' </summary>
    ''' <param name="sender">The object sending the event.</param>
    ''' <param name="args">The <see cref="EventArgs" /> containing the event arguments.</param>
    Public Delegate Sub DevicePlatformChangedEventHandler(sender As Object, args As EventArgs)

    ''' <summary>
    '''     Raised when the GPL device platform is changed.
    ''' </summary>
    <SuppressMessage("NotPropagated.Global_GplApplicationEventHandlerRule", "ED001:NotPropagated", Scope:="member", Target:="BraretixUIPlatform.#DevicePlatformChanged")> _
    Public Event DevicePlatformChanged As DevicePlatformChangedEventHandler
#End Region

#End Region

#Region "Public Properties"

    ''' <summary>
    '''     Gets the toolbox.
    ''' </summary>
    ''' <value>The toolbox.</value>
    Public ReadOnly Property Toolbox As Braretix.Gpl.UI.Panes.ToolboxManager
        Get
            Return m_Toolbox
        End Get
    End Property

    ''' <summary>
    '''     Gets the property editor.
    ''' </summary>
    ''' <value>The property editor.</value>
    Public ReadOnly Property PropertyEditor As PropertyEditor
        Get
            Return m_PropertyEditor
        End Get
    End Property

    ''' <summary>
    ''' Gets the shape copy manager.
    ''' </summary>
    ''' <value>The shape copy manager.</value>
    Public ReadOnly Property CopyManager As Braretix.Gpl.UI.Utils.ShapeCopyManager
        Get
            Return m_CopyManager
        End Get
    End Property

    ''' <summary>
    ''' Gets the shape layout manager.
    ''' </summary>
    ''' <value>The shape layout manager.</value>
    Public ReadOnly Property LayoutManager As Braretix.Gpl.UI.Utils.ShapeLayoutManager
        Get
            Return m_LayoutManager
        End Get
    End Property

    ''' <summary>
    '''     Gets the dictionary of actions.
    ''' </summary>
    ''' <value>The dictionary of actions.</value>
    Public ReadOnly Property Action As Dictionary(Of String, [Delegate])
        Get
            ' The live dictionary is returned, not a copy, so entries added or removed by one
            ' caller are seen by every other user of Action.
            Return m_Actions
        End Get
    End Property

    ''' <summary>
    ''' Gets the Infragistics UltraToolbarsManager.
    ''' </summary>
    ''' <value>The UltraToolbarsManager.</value>
    Public ReadOnly Property ToolBars() As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
        Get
            Return m_ToolBars
        End Get
    End Property

    ''' <summary>
    '''     Gets the project manager.
    ''' </summary>
    ''' <value>The project manager.</value>
    Public Overloads ReadOnly Property ProjectManager() As Documents.ProjectManager
        Get
            Return m_ProjectManager
        End Get
    End Property

    ''' <summary>
    ''' Gets the project explorer.
    ''' </summary>
    ''' <value>The project explorer.</value>
    Public Overloads ReadOnly Property ProjectExplorer() As Panes.ProjectExplorer
        Get
            Return m_ProjectExplorer
        End Get
    End Property

    ''' <summary>
    ''' Gets the UltraTabbedMdiManager.
    ''' </summary>
    ''' <value>The UltraTabbedMdiManager.</value>
    Public ReadOnly Property MdiManager As UltraTabbedMdiManager
        Get
            Return m_MdiManager
        End Get
    End Property

    ''' <summary>
    '''     Gets the main window.
    ''' </summary>
    ''' <value>The main window.</value>
    Public Overloads ReadOnly Property MainForm As Forms.Main
        Get
            Return m_MainForm
        End Get
    End Property

    ''' <summary>
    '''     Gets the platform.
    ''' </summary>
    ''' <value>The platform.</value>
    Public ReadOnly Property DevicePlatform As Platform
        Get
            Return m_DevicePlatform
        End Get
    End Property

    ''' <summary>
    ''' Gets the PrintPreview dialog.
    ''' </summary>
    ''' <value>The PrintPreview dialog.</value>
    Public ReadOnly Property PrintPreviewDialog As UltraPrintPreviewDialog
        Get
            Return m_PrintPreviewDialog
        End Get
    End Property

    ''' <summary>
    ''' Gets the PrintDialog dialog.
    ''' </summary>
    ''' <value>The PrintDialog dialog.</value>
    Public ReadOnly Property PrintDialog As PrintDialog
        Get
            Return m_PrintDialog
        End Get
    End Property

    ''' <summary>
    ''' Gets the default print doc.
    ''' </summary>
    ''' <value>The PrintDoc.</value>
    Public ReadOnly Property DefaultPrintDocument As PrintDocument
        Get
            Return m_DefaultPrintDocument
        End Get
    End Property

    ''' <summary>
    ''' Gets the report print doc.
    ''' </summary>
    ''' <value>The PrintDoc.</value>
    Public ReadOnly Property ReportPrintDocument As PrintDocument
        Get
            Return m_ReportPrintDocument
        End Get
    End Property

    ''' <summary>
    ''' Gets the report.
    ''' </summary>
    ''' <value>The report.</value>
    Public ReadOnly Property Report As Braretix.Gpl.UI.Reports.Report
        Get
            Return m_Report
        End Get
    End Property

    ''' <summary>
    ''' Gets the StatusBar.
    ''' </summary>
    ''' <value>The StatusBar.</value>
    Public ReadOnly Property StatusBar() As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Get
            Return m_StatusBar
        End Get
    End Property

    ''' <summary>
    '''     Gets a value indicating if a debug session is active.
    ''' </summary>
    ''' <value><c>True</c> if in debug mode, <c>False</c> otherwise.</value>
    Public ReadOnly Property DebugActive() As Boolean
        Get
            ' A paused session still counts as active, so anything gated on DebugActive stays
            ' off while the debugger is paused. With no device platform the result is False,
            ' and AndAlso keeps Debugger from being read in that case.
            Return DevicePlatform IsNot Nothing _
               AndAlso (DevicePlatform.Debugger.Active OrElse DevicePlatform.Debugger.Paused)
        End Get
    End Property

    ''' <summary>
    '''     Gets the server communication object.
    ''' </summary>
    ''' <value>The object server.</value>
    Public ReadOnly Property ObjectServer() As IObjectServer
        Get
            Return m_ObjectServer
        End Get
    End Property

    ''' <summary>
    ''' Gets the ResourcesViewer.
    ''' </summary>
    Public ReadOnly Property ResourcesViewer() As Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourcesViewer
        Get
            Return m_ResourcesViewer
        End Get
    End Property

    ''' <summary>
    ''' Gets the ErrorList.
    ''' </summary>
    Public ReadOnly Property ErrorList() As Panes.ErrorList
        Get
            Return m_ErrorList
        End Get
    End Property

    ''' <summary>
    ''' Gets the WatchListViewer.
    ''' </summary>
    Public ReadOnly Property WatchListViewer() As Panes.WatchListViewer
        Get
            Return m_WatchListViewer
        End Get
    End Property

    ''' <summary>
    ''' Gets the TasksViewer.
    ''' </summary>
    Public ReadOnly Property TasksViewer() As Panes.TasksViewer
        Get
            Return m_TasksViewer
        End Get
    End Property

    ''' <summary>
    ''' Gets the StatsListView.
    ''' </summary>
    Public ReadOnly Property StatsListView() As ListView
        Get
            Return m_StatsListView
        End Get
    End Property

    ''' <summary>
    ''' Gets the SearchWindow.
    ''' </summary>
    Public ReadOnly Property SearchWindow() As Forms.FindSymbol
        Get
            Return m_SearchWindow
        End Get
    End Property

    ''' <summary>
    ''' Gets the SearchResultsPane.
    ''' </summary>
    Public ReadOnly Property SearchResultsPane() As Panes.SymbolicSearch
        Get
            Return m_SearchResultsPane
        End Get
    End Property

    ''' <summary>
    ''' Gets the Dock manager.
    ''' </summary>
    ''' <value>The DockManager.</value>
    Public ReadOnly Property DockManager() As Infragistics.Win.UltraWinDock.UltraDockManager
        Get
            Return m_DockManager
        End Get
    End Property

    ''' <summary>
    ''' Gets the PageSetup dialog.
    ''' </summary>
    ''' <value>The PageSetupDialog.</value>
    Public ReadOnly Property PageSetupDialog As Braretix.Gpl.UI.Printing.PageSetupDialog
        Get
            Return m_PageSetupDialog
        End Get
    End Property

    ''' <summary>
    '''     Gets the CodeLibraryManager.
    ''' </summary>
    ''' <value>The CodeLibraryManager.</value>
    Public ReadOnly Property CodeLibraryManager As CodeLibraryManager
        Get
            Return m_CodeLibraryManager
        End Get
    End Property

    ''' <summary>
    '''     Gets the list of CodeLibrary.
    ''' </summary>
    ''' <value>The CodeLibrary.</value>
    Public ReadOnly Property CodeLibraries As List(Of Braretix.Gpl.Model.CodeLibrary.CodeLibrary)
        Get
            ' The live list is returned, not a copy, so changes made through it affect every
            ' other reader.
            Return m_CodeLibraries
        End Get
    End Property

    ''' <summary>
    '''     Gets the OutputWindow.
    ''' </summary>
    ''' <value>The OutputWindow.</value>
    Public ReadOnly Property OutputWindow() As OutputWindow
        Get
            Return m_OutputWindow
        End Get
    End Property

    ''' <summary>
    '''     Gets the unique UiPlatform.
    ''' </summary>
    ''' <value>The UI platform.</value>
    Public ReadOnly Property UIPlatform() As UIPlatforms.UIPlatform
        Get
            Return m_UIPlatform
        End Get
    End Property

    ''' <summary>
    '''     Gets the AutoIncrement mode.
    ''' </summary>
    ''' <value>The AutoIncrement mode.</value>
    Public Property AutoIncrementMode() As Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode
        Get
            ' Without a UI platform the mode reads as Disabled, whatever value was last
            ' assigned.
            Return If(UIPlatform Is Nothing, Model.CodeLibrary.AutoIncrementMode.None, UIPlatform.AutoIncrementMode)
        End Get
        Set(value As Braretix.Gpl.Model.CodeLibrary.AutoIncrementMode)
            ' Without a UI platform the assigned value is discarded rather than kept, so a
            ' mode set before the UI platform exists is not applied by this property later.
            If UIPlatform IsNot Nothing Then
                UIPlatform.AutoIncrementMode = value
            End If
        End Set
    End Property

    ''' <summary>
    '''     Gets the BackgroundCompiler.
    ''' </summary>
    ''' <value>The BackgroundCompiler.</value>
    Public ReadOnly Property BackgroundCompiler() As BackgroundCompiler
        Get
            Return m_BackgroundCompiler
        End Get
    End Property

    ''' <summary>
    '''     Gets the ApplicationExtensionManager.
    ''' </summary>
    ''' <value>The ApplicationExtensionManager.</value>
    Public ReadOnly Property ApplicationExtensionManager() As GplApplicationExtensionManager
        Get
            ' Created on first read and given this instance; every later read returns the same
            ' manager.
            If m_ApplicationExtensionManager Is Nothing Then
                m_ApplicationExtensionManager = New GplApplicationExtensionManager(Me)
            End If
            Return m_ApplicationExtensionManager
        End Get
    End Property

    ''' <summary>
    ''' Get the DocumentSupportManager.
    ''' </summary>
    ''' <value>The DocumentSupportManager.</value>
    Public ReadOnly Property DocumentSupportManager As Documents.DocumentSupportManager
        Get
            Return m_DocumentSupportManager
        End Get
    End Property

    ''' <summary>
    ''' Get the default output directory for compilation when saving projects.
    ''' </summary>
    Public ReadOnly Property CompilationOutputDirectory() As String
        Get
            ' The folder is built under the user's Documents folder as
            ' "<Documents>\<CompanyName>\<ProductName>\Compilation", with the two middle names
            ' taken from OdmInfo.
            Dim directoryPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Braretix.Gpl.Info.Odm.OdmInfo.CompanyName)
            directoryPath = Path.Combine(directoryPath, Braretix.Gpl.Info.Odm.OdmInfo.ProductName)
            directoryPath = Path.Combine(directoryPath, "Compilation")
            ' Every read makes sure the folder exists, so callers always get a path they can
            ' write into without checking it first. Directory.CreateDirectory also creates any
            ' missing parent folders. It throws, for example IOException or
            ' UnauthorizedAccessException, when the folder cannot be created, so reading this
            ' property can fail.
            If Not Directory.Exists(directoryPath) Then
                Directory.CreateDirectory(directoryPath)
            End If

            Return directoryPath
        End Get
    End Property

    ''' <summary>
    ''' Get whether the project is being opened.
    ''' </summary>
    Public ReadOnly Property ProjectOpening() As Boolean
        Get
            Return m_ProjectOpening
        End Get
    End Property

    ''' <summary>
    ''' Get whether the GPL is running in standalone or as a NC Copilot plugin.
    '''
    ''' This is used to disable a few features under NC Copilot, such as the WebServices and OPC server tabs, as well as
    ''' the "Activate GRL script interface" checkbox.
    ''' </summary>
    ''' <value><c>True</c> if running standalone, <c>False</c> otherwise</value>
    Public ReadOnly Property IsStandalone() As Boolean
        Get
            Return GplApplicationRuntimeManager.Instance.PluginStarter IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Get whether the app is synchronizing to ensure linked applications have their instances up to date.
    ''' </summary>
    Public Property Synchronizing() As Boolean
        Get
            Return m_Synchronizing
        End Get
        Set(value As Boolean)
            ' The flag is stored before the project is touched, so the getter reports the
            ' requested state even when no project is loaded.
            m_Synchronizing = value

            ' Subscriptions are switched only for the project loaded when the value is set;
            ' with no project manager or no project, only the flag changes. Setting True turns
            ' publishing to subscribers off, and setting False turns it back on.
            If ProjectManager IsNot Nothing AndAlso ProjectManager.Project IsNot Nothing Then
                ' Disable the publishing of changes to subscribers as variables are being synchronized.
                ProjectManager.Project.VariableManager.SubscriptionManagersEnabled = Not value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the work offline manager.
    ''' </summary>
    Public ReadOnly Property WorkOfflineManager() As WorkOfflineManager
        Get
            ' Created on first read and given this instance; every later read returns the same
            ' manager.
            If m_WorkOfflineManager Is Nothing Then
                m_WorkOfflineManager = New WorkOfflineManager(Me)
            End If
            Return m_WorkOfflineManager
        End Get
    End Property

#End Region

End Class
