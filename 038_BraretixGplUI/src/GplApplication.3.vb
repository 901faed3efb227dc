' Maps toolbar and menu tool keys to their handlers, reacts to the main form's show, close and
' closed events, keeps the form attached to the object server taken from the plugin starter's
' connection context, loads code libraries, fills the statistics list after a compilation, and
' builds some toolbar drop-downs just before they open. Server connection changes come from the
' connection service or from a reconnect, are moved onto the UI thread, stop debugging on
' disconnect, refresh the command states and are then re-raised as ServerConnectionStateChanged.
' On closing, debugging is stopped first, then the project is closed (which may cancel the close),
' and only then is the application stopped.
Imports System.IO
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Gpl.UI.Panes
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Runtime
Imports Braretix.Win
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class GplApplication
  Implements IDisposable

#Region "Fields"

#End Region

#Region "Events"

#End Region

#Region "Actions Dictionary"

  ''' <summary>
  ''' Fills m_Actions, keyed by tool key, with the handler each tool runs; entries built with
  ''' ToolClickActionCallback take a handler of a different delegate type than those built with
  ''' ActionCallback.
  ''' </summary>
  Private Sub CreateBasicActions()
    ' Simulation
    m_Actions.Add("StartDebugging", New ActionCallback(AddressOf StartDebugging))
    ' A start entry and a stop entry are both registered, so each can be enabled or run on its
    ' own.
    m_Actions.Add("StopDebugging", New ActionCallback(AddressOf StopDebugging))
    m_Actions.Add("HexDisplay", New ActionCallback(AddressOf ChangeHexadecimalDisplay))
    m_Actions.Add("ClearDebugValues", New ActionCallback(AddressOf ClearDebugValues))
    m_Actions.Add("RoundDebugValues", New ToolClickActionCallback(AddressOf ToggleRoundDebugValues))
    m_Actions.Add("BuildProject", New ActionCallback(AddressOf BuildProject))
    m_Actions.Add("SendToDevice", New ActionCallback(AddressOf SendToDevice))
    m_Actions.Add("GenerateDebug", New ActionCallback(AddressOf UpdateGenerateDebugMessages))
    m_Actions.Add("Synchronize", New ActionCallback(AddressOf Synchronize))

    ' Zoom
    m_Actions.Add("ZoomList", New ToolClickActionCallback(AddressOf UpdateZoomFromToolbar))
    m_Actions.Add("FitSelection", New ActionCallback(AddressOf ZoomToFitSelection))
    m_Actions.Add("WholePage", New ActionCallback(AddressOf ZoomToPageSize))
    m_Actions.Add("ZoomCustom", New ActionCallback(AddressOf ZoomCustom))
    m_Actions.Add("ZoomIn", New ActionCallback(AddressOf ZoomIn))
    m_Actions.Add("ZoomOut", New ActionCallback(AddressOf ZoomOut))
    ' "WholePage" and "ZoomToPageSize" are two keys that run the same handler.
    m_Actions.Add("ZoomToPageSize", New ActionCallback(AddressOf ZoomToPageSize))

    'View menu
    m_Actions.Add("Properties", New ActionCallback(AddressOf ShowProperties))
    m_Actions.Add("ProjectExplorer", New ActionCallback(AddressOf ShowProjectExplorer))
    m_Actions.Add("Toolbox", New ActionCallback(AddressOf ShowToolbox))
    m_Actions.Add("ErrorList", New ActionCallback(AddressOf ShowErrorList))
    m_Actions.Add("WatchList", New ActionCallback(AddressOf ShowWatchList))
    m_Actions.Add("TaskViewer", New ActionCallback(AddressOf ShowTasks))
    m_Actions.Add("Statistics", New ActionCallback(AddressOf ShowStatistics))
    m_Actions.Add("ViewOutput", New ActionCallback(AddressOf ShowOutput))
    m_Actions.Add("ResourcesViewer", New ActionCallback(AddressOf ShowResourceViewer))
    m_Actions.Add("ViewCodeLibrary", New ActionCallback(AddressOf ShowCodeLibrary))
    m_Actions.Add("ViewMessageHistory", New ActionCallback(AddressOf ShowMessageHistory))
    m_Actions.Add("FullScreen", New ActionCallback(AddressOf ToggleFullScreen))
    m_Actions.Add("Thumbnail", New ToolClickActionCallback(AddressOf ThumbnailVisibleToolClicked))
    m_Actions.Add("Gridlines", New ToolClickActionCallback(AddressOf GridlinesVisibleToolClicked))

    'Tools menu
    m_Actions.Add("Customize", New ActionCallback(AddressOf CustomizeToolBars))
    m_Actions.Add("GenerateClass", New ActionCallback(AddressOf GenerateClassFromCurrentView))
    m_Actions.Add("Options", New ActionCallback(AddressOf ShowApplicationOptions))
    m_Actions.Add("DeviceInformation", New ActionCallback(AddressOf DisplayDeviceInformation))
    m_Actions.Add("BuildToolbox", New ActionCallback(AddressOf ShowToolboxBuilder))

    'Developper Tools
    m_Actions.Add("ConnectToServer", New ActionCallback(AddressOf ConnectToServer))
    m_Actions.Add("ConnectToDevice", New ActionCallback(AddressOf SelectDevice))

    'File Menu
    m_Actions.Add("Close", New ActionCallback(AddressOf CloseCurrentDocument))
    ' "SavePopup" and "Save" both run SaveProjectToDatabase, so clicking the popup itself saves
    ' the project.
    m_Actions.Add("SavePopup", New ActionCallback(AddressOf SaveProjectToDatabase))
    m_Actions.Add("Save", New ActionCallback(AddressOf SaveProjectToDatabase))
    m_Actions.Add("ExportToFile", New ActionCallback(AddressOf ExportProjectToFile))
    m_Actions.Add("ExportToDevice", New ActionCallback(AddressOf ExportProjectToDevice))
    ' "ImportPopup" and "ImportFromFile" likewise share ImportProjectFromFile.
    m_Actions.Add("ImportPopup", New ActionCallback(AddressOf ImportProjectFromFile))
    m_Actions.Add("ImportFromFile", New ActionCallback(AddressOf ImportProjectFromFile))
    m_Actions.Add("ImportFromDevice", New ActionCallback(AddressOf ImportProjectFromDevice))
    m_Actions.Add("NewProject", New ActionCallback(AddressOf CreateNewProject))
    m_Actions.Add("CloseProject", New ActionCallback(AddressOf CloseProject))
    m_Actions.Add("PrintPreview", New ActionCallback(AddressOf ShowPrintPreview))
    m_Actions.Add("PrintPopup", New ActionCallback(AddressOf PrintCurrentDocument))
    m_Actions.Add("PrintProject", New ActionCallback(AddressOf PrintProject))
    m_Actions.Add("Print", New ActionCallback(AddressOf PrintCurrentDocument))
    m_Actions.Add("PageSetup", New ActionCallback(AddressOf ShowPageSetup))
    m_Actions.Add("Quit", New ActionCallback(AddressOf Quit))
    m_Actions.Add("ClearMruList", New ActionCallback(AddressOf ClearMruList))
    ' The recent project list is wired through ManageImportProjectFromFile with a tool-click
    ' callback.
    m_Actions.Add("RecentProjectList", New ToolClickActionCallback(AddressOf ManageImportProjectFromFile))
    m_Actions.Add("PrintReport", New ActionCallback(AddressOf OpenPrintReportOptions))
    m_Actions.Add("WorkOffline", New ActionCallback(AddressOf ToggleWorkOfflineMode))

    m_Actions.Add("AutoConvertProject", New ActionCallback(AddressOf AutoConvertProject))
    ' The convert popup and "AutoConvertProject" both run AutoConvertProject.
    m_Actions.Add("ConvertProjectPopup", New ActionCallback(AddressOf AutoConvertProject))
    m_Actions.Add("CustomConvertProject", New ActionCallback(AddressOf ConvertProjectUsingCustomFile))

    m_Actions.Add("ProtectProject", New ActionCallback(AddressOf ProtectProject))

    ' Align menu
    m_Actions.Add("AlignLefts", New ActionCallback(AddressOf AlignShapesLeft))
    m_Actions.Add("AlignTops", New ActionCallback(AddressOf AlignShapesTop))
    m_Actions.Add("AlignRights", New ActionCallback(AddressOf AlignShapesRight))
    m_Actions.Add("AlignBottoms", New ActionCallback(AddressOf AlignShapesBottom))
    m_Actions.Add("AlignCenters", New ActionCallback(AddressOf AlignShapesCenter))
    m_Actions.Add("AlignMiddles", New ActionCallback(AddressOf AlignShapesMiddle))
    m_Actions.Add("SameWidth", New ActionCallback(AddressOf MakeShapesSameWidth))
    m_Actions.Add("HorizontalSpacingEqual", New ActionCallback(AddressOf MakeShapesHorizontalSpacingEqual))
    m_Actions.Add("VerticalSpacingEqual", New ActionCallback(AddressOf MakeShapesVerticalSpacingEqual))

    ' Edit menu
    m_Actions.Add("Cut", New ActionCallback(AddressOf CutSelectedItems))
    m_Actions.Add("Copy", New ActionCallback(AddressOf CopySelectedItems))
    m_Actions.Add("Paste", New ActionCallback(AddressOf PasteItems))
    ' This key comes from CollapseExpandToolKey rather than a literal, so any change to that
    ' member must match the toolbar tool key.
    m_Actions.Add(CollapseExpandToolKey, New ActionCallback(AddressOf ToggleCollapsedBlocksState))
    m_Actions.Add("Duplicate", New ActionCallback(AddressOf DuplicateSelectedItems))
    m_Actions.Add("Delete", New ActionCallback(AddressOf DeleteSelectedItems))
    m_Actions.Add("Undo", New ActionCallback(AddressOf UndoLastCommand))
    m_Actions.Add("Redo", New ActionCallback(AddressOf RedoNextCommand))
    m_Actions.Add("SelectAll", New ActionCallback(AddressOf SelectAllItems))
    m_Actions.Add("SaveAsCodeSnippet", New ActionCallback(AddressOf SaveSelectionAsCodeSnippet))
    m_Actions.Add("Find", New ActionCallback(AddressOf FindSymbol))
    m_Actions.Add("Replace", New ActionCallback(AddressOf ReplaceSymbol))

    'Help Menu
    m_Actions.Add("HelpContents", New ActionCallback(AddressOf ShowHelpContents))
    m_Actions.Add("HelpOnSelectedObject", New ActionCallback(AddressOf ShowHelpOnSelectedObject))
    m_Actions.Add("About", New ActionCallback(AddressOf ShowAboutBox))

    'Property Grid
    m_Actions.Add("Reset", New ActionCallback(AddressOf ResetPropertyGridValue))

    m_Actions.Add("MonitorAllOutputs", New ActionCallback(AddressOf MonitorSelectedBlocksOutputs))
    ' Dynamic Encapsulation
    m_Actions.Add("EncapsulateCustom", New ActionCallback(AddressOf EncapsulateSelectionInCustomBlock))
    m_Actions.Add("EncapsulateConditional", New ActionCallback(AddressOf EncapsulateSelectionInConditionalBlock))

    'Custom Block
    m_Actions.Add("AutoLinkSelection", New ActionCallback(AddressOf AutoLinkSelectedBlocks))
    ' Manage the parent level of custom block - Display the drawing
    m_Actions.Add("ShowParentLevel", New ActionCallback(AddressOf ShowDrawingParentLevel))

    'Project explorer
    m_Actions.Add("ViewContent", New ActionCallback(AddressOf ViewSelectedDocumentInProjectExplorer))
    m_Actions.Add("Show", New ActionCallback(AddressOf ShowSelectedObjectInProjectExplorer))
    m_Actions.Add("DeleteObject", New ActionCallback(AddressOf DeleteSelectedObjectInProjectExplorer))
    m_Actions.Add("Rename", New ActionCallback(AddressOf RenameSelectedObjectInProjectExplorer))
    m_Actions.Add("DuplicateDocument", New ActionCallback(AddressOf DuplicateSelectedObjectInProjectExplorer))

    ' Output Pane
    m_Actions.Add("ClearText", New ActionCallback(AddressOf ClearText))
  End Sub

#End Region

#Region "Current Object Properties"

  ''' <summary>
  ''' Connects only when no server is attached yet and a plugin starter exists, because
  ''' ConnectToConnectionContext reads the starter's connection context.
  ''' </summary>
  Private Sub m_MainForm_Shown(sender As Object, e As EventArgs) Handles m_MainForm.Shown

    If ObjectServer Is Nothing AndAlso GplApplicationRuntimeManager.Instance.PluginStarter IsNot Nothing Then
      ConnectToConnectionContext()
    End If

  End Sub

  ''' <summary>
  ''' Stops debugging first (asking the user when needed), then closes the project, and only when
  ''' both succeed clears tool tags and stops the application; setting e.Cancel at either step
  ''' leaves the form open.
  ''' </summary>
  Private Sub m_MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles m_MainForm.FormClosing

    If DebugActive Then
      'if the debug is active, ask it to the user.
      Dim MsgResult As DialogResult = DialogResult.Yes

      ' On a Windows shutdown or a Task Manager close, MsgResult stays Yes, so debugging is
      ' stopped without a prompt.
      If Not e.CloseReason = CloseReason.WindowsShutDown AndAlso Not e.CloseReason = CloseReason.TaskManagerClosing Then
        MsgResult = MessageBox.Show("Do you want to stop debugging?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
      End If

      If MsgResult = DialogResult.No Then
        e.Cancel = True
        Return
      Else
        StopDebugging()
      End If
    End If

    ' When CloseProject returns False, the close is cancelled and nothing below runs, so the
    ' toolbars and application stay intact.
    If Not CloseProject(m_AskToSaveProjectOnQuit) Then
      e.Cancel = True
      Return
    End If

    'disable the activation of menus when closing 
    ' (the docks are closed and this generates activation)
    Dim toolEnumerator = m_ToolBars.Tools.GetEnumerator()
    While toolEnumerator.MoveNext()
      toolEnumerator.Current.SharedProps.Tag = Nothing
    End While

    ' Stops the application after the tool tags are cleared, so activations raised while the docks
    ' close find no tag.
    StopApplication()

    ' On a Windows shutdown, Close is called on the form once cleanup is done.
    If e.CloseReason = CloseReason.WindowsShutDown Then
      MainForm.Close()
    End If

  End Sub

  ''' <summary>
  ''' Saves the form bounds to the settings; when the form is maximized or minimized, RestoreBounds
  ''' gives the normal-state size and location, so the next start opens at the last normal bounds.
  ''' </summary>
  Private Sub m_MainForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles m_MainForm.FormClosed

    Dim size = If(m_MainForm.WindowState = FormWindowState.Normal, m_MainForm.Size, m_MainForm.RestoreBounds.Size)
    Dim position = If(m_MainForm.WindowState = FormWindowState.Normal, m_MainForm.Location, m_MainForm.RestoreBounds.Location)

    ' When the size fills the screen, only the location is saved and MainFormSize keeps its
    ' previous value.
    If Not WindowsUtils.IsFullScreenSize(size, m_MainForm) Then

      ' The saved location passes through GetLocationInsideScreen along with the form.
      My.Settings.MainFormLocation = WindowsUtils.GetLocationInsideScreen(m_MainForm, position)
      My.Settings.MainFormSize = size

    Else
      'for full screen mode, same behaviour than maximized. maximized correct
      ' the location. Yet, if we put a correct maximize location, it will place
      ' the form in full screen mode on the correct screen (scaling  will look weird
      ' but not cutted with excelent resolution)
      My.Settings.MainFormLocation = Screen.FromControl(m_MainForm).Bounds.Location

    End If
    ' The state is stored as its enum name, for example "Maximized".
    My.Settings.MainFormWindowState = m_MainForm.WindowState.ToString()
    ' Writes the settings to disk; without this the values above last only for this session.
    My.Settings.Save()

  End Sub

  ''' <summary>
  ''' Reattaches to the current connection context, then refreshes which commands are enabled.
  ''' </summary>
  Private Sub OnObjectServerConnected(sender As Object, e As EventArgs)

    ConnectToConnectionContext()
    ActivateOrDeactivateCommands()

  End Sub

  ''' <summary>
  ''' Swaps m_ObjectServer for the server of the plugin starter's connection context, moving the
  ''' state-change subscription and the form synchronizer to it, reports its current state, and then
  ''' connects the context's device or asks for one.
  ''' </summary>
  Private Sub ConnectToConnectionContext()

    ' With no connection context, the current server and its subscriptions are left untouched.
    If GplApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext Is Nothing Then
      Return
    End If

    ' Unsubscribes from the old server's connection service before replacing it, so that server
    ' stops calling OnObjectServerConnectionStateChanged and a reconnect to the same server does
    ' not add the handler twice.
    If m_ObjectServer IsNot Nothing AndAlso m_ObjectServer.GetService(Of IConnectionService)() IsNot Nothing Then
      RemoveHandler m_ObjectServer.GetService(Of IConnectionService).ConnectionStateChanged, AddressOf OnObjectServerConnectionStateChanged
    End If

    ' The replaced server is closed as StopApplication closes the current one, so that it no longer reports
    ' through the form. The LNS server is one instance: connecting to it again keeps it open.
    If m_ObjectServer IsNot Nothing AndAlso m_ObjectServer IsNot GplApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Server Then
      ' The synchronizer is cleared before the connection is closed, so the closed server no
      ' longer routes events through the form.
      If TypeOf m_ObjectServer Is IEventSynchronizable Then CType(m_ObjectServer, IEventSynchronizable).Synchronizer = Nothing
      m_ObjectServer.CloseConnection()
    End If

    m_ObjectServer = GplApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Server

    ' Subscribes only when the new server offers a connection service; a server without one never
    ' raises state changes here.
    If m_ObjectServer IsNot Nothing AndAlso m_ObjectServer.GetService(Of IConnectionService)() IsNot Nothing Then
      AddHandler m_ObjectServer.GetService(Of IConnectionService).ConnectionStateChanged, AddressOf OnObjectServerConnectionStateChanged
    End If

    ' Force form as synchronizer
    Dim synchronizeInvoke = TryCast(ObjectServer, IEventSynchronizable)
    If ObjectServer IsNot Nothing AndAlso synchronizeInvoke IsNot Nothing Then
      synchronizeInvoke.Synchronizer = m_MainForm
    End If

    ' Raises one state notification at once, built from the new server's IsOpen; it reports
    ' disconnected when there is no server.
    OnServerConnectionStateChanged(New ConnectionStateChangedEventArgs(ObjectServer IsNot Nothing AndAlso ObjectServer.IsOpen, ObjectServer))

    ' When the context also names a device, connection to it starts right away.
    If GplApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Device IsNot Nothing Then
      ConnectToDevice(GplApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Device, True, True, True)
    End If

    ' When no device platform exists after that step, SelectDevice lets the user choose one.
    If DevicePlatform Is Nothing Then
      SelectDevice()
    End If

  End Sub

  Private Sub OnObjectServerConnectionStateChanged(sender As Object, e As ConnectionStateChangedEventArgs)

    OnServerConnectionStateChanged(e)

  End Sub

  ''' <summary>
  ''' Ignores changes while the application is closing; otherwise re-runs itself on the UI thread
  ''' through BeginInvoke, so the work below always happens on the form's thread.
  ''' </summary>
  Private Sub OnServerConnectionStateChanged(e As ConnectionStateChangedEventArgs)

    If m_ClosingApplication Then
      Return
    End If

    If MainForm.InvokeRequired Then
      MainForm.BeginInvoke(New System.Action(Of ConnectionStateChangedEventArgs)(AddressOf OnServerConnectionStateChanged), e)
      Return
    End If

    ' A lost connection ends any debug session; exceptions from StopDebugging are swallowed, so
    ' the refresh and the event below still happen.
    If DebugActive AndAlso Not e.Connected Then
      Try
        StopDebugging()
      Catch ex As Exception
      End Try
    End If

    ActivateOrDeactivateCommands()

    ' Listeners get the same arguments, already on the UI thread.
    RaiseEvent ServerConnectionStateChanged(Me, e)

  End Sub

  ''' <summary>
  ''' Rebuilds m_CodeLibraries with the company library first and the user library second; any
  ''' library that fails to load is logged and skipped, so the other one still loads.
  ''' </summary>
  Public Sub LoadCodeLibraries()

    'clear the list
    m_CodeLibraries.Clear()

    'add the company code library
    Dim libraryPath As String = Path.Combine(Application.StartupPath, "CodeLibrary")
    ' The company library lives under the startup folder in CodeLibrary\<CompanyCodeLibraryName>.
    libraryPath = Path.Combine(libraryPath, OdmInfo.CompanyCodeLibraryName)
    ' It is added only when that name is set and the folder exists, and it is marked Locked.
    If Not String.IsNullOrEmpty(OdmInfo.CompanyCodeLibraryName) AndAlso Directory.Exists(libraryPath) Then
      Try
        Dim codeLibrary = New CodeLibrary.CodeLibrary(libraryPath)
        codeLibrary.Locked = True
        m_CodeLibraries.Add(codeLibrary)
      Catch ex As Exception
        ErrorManager.LogError(ex, "Cannot load code library. Invalid file detected.")
      End Try
    End If

    'add user code library
    libraryPath = GetApplicationDocumentsPath()
    libraryPath = Path.Combine(libraryPath, OdmInfo.UserCodeLibraryName)
    ' The user library under the documents path is always attempted, with no check that the folder
    ' exists; any failure is left to the constructor and logged.
    Try
      m_CodeLibraries.Add(New CodeLibrary.CodeLibrary(libraryPath))
    Catch ex As Exception
      ErrorManager.LogError(ex, "Cannot load code library. Invalid file detected.")
    End Try
  End Sub

  ''' <summary>
  ''' Clears the list, then, only when the output has a compiler, adds code size, RAM, compile time
  ''' and per-resource usage lines; with no compiler the list stays empty.
  ''' </summary>
  Public Sub DisplayStats(output As CompilationOutput)

    ClearStats()
    'add the informations
    If output.ProjectCompiler IsNot Nothing Then
      ' Integer.MaxValue marks unlimited code space, so only the size is shown; otherwise 12000 of
      ' 65536 bytes shows as "12,000 / 65,536 bytes  (18%)".
      If output.ProjectCompiler.MaximumCodeSize = Integer.MaxValue Then
        m_StatsListView.Items.Add(String.Format("Code space usage: {0:#,#} bytes", output.CodeSize))
      Else
        m_StatsListView.Items.Add(String.Format("Code space usage: {0:#,#} / {1:#,#} bytes  ({2:0%})", output.CodeSize, output.ProjectCompiler.MaximumCodeSize, CDbl(output.CodeSize) / CDbl(output.ProjectCompiler.MaximumCodeSize)))
      End If
      ' A RAM limit above 100000 is shown as a bare count; otherwise 300 of 1000 shows as "300 /
      ' 1,000 elements  (30%)".
      If output.ProjectCompiler.MaximumRamSize > 100000 Then
        m_StatsListView.Items.Add(String.Format("RAM usage: {0:0} elements", output.RamUsage))
      Else
        m_StatsListView.Items.Add(String.Format("RAM usage: {0:#,#} / {1:#,#} elements  ({2:0%})", output.RamUsage, output.ProjectCompiler.MaximumRamSize, CDbl(output.RamUsage) / CDbl(output.ProjectCompiler.MaximumRamSize)))
      End If
      ' Time is shown in seconds with three decimals, for example "1.234".
      m_StatsListView.Items.Add(String.Format("Compiled in: {0:0.000} seconds", output.CompilationTime.TotalSeconds))

      'Display the informations for the objects
      m_StatsListView.Items.Add("----------------- Objects Usage -----------------")

      ' Resource types come from the platform and are sorted by display name, so the lines appear
      ' in alphabetical order.
      Dim objectResources = DevicePlatform.GetAllResourceTypes()

      'Sort the resources in alphabetical order
      objectResources.Sort(Function(x As Type, y As Type) _
          Collections.Comparer.Default.Compare(ResourceManager.GetResourceDisplayName(x), _
                                    ResourceManager.GetResourceDisplayName(y)))

      ' A resource is listed only if the platform supports it and the type (or a base type)
      ' carries IncludeInStatisticsAttribute.
      For Each res In objectResources
        If m_DevicePlatform.IsResourceSupported(res) AndAlso _
            res.IsDefined(GetType(IncludeInStatisticsAttribute), True) Then

          'We must use casting and not CObj(...) because it seems that CObj will return true in all cases.
          Dim include As IncludeInStatisticsAttribute = DirectCast(res.GetCustomAttributes(GetType(IncludeInStatisticsAttribute), True)(0), IncludeInStatisticsAttribute)
          ' An attribute whose Include is False hides the resource even though it is present.
          If include.Include Then
            Dim max As Integer = m_DevicePlatform.GetMaximumNumberOfResource(res)
            ' A resource counts as unlimited when the platform limit is Integer.MaxValue or the
            ' attribute says Unlimited; the same flag is also passed to the usage count.
            Dim und As Boolean = (max = Integer.MaxValue) OrElse include.Unlimited
            Dim used As Integer = m_ProjectManager.Project.ResourceManager.UsedResources.GetResourceUsageCount(res, und)
            Dim name As String = ResourceManager.GetResourceDisplayName(res)
            If und Then
              m_StatsListView.Items.Add(String.Format("{0} : {1}", name, used))
            Else
              ' A limited resource with 4 used out of 16 shows as "Name : 4 / 16  (25%)".
              m_StatsListView.Items.Add(String.Format("{0} : {1} / {2}  ({3:0%})", name, used, max, CDbl(used) / CDbl(max)))
            End If
          End If
        End If
      Next
    End If
  End Sub

  Public Sub ClearStats()

    m_StatsListView.Items.Clear()

  End Sub

#End Region

#Region "Event Handlers"

  ''' <summary>
  ''' Looks up the dock pane that hosts the control, shows it in case it was closed, and then
  ''' activates it.
  ''' </summary>
  Public Sub ShowDockedControl(control As Control)

    m_DockManager.ControlPanes(control).Show()
    m_DockManager.ControlPanes(control).Activate()

  End Sub

  ''' <summary>
  ''' Command states are re-evaluated on both activation and deactivation, since the enabled
  ''' commands depend on which pane is active.
  ''' </summary>
  Private Sub udmMain_PaneActivate(ByVal sender As Object, ByVal e As ControlPaneEventArgs) Handles _
    m_DockManager.PaneActivate, m_DockManager.PaneDeactivate

    ActivateOrDeactivateCommands()

  End Sub

  Private Sub m_ToolBars_BeforeDisplayCustomizeDialog(sender As Object, e As BeforeDisplayCustomizeDialogEventArgs) Handles _
    m_ToolBars.BeforeDisplayCustomizeDialog

    ' Keeps the toolbar customize dialog out of the Windows taskbar.
    e.CustomizerForm.ShowInTaskbar = False
  End Sub

  Private Sub m_ToolBars_BeforeToolbarListDropdown(sender As Object, e As BeforeToolbarListDropdownEventArgs) Handles _
    m_ToolBars.BeforeToolbarListDropdown

    ' Removes the quick access toolbar add/remove and position items from the toolbar list
    ' drop-down.
    e.ShowQuickAccessToolbarAddRemoveMenuItem = False
    e.ShowQuickAccessToolbarPositionMenuItem = False
  End Sub

  Private Sub m_ToolBars_BeforeToolDropdown(sender As Object, e As BeforeToolDropdownEventArgs) Handles _
    m_ToolBars.BeforeToolDropdown

    ' Several popups are filled or updated just before they open, chosen by tool key; keys not
    ' listed open unchanged.
    Select Case e.Tool.Key

      Case "DrawingContext"
        ManageDrawingContextDropDown()

      Case "ProjectContext"
        ' exit the event if no project selected
        If m_ProjectExplorer.SelectedNodes.Count = 0 Then
          e.Cancel = True
          Return
        End If
        ActivateOrDeactivateProjectContextCommands()

      Case "PortFormat"
        ManagePortFormatPopupMenuDropDown()

      Case "PortVisibilityInput"
        ManagePortVisibilityInput()
      Case "PortVisibilityOutput"
        ManagePortVisibilityOutput()

      Case "ReplaceBlock"
        ManageReplaceBlocks()
    End Select
  End Sub

  ''' <summary>
  ''' Manage the structure of the replace block menu
  ''' </summary>
  Private Sub ManageReplaceBlocks()

    ' Rebuilds the replace block popup each time it opens, from the replacements the platform's
    ' manager offers for the active drawing's selection.
    Dim replaceCommand As PopupMenuTool = DirectCast(m_ToolBars.Tools("ReplaceBlock"), PopupMenuTool)

    Dim keys As New List(Of String)
    ' find the replace manager for the current theme
    Dim manager As BlockReplace.BlockReplaceManager = DevicePlatform.BlockReplaceManager
    ' Platforms without a replace manager hide the popup.
    If manager Is Nothing Then
      replaceCommand.SharedProps.Visible = False
      Return
    End If

    ' Clear the menu
    For Each item As ToolBase In replaceCommand.Tools
      ' Keys are gathered first, so the popup's tool collection isn't changed while it is being
      ' enumerated.
      keys.Add(item.Key)
    Next

    For Each key As String In keys
      ' Removing from the toolbar manager's root collection removes the old buttons completely, so
      ' their ReplaceBlock# keys can be used again below.
      m_ToolBars.Tools.Remove(m_ToolBars.Tools(key))
    Next

    ' get the selelcted object
    Dim doc As DrawingDocumentController = DirectCast(m_ProjectManager.ActiveDocument, DrawingDocumentController)
    ' find the list of possible replace
    Dim list As List(Of Global.Braretix.Gpl.Model.BlockReplace.BlockReplaceElementInfo) = manager.FindTypeList(doc.SelectedObjects)

    ' Create the replace commands
    Dim count As Integer = 0
    ' Buttons get keys "ReplaceBlock#0", "ReplaceBlock#1" and so on, and each Tag carries the
    ' replacement type for the click that follows.
    For Each info As Global.Braretix.Gpl.Model.BlockReplace.BlockReplaceElementInfo In list

      Dim replaceButton As New ButtonTool("ReplaceBlock#" & count)
      count += 1
      replaceButton.SharedProps.Category = "ReplaceBlock"
      replaceButton.SharedProps.Caption = info.Name
      replaceButton.SharedProps.Tag = info.Type
      replaceButton.CustomizedImage = info.Image
      ' These temporary buttons are kept out of the customize dialog.
      replaceButton.SharedProps.ShowInCustomizer = False
      ' A tool has to be in the manager's root collection before AddTool can place it in the popup
      ' by key.
      m_ToolBars.Tools.Add(replaceButton)
      replaceCommand.Tools.AddTool(replaceButton.Key)
    Next

    ' When no replacement matches, a disabled "None" item is added instead of leaving the popup
    ' empty.
    If count = 0 Then
      Dim replaceButton As New ButtonTool("ReplaceBlock#None")
      replaceButton.SharedProps.Category = "ReplaceBlock"
      replaceButton.SharedProps.Caption = "None"
      replaceButton.SharedProps.Enabled = False
      replaceButton.SharedProps.ShowInCustomizer = False
      m_ToolBars.Tools.Add(replaceButton)
      replaceCommand.Tools.AddTool(replaceButton.Key)
    End If

  End Sub

#End Region

End Class
