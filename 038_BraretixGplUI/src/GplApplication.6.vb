' Part of the main application class that drives the drawing editor's context menu, the document
' tabs, the device debug session, building and sending code to the device, and device
' synchronization. The context menu is rebuilt from the current selection by
' BuildContextMenuActions, which feeds each action to AddActionPopupMenuTool and recurses into
' sub-actions. Compiling and sending share one pattern: the background compiler is suspended, its
' active run cancelled, the error list and stats cleared, and the compiler is resumed in a Finally
' only if this code suspended it. Debug-session handlers compile first, check that the device runs
' the current code, then clear and refresh monitored values on worker tasks.
Imports System.IO
Imports System.Threading.Tasks
Imports Microsoft.Win32

Imports Infragistics
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabbedMdi

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.Model.Configuration

Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms

Partial Public Class GplApplication
    Implements IDisposable

#Region "Private Fields"

#End Region

#Region "Events"

#End Region


#Region "Contextual Menu Management"

#Region "Main command setup"

    ''' <remarks>Returns false if no action was added</remarks>
    Private Function AddActionPopupMenuTool(forObject As Object, parentTool As PopupMenuTool, action As ObjectActionInfo, insertionIndex As Integer, setFirstInBold As Boolean, ByRef toolUniqueIndex As Integer, beginGroup As Boolean) As Boolean

        ' An action that is not valid for the target object adds nothing, so the caller does not
        ' advance its insertion index.
        If Not action.IsActionValid(forObject) Then Return False

        ' Actions with sub-actions become popup menus so their children can be nested; the rest
        ' become plain buttons.
        Dim newTool As ToolBase

        ' Add or update related toolbar

        If action.HasSubActions Then
            ' Keys are made unique with the shared counter, e.g. a counter of 3 gives
            ' "ShapeCommand#3"; the prefix lets BuildContextMenuActions find and remove these
            ' tools later.
            newTool = New PopupMenuTool("ShapeCommand#" & toolUniqueIndex)
        Else
            newTool = New ButtonTool("ShapeCommand#" & toolUniqueIndex)
        End If

        ' The caller passes True only for the tool that lands at position 0, so the first shown
        ' entry is bold.
        If setFirstInBold Then
            newTool.SharedProps.AppearancesSmall.Appearance.FontData.Bold = DefaultableBoolean.True
        End If
        newTool.SharedProps.Caption = action.Text
        ' The tag pairs the action with the object it targets, so the click handler can run the
        ' action against the right object.
        newTool.SharedProps.Tag = New KeyValuePair(Of ObjectActionInfo, Object)(action, forObject)
        newTool.SharedProps.Category = "ShapeCommands"
        newTool.SharedProps.ShowInCustomizer = False
        newTool.SharedProps.Shortcut = action.Shortcut

        ' The tool is registered in the manager's root collection first, because the parent menu
        ' adds an instance by key and the key must already exist.
        m_ToolBars.Tools.Add(newTool)

        Dim effectiveNewTool As ToolBase

        ' Integer.MaxValue means append at the end; any other value inserts at that position.
        If insertionIndex = Integer.MaxValue Then
            effectiveNewTool = parentTool.Tools.AddTool(newTool.Key)
        Else
            effectiveNewTool = parentTool.Tools.InsertTool(insertionIndex, newTool.Key)
        End If

        ' Starts a separator group before this entry when the action asks for one.
        effectiveNewTool.InstanceProps.IsFirstInGroup = beginGroup

        ' Incremented after every created tool, including sub-tools, so keys stay unique across
        ' the whole recursive build.
        toolUniqueIndex += 1

        Dim actionAdded As Boolean = True

        ' Process sub-actions

        If action.HasSubActions Then

            For Each subAction In action.SubActions
                ' Sub-actions are always appended, never bold, and share the counter by reference;
                ' their own return values are ignored because the child count below decides.
                AddActionPopupMenuTool(forObject, CType(newTool, PopupMenuTool), subAction, Integer.MaxValue, False, toolUniqueIndex, subAction.BeginGroup)
            Next

            ' Remove parent if it does not have any sub-commands

            If CType(newTool, PopupMenuTool).Tools.Count = 0 Then
                ' A popup whose sub-actions were all invalid would be an empty menu, so it is
                ' removed from both the parent and the root collection and reported as not added.
                parentTool.Tools.Remove(newTool)
                m_ToolBars.Tools.Remove(newTool)
                actionAdded = False
            End If

        End If

        Return actionAdded

    End Function

    ''' <summary>
    ''' Rebuilds the drawing context menu from the current selection; which objects each action
    ''' targets depends on whether it came from the selected shape itself or from a shared source.
    ''' </summary>
    Private Sub BuildContextMenuActions()

        ' Remove previously defined shape commands
        ' We go backwards because during the removing some tools are removed as well
        ' within the same collection. By going backwards we avoid screwing up the loop.

        For i = m_ToolBars.Tools.Count - 1 To 0 Step -1
            ' Only tools created by AddActionPopupMenuTool carry this prefix, so other tools in
            ' the manager are kept.
            If m_ToolBars.Tools(i).Key.StartsWith("ShapeCommand#") Then
                m_ToolBars.Tools.RemoveAt(i)
            End If
        Next

        ' Build and insert actions

        Dim drawingController = CType(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)

        ' Stays Nothing when no selection case applies, which leaves the menu without shape
        ' commands.
        Dim actions As List(Of ObjectActionInfo) = Nothing
        ' Holds the captions of the selected object's own actions; later they route each action
        ' either to that object or to the shared instance.
        Dim objectInstanceLabels = New List(Of String)

        ' Target for actions that do not belong to the single selected object: the referenced
        ' block, the selected links, or the selected object array.
        Dim sharedMemoryInstance As Object = Nothing

        ' Single graphical object selected: its own actions are the base list.
        If drawingController.SelectedObjects.Length = 1 AndAlso TypeOf drawingController.SelectedObjects(0) Is IGraphicalObject Then

            Dim selectedObject = drawingController.SelectedObjects(0)
            actions = ObjectActionManager.GetActionsForObject(selectedObject)

            For Each action As ObjectActionInfo In actions
                objectInstanceLabels.Add(action.Text)
            Next

            If TypeOf drawingController.SelectedObjects(0) Is IReferenceObject Then

                ' For a reference object the referenced instance is expected to be a Block, since
                ' its Name is used in the caption below.
                sharedMemoryInstance = CType(drawingController.SelectedObjects(0), IReferenceObject).GetReferenceObject

                If sharedMemoryInstance IsNot Nothing Then
                    Dim sharedMemoryOriginalActions As New List(Of ObjectActionInfo)
                    sharedMemoryOriginalActions = ObjectActionManager.GetActionsForObject(sharedMemoryInstance)

                    ' Wraps all of the referenced block's actions in one submenu captioned with
                    ' the block name.
                    Dim sourceBlockAction = New Shapes.ShapeActionInfo("Source '" & (CType(sharedMemoryInstance, Block)).Name & "'", Nothing, Nothing)
                    sourceBlockAction.SubActions.AddRange(sharedMemoryOriginalActions.ToArray)

                    ' The first action is taken out before sorting and put back afterwards, so it
                    ' stays on top. With [Open, B, A] plus the new source entry, the result is
                    ' Open followed by the sorted remainder.
                    Dim firstAction As Object = Nothing
                    If actions.Count > 0 Then
                        firstAction = actions(0)
                        actions.Remove(firstAction)
                    End If

                    actions.Add(sourceBlockAction)
                    actions.Sort(AddressOf ObjectActionManager.OnSortActionsByDefault)

                    If firstAction IsNot Nothing Then
                        actions.Insert(0, firstAction)
                    End If
                End If
            End If

        ElseIf Me.m_ProjectManager.ActiveDocument IsNot Nothing Then

            ' Reached when the selection is not a single graphical object; link actions are
            ' offered only for an unlocked document with one selected object and at least one
            ' selected link.
            If Not Me.m_ProjectManager.ActiveDocument.Locked AndAlso drawingController.SelectedObjects.Length = 1 AndAlso drawingController.SelectedLinks.Count > 0 Then
                actions = GetLinkActions(drawingController.SelectedLinks)
                sharedMemoryInstance = drawingController.SelectedLinks
            End If

            ' A multi-selection replaces any link actions chosen just above.
            If drawingController.SelectedObjects.Length > 1 Then
                ' Case of multiple shapes are selected

                actions = GetMultipleShapesActions(drawingController.SelectedObjects)

                If actions.Count > 0 Then
                    sharedMemoryInstance = drawingController.SelectedObjects
                End If
            End If

        End If

        ' toolIndex counts only added tools, so a skipped action does not leave a gap: with
        ' actions A (invalid), B, C, B goes to position 0 in bold and C to 1.
        If actions IsNot Nothing AndAlso actions.Count > 0 Then

            Dim toolUniqueIndex As Integer = 0
            Dim toolIndex As Integer = 0

            For i = 0 To actions.Count - 1

                ' Captions found in the selected object's own list target that object; every other
                ' action, including the source submenu, targets the shared instance.
                If AddActionPopupMenuTool(If(objectInstanceLabels.Contains(actions(i).Text), drawingController.SelectedObjects(0), sharedMemoryInstance),
                                          CType(m_ToolBars.Tools("DrawingContext"), PopupMenuTool),
                                          actions(i),
                                          toolIndex, toolIndex = 0, toolUniqueIndex, actions(i).BeginGroup) Then
                    toolIndex += 1
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Collects actions for a multi-selection: an optional tag-based transform followed by the
    ''' actions common to all selected objects.
    ''' </summary>
    Private Function GetMultipleShapesActions(selectedObjects() As Object) As List(Of ObjectActionInfo)

        Dim selectedObjectsActions As New List(Of ObjectActionInfo)
        ' The tag transform changes the drawing, so it is offered only outside debugging and on an
        ' unlocked document.
        If Not DebugActive AndAlso Not Me.m_ProjectManager.ActiveDocument.Locked Then
            Select Case ProjectManager.Project.TagManager.GetObjectsAction(selectedObjects)
                Case TagAction.RemoveHubAndTargets
                    selectedObjectsActions.Add(New Shapes.ShapesActionInfo("Transform to direct links", Nothing, AddressOf OnTransformObjectstoLinks))
            End Select
        End If

        ' Collect common shapes actions

        Dim commonShapesActions As List(Of ObjectActionInfo) = ObjectActionManager.GetActionsForObject(selectedObjects)
        If commonShapesActions.Count > 0 Then
            selectedObjectsActions.AddRange(commonShapesActions)
        End If

        Return selectedObjectsActions

    End Function

#End Region

#Region "Toggle bar visibility"

    ''' <summary>
    ''' The state button's tag holds the key of the toolbar it controls; its checked state becomes
    ''' that toolbar's visibility, and unknown keys are ignored.
    ''' </summary>
    Private Sub ManageToolbarsVisibility(tool As ToolBase)
        If m_ToolBars.Toolbars.Exists(CType(tool.SharedProps.Tag, String)) Then
            m_ToolBars.Toolbars(CType(tool.SharedProps.Tag, String)).Visible = CType(tool, StateButtonTool).Checked
        End If
    End Sub

#End Region

#End Region

#Region "Mdi TabGroup related events management"

    ''' <summary>
    ''' We activate another document
    ''' </summary>
    Private Sub m_MdiManager_TabSelected(sender As Object, e As MdiTabEventArgs) Handles m_MdiManager.TabSelected
        ' During debugging the monitored set is rebuilt from the visible drawing documents on a
        ' worker task, keeping the UI thread free.
        If DebugActive Then
            System.Threading.Tasks.Task.Run(Sub()
                         DevicePlatform.Debugger.ClearMonitoredDocuments()
                         For Each drawingDocument As IDrawingDocument In GetVisibleDocuments(Of IDrawingDocument)()
                             DevicePlatform.Debugger.AddDocumentToMonitor(drawingDocument)
                         Next
                     End Sub)
        End If
    End Sub

    Private Sub m_MdiManager_TabDisplayed(sender As Object, e As MdiTabEventArgs) Handles m_MdiManager.TabDisplayed
        SetTabProperties(e.Tab)
    End Sub


    ''' <summary>
    ''' Views that host a document make their controller the active document before command states
    ''' are refreshed.
    ''' </summary>
    Private Sub mdiManager_TabActivated(sender As Object, e As MdiTabEventArgs) Handles m_MdiManager.TabActivated
        If TypeOf e.Tab.Form Is Views.IDocumentView Then
            CType(Me.m_ProjectManager, ProjectManager).ActivateDocument(CType(e.Tab.Form, Views.IDocumentView).DocumentController)
        End If
        ActivateOrDeactivateCommands()
    End Sub

    Private Sub mdiManager_TabClosed(sender As Object, e As MdiTabEventArgs) Handles m_MdiManager.TabClosed
        ActivateOrDeactivateCommands()
        ' With no MDI children left, the active document is cleared; the cast of Nothing selects
        ' the DocumentController overload.
        If m_MainForm.MdiChildren.Length = 0 Then
            CType(Me.m_ProjectManager, ProjectManager).ActivateDocument(CType(Nothing, DocumentController))
        End If
    End Sub

#End Region

#Region "Routines used for device debugging"

    Public Sub StartDebugging()
        Try
            ' The current hex display toggle is copied to the debugger before the session starts,
            ' so the first values use that format.
            m_DevicePlatform.Debugger.HexadecimalDisplay = CType(m_ToolBars.Tools("HexDisplay"), StateButtonTool).Checked
            m_DevicePlatform.Debugger.StartDebugging(m_ProjectManager.Project, m_DevicePlatform.Compiler.Output)

        Catch ex As InvalidOperationException
            ' InvalidOperationException is shown to the user as an error box; every other
            ' exception is rethrown.
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub StopDebugging()
        ' Without a device platform there is no debugger to stop, so the user is told to select a
        ' device.
        If m_DevicePlatform Is Nothing Then
            MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBeSelected, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            m_DevicePlatform.Debugger.StopDebugging()

            ' The shape query covers the whole project, so composite blocks are re-enabled for
            ' debugging whenever the project has at least one drawing document.
            For Each document As IDocument In ProjectManager.Project.Documents
                If TypeOf document Is IDrawingDocument Then
                    Dim allCompositeBlocks As New List(Of Shape)
                    allCompositeBlocks = ProjectManager.Project.GetShapesOfType(GetType(CompositeBlock), True)
                    For Each cb As CompositeBlock In allCompositeBlocks
                        cb.IsEnabledInDebug = True
                    Next
                End If
            Next
            ' Clearing the shown debug values on stop is controlled by a user setting.
            If My.Settings.ClearDebugWhenStopDebugging Then ClearDebugValues()
        End If
    End Sub

    Private Sub ChangeHexadecimalDisplay()
        ' The toggle applies at once only when a debugger exists; otherwise StartDebugging picks
        ' it up later.
        If Me.m_DevicePlatform.Debugger IsNot Nothing Then
            Me.m_DevicePlatform.Debugger.HexadecimalDisplay = CType(Me.m_ToolBars.Tools("HexDisplay"), StateButtonTool).Checked
        End If

    End Sub

    Public Sub ClearDebugValues()

        ' Propagate to document views (not only the active one view contains the monitors because background shapes monitors cannot be selected)
        For Each documentController In m_ProjectManager.Documents
            ' Views are cleared first, on the calling thread, since every open drawing view may
            ' show monitors and not only the active one.
            If TypeOf documentController Is DrawingDocumentController Then
                CType(documentController, DrawingDocumentController).ClearDebugValues()
            End If
        Next

        ' Clear platform monitored items

        System.Threading.Tasks.Task.Run(Sub()
                     For Each documentController In m_ProjectManager.Documents
                         If TypeOf documentController Is DrawingDocumentController Then
                             For Each monitor In (From p In CType(documentController.Document, IDrawingDocument).Shapes Where TypeOf p Is Monitor)
                                 CType(monitor, Monitor).ClearMonitoredValue()
                             Next
                         End If
                     Next

                     If Me.DebugActive Then
                         For Each drawingDocument As IDrawingDocument In GetVisibleDocuments(Of IDrawingDocument)()
                             DevicePlatform.Debugger.UpdateDocument(drawingDocument)
                         Next
                     End If
                 End Sub)
    End Sub

    Public Sub ToggleRoundDebugValues(e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
        ' The tool's checked state is passed to every drawing view, so rounding is switched on or
        ' off for all open documents at once.
        Dim tool = CType(e.Tool, StateButtonTool)
        For Each documentController In Me.m_ProjectManager.Documents
            If TypeOf documentController Is DrawingDocumentController Then
                CType(documentController, DrawingDocumentController).RoundDebugValues(tool.Checked)
            End If
        Next

    End Sub

    Protected Sub OnDebugSessionStarting(sender As Object, e As DebugStartingEventArgs)

        ' Starting needs a selected device; otherwise the start is aborted with an exception
        ' instead of being cancelled.
        If Me.m_DevicePlatform Is Nothing OrElse Me.m_DevicePlatform.Device Is Nothing Then

            Throw New InvalidConditionException(My.Resources.UI_Strings.General_DeviceMustBeSelected, My.Resources.UI_Strings.General_DeviceNotSelected)
        End If

        RaiseEvent DebugSessionStarting(Me, e)

        Try
            ' Builds without sending; a failed build cancels the session, and on success the
            ' debugger is handed the fresh output.
            If Not Me.CompileProject(False) Then
                e.Cancel = True
                Exit Sub
            End If

            ' Copy compilation output back into the debug start arguments so that the code can start from the actual executable 
            e.Output = Me.m_DevicePlatform.Compiler.Output
        Catch ex As Exception
        End Try

        Dim isDeviceReady As Boolean = False

        Try
            isDeviceReady = Me.m_DevicePlatform.IsDeviceReadyToDebug(Me.m_DevicePlatform.Compiler)
        Catch inner As Exception
        End Try

        ' Because allowToContinue is always True, the first branch runs when the last compilation
        ' failed, the second when the device is offline, and otherwise the user is asked to build
        ' and send.
        If Not isDeviceReady Then
            Dim allowToContinue = True

            If allowToContinue = Not Me.m_DevicePlatform.Compiler.Output.CompilationSucceeded Then
                e.Cancel = True
                Exit Sub
            ElseIf allowToContinue = Not Me.m_DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("Failed validating project's code compliance of device." & Environment.NewLine & _
                                "The device may be offline or unreachable.",
                                ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
                Exit Sub
            Else
                Dim result = MessageBox.Show("The debugging session cannot start as the code that is currently running in the device is not the current project's code." & Environment.NewLine & _
                                             Environment.NewLine & _
                                             "Do you want to build the project and send the code to the device now?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = DialogResult.Yes Then
                    ' Lets pending UI messages run, such as repainting after the dialog closes,
                    ' before the long compile and send.
                    Application.DoEvents()
                    If Not Me.CompileProject(True) Then
                        e.Cancel = True
                        Exit Sub
                    End If
                    e.Output = Me.m_DevicePlatform.Compiler.Output
                Else
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If

        ' Old monitored values are cleared so the new session starts from empty monitors.
        Me.ClearDebugValues()

    End Sub

    Protected Sub OnDebugSessionStarted(sender As Object, e As EventArgs)
        RaiseEvent DebugSessionStarted(Me, e)

        Me.ActivateOrDeactivateCommands()
        ' The property editor is disabled while debugging so the project cannot be edited during
        ' the session.
        Me.m_PropertyEditor.EnableControl(False, True)

        Me.RefreshMainFormText()
        Me.SetAllTabProperties()

        ' Pushes every visible drawing document to the debugger on a worker task so monitors
        ' receive their first values.
        System.Threading.Tasks.Task.Run(Sub()
                     For Each drawingDocument As IDrawingDocument In GetVisibleDocuments(Of IDrawingDocument)()
                         DevicePlatform.Debugger.UpdateDocument(drawingDocument)
                     Next
                 End Sub)
    End Sub

    Protected Sub OnDebugSessionFinished(sender As Object, e As EventArgs)
        RaiseEvent DebugSessionFinished(Me, e)

        Me.ActivateOrDeactivateCommands()
        ' Editing is re-enabled unless the active document is locked; with no active document the
        ' editor is enabled.
        Me.m_PropertyEditor.EnableControl(If(Me.m_ProjectManager.ActiveDocument IsNot Nothing, Not Me.m_ProjectManager.ActiveDocument.Locked, True), True)

        Me.RefreshMainFormText()
        Me.SetAllTabProperties()
    End Sub

#End Region

#Region "Build and send code"

    ''' <summary>
    ''' Build the project without sending the code to the device
    ''' </summary>
    Public Sub BuildProject()
        Me.CompileProject(False)
    End Sub

    Public Sub SendToDevice()
        ' Whether pending tasks are ignored without asking comes from a user setting.
        CompileProject(True, True, My.Settings.CompileEvenOverPendingTasks)
    End Sub

    Private Sub UpdateGenerateDebugMessages()

        ' The GenerateDebug toggle decides whether the compiler emits debug messages.
        Me.DevicePlatform.Compiler.GenerateDebugMessages = CType(m_ToolBars.Tools("GenerateDebug"), StateButtonTool).Checked
    End Sub

    ''' <summary>
    ''' Matches the two-argument overload, used to marshal a compile onto the UI thread.
    ''' </summary>
    Private Delegate Function CompileProjectDelegate(sendToDevice As Boolean, showErrorPaneAutomatically As Boolean) As Boolean

    Public Function CompileProject(sendToDevice As Boolean) As Boolean
        ' Error pane display defaults to automatic; the next overload defaults to compiling over
        ' pending tasks without asking.
        Return CompileProject(sendToDevice, True)
    End Function

    Public Function CompileProject(sendToDevice As Boolean, showErrorPaneAutomatically As Boolean) As Boolean
        Return CompileProject(sendToDevice, showErrorPaneAutomatically, True)
    End Function

    Public Function CompileProject(sendToDevice As Boolean, showErrorPaneAutomatically As Boolean, compileOverPendingTasks As Boolean) As Boolean

        ' When called off the UI thread, the call is re-run on the main form's thread; the
        ' delegate binds the two-argument overload, so that run uses the default for pending
        ' tasks.
        If Me.m_MainForm.InvokeRequired Then
            Return CBool(Me.m_MainForm.Invoke(New CompileProjectDelegate(AddressOf Me.CompileProject), sendToDevice, showErrorPaneAutomatically))
        End If

        If Me.m_DevicePlatform Is Nothing OrElse Me.m_DevicePlatform.Device Is Nothing Then
            MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBeSelected, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' Only sending asks about pending tasks; a plain build goes ahead regardless.
        If sendToDevice AndAlso Not compileOverPendingTasks AndAlso ProjectManager.Project.TaskManager.Tasks.Count > 0 Then
            If AskForCompilationOverPendingTasksConfirmation() = False Then
                Return False
            End If
        End If

        ' The earlier suspension state is recorded so that the Finally resumes the background
        ' compiler only if this call suspended it.
        Dim compilationSuspended = Me.BackgroundCompiler.Suspended

        Try

            If Not compilationSuspended Then Me.BackgroundCompiler.Suspend()
            ' A running background build is cancelled so it cannot overlap with this explicit
            ' compile or change the shown results.
            Me.BackgroundCompiler.CancelActiveCompilation()
            Me.ErrorList.ClearErrors()
            Me.ClearStats()
            Me.m_DevicePlatform.Compiler.CompileProject(Me.m_ProjectManager.Project)

            Me.ErrorList.DisplayErrors(Me.m_DevicePlatform.Compiler.Output, showErrorPaneAutomatically)
            ' Errors are shown before the success check, so a failed build still fills the error
            ' list.
            If Not Me.m_DevicePlatform.Compiler.Output.CompilationSucceeded Then
                Return False
            End If

            ' Debug builds of the application also dump the output to the compilation output
            ' folder.
            If Platform.IsDebugVersion Then
                Me.m_DevicePlatform.Compiler.Output.DumpToFolder(Me.CompilationOutputDirectory)
            End If

            Me.DisplayStats(Me.m_DevicePlatform.Compiler.Output)

            ' Code is sent only after a successful build, and a failed send makes the whole call
            ' return False.
            If sendToDevice AndAlso Not Me.SendCompilationOutputToDevice() Then
                Return False
            End If

        Catch ex As Exception
            ' Any other failure is logged and reported as False instead of being thrown to the
            ' caller.
            ErrorManager.LogError(ex)
            Return False
        Finally
            If Not compilationSuspended Then
                Me.BackgroundCompiler.Resume()
            End If
        End Try

        Return True

    End Function

    Private Function SendCompilationOutputToDevice() As Boolean
        ' Sending needs a device and an existing compiler output; otherwise this throws instead of
        ' returning False.
        If Me.m_DevicePlatform Is Nothing OrElse Me.m_DevicePlatform.Device Is Nothing OrElse Me.m_DevicePlatform.Compiler.Output Is Nothing Then
            Throw New InvalidOperationException("Missing reference to compilation output object")
        End If

        Dim compilationSuspended = Me.BackgroundCompiler.Suspended

        Try
            ' A wait cursor is shown for the send; the Finally restores the default cursor.
            Cursor.Current = Cursors.WaitCursor
            If Not compilationSuspended Then Me.BackgroundCompiler.Suspend()
            Me.BackgroundCompiler.CancelActiveCompilation()
            ' Save project before sending code to device

            If My.Settings.AutoSaveProjectWhenSendingCode Then
                ' The project may be saved first, depending on a user setting.
                Me.SaveProject()
            End If

            ' Device state polling is paused during the send and restarted in the Finally,
            ' whatever the outcome.
            Me.m_DevicePlatform.StopStateRefresh()
            Dim output As CompilationOutput = Me.m_DevicePlatform.Compiler.Output
            Me.m_DevicePlatform.CreateOutputSender().SendCompilationOutputToDevice(output, Me.m_DevicePlatform, Me.m_ProjectManager.Project)

            ' if output was generated by the device as a result of a synchronization then
            ' the device platform output must be updated
            If output IsNot Me.m_DevicePlatform.Compiler.Output Then

                Me.ErrorList.ClearErrors()
                Me.ClearStats()

                ' Force display of errors if any, even if display errors task is not active
                Me.ErrorList.DisplayErrors(Me.m_DevicePlatform.Compiler.Output)

                If Not Me.m_DevicePlatform.Compiler.Output.CompilationSucceeded Then
                    Return False
                Else
                    Me.DisplayStats(Me.m_DevicePlatform.Compiler.Output)
                    If Platform.IsDebugVersion Then
                        Me.m_DevicePlatform.Compiler.Output.DumpToFolder(Me.CompilationOutputDirectory)
                    End If
                End If

            End If

            If Not Me.m_DevicePlatform.Compiler.Output.CompilationSucceeded Then
                Return False
            End If

        Catch ex As DeviceRuntimeVersionMismatchException
            Me.ErrorList.ClearErrors()
            Me.ErrorList.AddError(ex.Message, ErrorSeverity.Critical, True)
            Return False
        Catch ex As CompiledCodeTooLargeException
            Me.ErrorList.ClearErrors()
            Me.ErrorList.AddError(ex.Message, ErrorSeverity.Critical, True)
            Return False
        Catch ex As LicenseException
            Me.ErrorList.ClearErrors()
            Me.ErrorList.AddError(ex.Message, ErrorSeverity.Critical, True)
            Return False
        Catch ex As Exception
            ErrorManager.LogError(ex)
            Return False
        Finally
            Me.m_DevicePlatform.StartStateRefresh()
            If Not compilationSuspended Then
                Me.BackgroundCompiler.Resume()
            End If
            Cursor.Current = Cursors.Default
        End Try

        Return True
    End Function

#End Region

#Region "Path definition"

    Public Function GetApplicationDocumentsPath() As String
        ' The folder is the user's Personal folder, then a company subfolder, then a product
        ' subfolder, e.g. Personal\CompanyName\ProductName.
        Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Info.Odm.OdmInfo.CompanyName), Info.Odm.OdmInfo.ProductName)
    End Function

#End Region

#Region "Device Synchronization"

    Public Sub Synchronize(ownerForm As Form)

        ' Background compiling is stopped and all documents go into batch update, so the
        ' synchronization dialog works on a stable project.
        Me.BackgroundCompiler.CancelActiveCompilation()
        Me.BackgroundCompiler.Suspend()
        Me.ProjectManager.BeginBatchUpdateOnAllDocuments()

        Try
            ' The Synchronizing flag is set only while the dialog is open; the Finally clears it
            ' and ends the batch update even if the dialog throws.
            Me.Synchronizing = True
            Using syncHandler = New UIPlatforms.Synchronization.Synchronization()
                syncHandler.Application = Me
                syncHandler.ShowDialog(ownerForm)

            End Using

        Finally
            Me.Synchronizing = False
            Me.ProjectManager.FinishBatchUpdateOnAllDocuments()
            ' The compiler is resumed here whether or not it was suspended before synchronization.
            Me.BackgroundCompiler.Resume()
        End Try

    End Sub

    Public Sub Synchronize()
        Synchronize(Me.MainForm)

    End Sub

#End Region


    Private Function AskForCompilationOverPendingTasksConfirmation() As Boolean
        ' Only an explicit No declines; any other result, including the default No, proceeds, and
        ' the method returns that choice.
        Dim sentInstance = (MessageBoxYesNoCustom.Show("There is still tasks pending which may interfere with the build and send operation." & Environment.NewLine & Environment.NewLine & _
                                                      "Do you want to proceed anyway?", ApplicationInformation.ApplicationName, MessageBoxIcon.Warning, DialogResult.No, String.Empty) <> DialogResult.No)

        If sentInstance = False Then Return False

        Return True
    End Function

End Class
