' Shows the change detection manager's results in a selectable tree, with a details grid below it.
' A toolbar lets the user re-run detection, send selected changes to the device, read or import
' them from it, and open the synchronization task viewer. The constructor builds the split layout,
' columns, toolbar, title timer and progress controls. Load subscribes to the manager, its result
' and info lists, its synchronization worker and the device platform, and close removes those
' subscriptions. Those events can arrive off the UI thread, so every handler that touches controls
' re-posts itself through BeginInvoke; failed synchronization infos are collected into a list
' whose insert and remove events drive a red failure tool. Closing while the worker runs cancels
' all tasks, waits up to 30 seconds for the worker to become idle and then calls Close again,
' which a second pass through ConfirmClosing lets through.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Win
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Workers
Imports Braretix.Shared.Generic
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports System.Drawing
Imports System.Text
Imports System.Threading
Imports NLog
Imports Braretix.Gpl.UI
Imports System.Threading.Tasks
Imports Tree = Infragistics.Win.UltraWinTree

Namespace IP2


    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows the user to view and select among the changes detected by the change detection
    ''' manager.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Class IP2ChangeDetectionViewer
        Inherits GenericSelectionForm

#Region "Class ObjectColumnSortComparer"

        ''' <summary>
        ''' Sort comparer for the Object column of the main tree; it compares the text of two cells
        ''' rather than the underlying results.
        ''' </summary>
        Private Class ObjectColumnSortComparer
            Implements IComparer

            Private m_TextComparer As New NumericTextComparer


            Public Function Compare(item1 As Object, item2 As Object) As Integer Implements IComparer.Compare
                ' Both arguments are cast to UltraTreeNodeCell and their values converted to
                ' String, so this comparer only suits columns whose cells hold text, here the
                ' formatted identifier produced by GetObjectColumnValue. The ordering itself is
                ' delegated to m_TextComparer.
                Dim s1 As String = CType(CType(item1, UltraTreeNodeCell).Value, String)
                Dim s2 As String = CType(CType(item2, UltraTreeNodeCell).Value, String)

                Return m_TextComparer.Compare(s1, s2)

            End Function
        End Class

#End Region

#Region "Attributes: Logger"

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' The logger.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Private Shared _Logger As Logger = LogManager.GetLogger("UI.ChangeDetection.IP2")

#End Region

#Region "Attributes: Keys and Text"

        ''' <summary>
        ''' Column keys of the details tree. AddDetail picks each cell's value by matching these
        ''' keys in a Select Case, so a key renamed here must stay matched there or that column
        ''' stays empty.
        ''' </summary>
        Const DetailViewDescriptionColumnKey As String = "description"
        Const DetailViewElementColumnKey As String = "element"
        Const DetailViewPathColumnKey As String = "path"
        Const DetailViewProjectColumnKey As String = "project"
        Const DetailViewDeviceColumnKey As String = "device"

        ''' <summary>
        ''' Header texts for the details tree; the Description text is also reused as the header of
        ''' the main tree's desc column.
        ''' </summary>
        Const DetailViewDescriptionColumnText As String = "Description"
        Const DetailViewElementColumnText As String = "Element"
        Const DetailViewPathColumnText As String = "Path"
        Const DetailViewProjectColumnText As String = "Project"
        Const DetailViewDeviceColumnText As String = "Device"

#End Region

#Region "Attributes: Infrastructure"

        ''' <summary>
        ''' Set once in the constructor and never replaced, so every AddHandler made on load and
        ''' every RemoveHandler made on close target the same manager, worker and lists.
        ''' </summary>
        Private m_ChangeDetectionManager As IP2ChangeDetectionManager
        ''' <summary>
        ''' Work items whose StateChanged event this form handles. The list guarantees at most one
        ''' handler per item and lets all of them be removed on close; it is also the lock object
        ''' for its own updates.
        ''' </summary>
        Private m_SynchronizationWorkItemsWithEventHandlers As New List(Of ChangeSynchronizationWorkItem)
        ''' <summary>
        ''' Synchronization infos whose PropertyChanged event this form handles, kept so the
        ''' handlers can all be removed on close; guarded by SyncLock on the list itself.
        ''' </summary>
        Private m_SynchronizationInfoWithEventHandlers As New List(Of ChangeSynchronizationInfo)

        ''' <summary>
        ''' Completed infos whose state is Failed, each held once. Declared WithEvents so its
        ''' Inserted and Removed events update the failure tool, whose caption is built from this
        ''' list's Count.
        ''' </summary>
        Private WithEvents m_SynchonizationInfosWithFailure As New PowerList(Of ChangeSynchronizationInfo)
        ''' <summary>
        ''' Provides the help topic shown when the title-bar Help button is clicked; configured by
        ''' ConfigureHelp.
        ''' </summary>
        Private WithEvents m_HelpProvider As New Braretix.Win.Forms.HelpProvider

#End Region

#Region "Attributes: Detailed View"

        ''' <summary>
        ''' Grid below the main tree that lists the details of the single selected change, one row
        ''' per detail.
        ''' </summary>
        Private m_DetailsTree As UltraTree

#End Region

#Region "Attributes: Synchronizer Progress"

        ''' <summary>
        ''' The progress bar, its cancel button and label sit in the base form's bottom panel and
        ''' are shown only while the synchronization worker is Working.
        ''' </summary>
        Private m_ProgressBar As ProgressBar
        Private m_ProgressCancelButton As Button
        Private m_ProgressLabel As Label

#End Region

#Region "Attributes: Title"

        ''' <summary>
        ''' A Windows Forms timer, so its Tick runs on the UI thread; RefreshTitle changes its
        ''' interval to 1, 10 or 60 seconds depending on how recent the last detection is.
        ''' </summary>
        Private m_TitleRefreshTimer As System.Windows.Forms.Timer

#End Region

#Region "Attributes: Cancellation"

        ''' <summary>
        ''' Non-Nothing while the form waits for the worker to go idle after the user agreed to
        ''' cancel running tasks. While it is set, every toolbar tool is disabled and ConfirmClosing
        ''' refuses to close.
        ''' </summary>
        Private m_FormClosingWaitTask As Task(Of Boolean)
        ''' <summary>
        ''' Outcome of the finished close wait, kept for exactly one ConfirmClosing call: it is set
        ''' just before EndFormClosingAsyncWait calls Close, and ConfirmClosing reads it, logs a
        ''' False value and clears it.
        ''' </summary>
        Private m_FormClosingWaitResult As Boolean?

#End Region

#Region "Properties"

        Protected Overrides ReadOnly Property SelectableObjects As IList(Of Object)
            Get
                ' Exposes the manager's DetectionResults to the base selection form as a list of
                ' Object; a new proxy is created on each read of the property.
                Return New GenericListElementInheritedTypeProxy(Of ChangeDetectionResult, Object)(Me.m_ChangeDetectionManager.DetectionResults)
            End Get
        End Property

        Public ReadOnly Property ChangeDetectionManager As IP2ChangeDetectionManager
            Get
                Return m_ChangeDetectionManager
            End Get
        End Property


        Public ReadOnly Property Project As Project
            Get
                ' Read through the manager on every access; the device platform, debugger state
                ' and resource names used by this form all come from here.
                Return m_ChangeDetectionManager.Project
            End Get
        End Property

#End Region

#Region "Automation Functions"

#Region "Constructor"
        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="detectionManager">The manager for the detection results to be viewed and
        ''' selected.</param>
        ''' ---------------------------------------------------------------------------------------------
        Sub New(ByVal detectionManager As IP2ChangeDetectionManager)
            ' Assigned first because every setup step below reads the manager: the toolbar refresh
            ' queries the project's device platform, and the title reads the detection state and
            ' timestamp.
            Me.m_ChangeDetectionManager = detectionManager

            ' Topic id passed to the help provider as a keyword with the TopicId navigator.
            Me.ConfigureHelp("2207")

            ' Order matters: the detailed view moves the base tree into a split container before
            ' anything else uses it, and InitializeProgress positions its controls relative to the
            ' base form's Add and Cancel buttons.
            Me.SetupDetailedView()
            Me.InitializeColumns()
            Me.InitializeToolbar()
            Me.InitializeTitle()
            Me.InitializeProgress()

            ' OK stays disabled because changes are acted on through the toolbar tools rather than
            ' by confirming a selection.
            MyBase.DisableOKButton = True
            MyBase.MinimumSize = New Size(350, 300)

            ' Allow multiple simultaneous selection.
            Me.MultipleSelect = True
        End Sub
#End Region

#Region "Title"

        ''' <summary>
        ''' Starts a 1-second timer whose tick refreshes the title; once the form is disposed the
        ''' tick stops the timer instead, so no refresh runs on a disposed form.
        ''' </summary>
        Private Sub InitializeTitle()
            Me.m_TitleRefreshTimer = New System.Windows.Forms.Timer
            Me.m_TitleRefreshTimer.Interval = 1000
            AddHandler Me.m_TitleRefreshTimer.Tick,
                Sub(s, e)
                    If Me.IsDisposed Then
                        Me.m_TitleRefreshTimer.Stop()
                    Else
                        Me.RefreshTitle()
                    End If
                End Sub
            Me.m_TitleRefreshTimer.Start()

            ' Sets the title immediately so it is correct before the first tick fires a second
            ' later.
            Me.RefreshTitle()
        End Sub

        ''' <summary>
        ''' Builds the title as "Changes", followed by " - Evaluating..." while detection runs, or
        ''' by the elapsed time since the last detection once a timestamp exists. It also tunes the
        ''' refresh rate: every second while working, every 10 seconds when the detection is under a
        ''' minute old, otherwise every minute. Example: detection finished 45 seconds ago, so the
        ''' interval becomes 10000 and the title shows "Changes - " plus the formatted elapsed time.
        ''' </summary>
        Private Sub RefreshTitle()
            If Not Me.IsDisposed Then
                ' Also called from the manager's PropertyChanged handler, which can run on another
                ' thread, so the call is re-posted to the UI thread.
                If MyBase.InvokeRequired Then
                    MyBase.BeginInvoke(Sub() Me.RefreshTitle())

                Else
                    Dim evalTimeStamp = Me.m_ChangeDetectionManager.DetectionTimeStamp

                    Dim title = "Changes"

                    If Me.m_ChangeDetectionManager.DetectionState = ChangeDetectionState.Working Then
                        ' Only an interval above 1000 is shortened; Stop and Start restart the
                        ' countdown so the new interval takes effect at once instead of after the
                        ' long one expires.
                        If Me.m_TitleRefreshTimer.Interval > 1000 Then
                            Me.m_TitleRefreshTimer.Stop()
                            Me.m_TitleRefreshTimer.Interval = 1000
                            Me.m_TitleRefreshTimer.Start()
                        End If
                        title += " - Evaluating..."

                    ElseIf evalTimeStamp.HasValue Then
                        ' Example: 59.9 seconds since detection selects the 10-second interval and
                        ' 60.0 selects the 60-second one. The interval is only reset when it
                        ' differs, so repeated ticks do not keep restarting the timer.
                        Select Case (DateTime.Now - evalTimeStamp.Value).TotalSeconds
                            Case Is < 60.0
                                If Me.m_TitleRefreshTimer.Interval <> 10000 Then
                                    Me.m_TitleRefreshTimer.Stop()
                                    Me.m_TitleRefreshTimer.Interval = 10000
                                    Me.m_TitleRefreshTimer.Start()
                                End If
                            Case Else
                                If Me.m_TitleRefreshTimer.Interval <> 60000 Then
                                    Me.m_TitleRefreshTimer.Stop()
                                    Me.m_TitleRefreshTimer.Interval = 60000
                                    Me.m_TitleRefreshTimer.Start()
                                End If
                        End Select
                        ' With no timestamp and no detection running, neither branch applies and
                        ' the title stays plain "Changes".
                        title += String.Concat(" - ", ChangeDetectionManager.FormatEvaluationElapsedTime(evalTimeStamp.Value))

                    End If

                    Me.Text = title
                End If
            End If
        End Sub


#End Region

#Region "Toolbar"

        ''' <summary>
        ''' Registers the five tools on the Main toolbar, each key wired to its click callback
        ''' through the base form's Actions. The failure tool starts hidden, with an empty caption
        ''' and red text, until RefreshFailureTool finds failures.
        ''' </summary>
        Private Sub InitializeToolbar()
            Me.AddButtonTool("check", "Re-evaluate", "Synchronize", AddressOf Me.OnCheckToolClicked)
            Me.AddButtonTool("write", "Send to Device", "MoveUp", AddressOf Me.OnWriteToolClicked)
            Me.AddButtonTool("read", "Read from Device", "MoveDown", AddressOf Me.OnReadToolClicked)
            Me.AddButtonTool("tasks", "View Tasks...", "Tasks", AddressOf Me.OnTasksToolClicked)

            Dim tool As ButtonTool = Me.AddButtonTool("failure", "", "CriticalError", AddressOf Me.OnFailureToolClicked)
            tool.SharedProps.AppearancesSmall.Appearance.ForeColor = Color.Red
            tool.SharedProps.Visible = False

            ' Runs after every tool exists, because RefreshToolIfExists silently skips keys that
            ' are not yet registered.
            Me.RefreshToolsAvailability()

            MyBase.Toolbars.Visible = True
        End Sub

        ''' <summary>
        ''' Recomputes the enabled state of the check, write, read and tasks tools from the current
        ''' selection, the device connection, the debugger, a pending close wait and the worker
        ''' state. It is called on selection change, device connection change, worker state change
        ''' and at the start and end of a close wait; the failure tool is handled separately by
        ''' RefreshFailureTool.
        ''' </summary>
        Private Sub RefreshToolsAvailability()
            ' The cast assumes every selected tree object is a ChangeDetectionResult, which holds
            ' because the tree is filled from SelectableObjects and AddResultNode only.
            Dim selection As New List(Of ChangeDetectionResult)(Me.GetTreeSelectedObjects.Cast(Of ChangeDetectionResult))

            Dim formClosingPending = Me.m_FormClosingWaitTask IsNot Nothing

            Dim deviceAvailable As Boolean = Me.Project.DevicePlatform.DeviceIsOnline
            ' A debugger that is either running or paused blocks writing and reading, but does not
            ' block re-evaluation.
            Dim debuggerStarted As Boolean = Me.Project.DevicePlatform.Debugger.Active OrElse Me.Project.DevicePlatform.Debugger.Paused

            ' Write is allowed only when the selection is non-empty and every selected result
            ' offers Write. Example: three results, two offering Write and one offering only Read,
            ' leaves Write disabled; Read is enabled only if all three offer Read or Import.
            Dim canWriteSelection =
                selection.Count <> 0 AndAlso
                selection.All(Function(r) r.Change.Actions.Contains(ChangeSynchronizationAction.Write))

            Dim canReadSelection =
                selection.Count <> 0 AndAlso
                selection.All(Function(r) r.Change.Actions.Contains(ChangeSynchronizationAction.Read) OrElse
                                          r.Change.Actions.Contains(ChangeSynchronizationAction.Import))


            Dim lambdaRefreshCheck As Action(Of ToolBase) =
                Sub(t)
                    ' Re-evaluate ignores the selection; it needs an online device, no pending
                    ' close wait, and a worker that is not currently Working.
                    t.SharedProps.Enabled = Not formClosingPending AndAlso deviceAvailable AndAlso
                                        Not Me.m_ChangeDetectionManager.SynchronizationWorker.State = WorkerState.Working
                End Sub

            Dim lambdaRefreshWrite As Action(Of ToolBase) =
                Sub(t)
                    t.SharedProps.Enabled = Not formClosingPending AndAlso deviceAvailable AndAlso
                                        Not debuggerStarted AndAlso canWriteSelection
                End Sub

            Dim lambdaRefreshRead As Action(Of ToolBase) =
                Sub(t)
                    t.SharedProps.Enabled = Not formClosingPending AndAlso deviceAvailable AndAlso
                                        Not debuggerStarted AndAlso canReadSelection
                End Sub

            Dim lambdaRefreshTasks As Action(Of ToolBase) =
                Sub(t)
                    ' The task viewer stays available whatever the device or selection state,
                    ' except while the form waits to close.
                    t.SharedProps.Enabled = Not formClosingPending
                End Sub

            Me.RefreshToolIfExists("check", lambdaRefreshCheck)
            Me.RefreshToolIfExists("write", lambdaRefreshWrite)
            Me.RefreshToolIfExists("read", lambdaRefreshRead)
            Me.RefreshToolIfExists("tasks", lambdaRefreshTasks)

        End Sub

        ''' <summary>
        ''' Applies a setup callback to the tool registered under the given key, but only when the
        ''' lookup yields a tool.
        ''' </summary>
        Private Sub RefreshToolIfExists(key As String, setupCallback As Action(Of ToolBase))
            Dim tool As ToolBase = Me.Toolbars.Tools.Item(key)
            If tool IsNot Nothing Then
                setupCallback.Invoke(tool)
            End If
        End Sub

        ''' <summary>
        ''' Creates an image-and-text button and adds it to the shared tool collection, to the Main
        ''' toolbar by key, and to the base Actions map under the same key, so each key must be
        ''' unique across tools. The tool is returned so the caller can adjust it further.
        ''' </summary>
        Private Function AddButtonTool(key As String, caption As String, imageName As String, callback As Action) As ButtonTool
            Dim tool As New ButtonTool(key)
            tool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage(imageName)
            tool.SharedProps.Caption = caption
            tool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText

            MyBase.Toolbars.Tools.Add(tool)
            Me.Toolbars.Toolbars.Item("Main").Tools.AddTool(key)
            MyBase.Actions.Add(key, callback)

            Return tool
        End Function

#Region "Write Tool"

        ''' <summary>
        ''' Queues one Write request per selected result. Unlike Read, the nodes stay in the tree
        ''' until the manager removes the results from DetectionResults, which reaches
        ''' OnManagerDetectionResultRemoved.
        ''' </summary>
        Private Sub OnWriteToolClicked()
            For Each obj In Me.GetTreeSelectedObjects
                Dim result = DirectCast(obj, ChangeDetectionResult)
                Me.m_ChangeDetectionManager.RequestSynchronization(result.Identifier, ChangeSynchronizationAction.Write)
            Next
        End Sub

#End Region

#Region "Read Tool"

        Private Sub OnReadToolClicked()
            ' Reads or imports the selection. AskImportConfirmation decides what happens to
            ' results that can only be imported: cancelling aborts the whole operation, False
            ' drops them and True keeps them. The remaining nodes are then removed from the tree
            ' and one request is queued per result. Example: three selected with one importable,
            ' answered No, gives two Read requests and the importable node stays.
            Dim selection = Me.GetTreeSelectedObjects.Cast(Of ChangeDetectionResult).ToList

            If selection.Count <> 0 Then
                Try
                    If Not AskImportConfirmation(selection) Then
                        ' Iterates over a copy, because results are removed from selection inside
                        ' the loop.
                        For Each result In selection.ToList
                            If result.Change.Actions.Contains(ChangeSynchronizationAction.Import) Then
                                selection.Remove(result)
                            End If
                        Next
                    End If
                Catch exc As OperationCanceledException
                    ' A cancelled confirmation dialog ends the operation before any node is
                    ' removed or any request is queued.
                    Exit Sub
                End Try

                Try
                    Cursor.Current = Cursors.WaitCursor

                    ' Nodes are removed before the requests are queued, so the tree no longer
                    ' shows changes that are already being read.
                    For Each result In selection
                        Me.RemoveResultNode(result)
                    Next

                    For Each result In selection
                        Dim action As ChangeSynchronizationAction
                        ' Import wins over Read when a result offers both actions.
                        If result.Change.Actions.Contains(ChangeSynchronizationAction.Import) Then
                            action = ChangeSynchronizationAction.Import
                        Else
                            action = ChangeSynchronizationAction.Read
                        End If

                        Me.m_ChangeDetectionManager.RequestSynchronization(result.Identifier, action)
                    Next

                Finally
                    ' The Finally restores the cursor even if queuing a request throws.
                    Cursor.Current = Cursors.Default
                End Try
            End If
        End Sub

        Private Function AskImportConfirmation(selection As List(Of ChangeDetectionResult)) As Boolean
            ' Returns False without any dialog when no selected result offers Import. When all
            ' selected results are importable it asks Yes or No, and No throws
            ' OperationCanceledException. For a mixed selection it asks Yes, No or Cancel: Yes
            ' returns True (read and import), No returns False (read only), and Cancel throws.
            Dim importResults As New List(Of ChangeDetectionResult)(selection.Where(Function(r) r.Change.Actions.Contains(ChangeSynchronizationAction.Import)))
            ' Results offering Read only steer singular or plural wording in the mixed dialog;
            ' they may overlap with importResults.
            Dim readResults As New List(Of ChangeDetectionResult)(selection.Where(Function(r) r.Change.Actions.Contains(ChangeSynchronizationAction.Read)))

            Dim result As Boolean = False

            If importResults.Count <> 0 Then
                Select Case True
                    ' Select Case True runs the first case that holds. With at least one import
                    ' result these three cases cover every selection: a single selection is then
                    ' necessarily the importable one, and a larger selection is either all
                    ' importable or mixed.
                    Case selection.Count = 1 AndAlso selection.Count = importResults.Count
                        If MessageBox.Show(
                            "The selected change is related to an object that is not present in the current project. Do you want this object to be imported?",
                            ApplicationInformation.ApplicationName,
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question) = DialogResult.No Then

                            Throw New OperationCanceledException
                        End If
                        result = True

                    Case selection.Count <> 1 AndAlso selection.Count = importResults.Count
                        If MessageBox.Show(
                            "The selected changes are related to objects that are not present in the current project. Do you want these objects to be imported?",
                            ApplicationInformation.ApplicationName,
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question) = DialogResult.No Then

                            Throw New OperationCanceledException
                        End If
                        result = True

                    ' The mixed case lists the missing objects, naming at most two before
                    ' summarising the rest.
                    Case selection.Count <> 1 AndAlso Not selection.Count = importResults.Count
                        Dim sb As New StringBuilder
                        sb.Append(String.Format("From the selected {0} changes, {1} ", selection.Count, importResults.Count))
                        sb.Append(If(importResults.Count > 1, "are ", "is "))
                        sb.Append("related to ")
                        sb.Append(If(importResults.Count > 1, "objects that are ", "an object that is "))
                        sb.Append("not present in the current project. ")
                        sb.Append("Do you want ")
                        sb.Append(If(importResults.Count > 1, "these objects ", "this object "))
                        sb.Append("to be imported?")
                        sb.Append(String.Format("{0}{1}", vbLf, vbLf))
                        sb.Append("The missing ")
                        sb.Append(If(importResults.Count > 1, "objects are: ", "object is:"))
                        sb.Append(String.Format("{0}{1}", vbLf, vbLf))

                        For i As Integer = 0 To importResults.Count - 1
                            Dim missingObjCount = importResults.Count - i

                            ' The first two entries are always named, and a third is named only if
                            ' it is the last one. Example: five imports list two names and then "-
                            ' 3 others.", while exactly three imports list all three names.
                            If i < 2 OrElse missingObjCount = 1 Then
                                sb.AppendLine(String.Format("    - {0}", Me.m_ChangeDetectionManager.FormatIdentifier(importResults(i).Identifier)))

                            Else
                                sb.AppendLine(String.Format("    - {0} others.", missingObjCount))
                                Exit For
                            End If
                        Next

                        sb.AppendLine("")
                        sb.Append("Chose:")
                        sb.Append(String.Format("{0}{1}", vbLf, vbLf))

                        sb.Append("<Yes> to read ")
                        sb.Append(If(readResults.Count > 1, "the existing objects ", "the existing object "))
                        sb.Append("and import the missing ")
                        sb.Append(If(importResults.Count > 1, "ones.", "one."))
                        sb.Append(String.Format("{0}{1}", vbLf, vbLf))

                        sb.Append("<No> to only read the existing ")
                        sb.Append(If(readResults.Count > 1, "objects.", "object."))
                        sb.Append(String.Format("{0}{1}", vbLf, vbLf))

                        sb.Append("<Cancel> to cancel the operation.")
                        sb.Append(String.Format("{0}{1}", vbLf, vbLf))

                        Dim res As DialogResult = MessageBox.Show(
                            sb.ToString(),
                            ApplicationInformation.ApplicationName,
                            MessageBoxButtons.YesNoCancel,
                            MessageBoxIcon.Question)

                        If res = DialogResult.Cancel Then
                            Throw New OperationCanceledException

                        End If
                        ' Reaching this line means Yes or No; Yes keeps the import results and No
                        ' leaves only reads.
                        result = (res = DialogResult.Yes)
                End Select
            End If

            Return result
        End Function

#End Region

#Region "Check Tool"

        Private Sub OnCheckToolClicked()
            ' The tree's sort is reset before detection is requested. New and dropped results then
            ' arrive through the DetectionResults Inserted and Removed events.
            MyBase.ResetTreeViewSort()
            Me.m_ChangeDetectionManager.RequestDetection()
        End Sub

#End Region

#Region "Tasks Tool"

        Private Sub OnTasksToolClicked()
            ' Opens the task viewer modally on the same manager; Using disposes it once the dialog
            ' closes.
            Using form As New IP2ChangeSynchronizationViewerForm
                form.ChangeDetectionManager = Me.m_ChangeDetectionManager
                form.ShowDialog(Me)
            End Using
        End Sub

#End Region

#Region "Failure Tool"

        Private Sub OnFailureToolClicked()
            ' Opens the same task viewer, but restricted to failed tasks.
            Using form As New IP2ChangeSynchronizationViewerForm
                form.ChangeDetectionManager = Me.m_ChangeDetectionManager
                form.DisplayMode = ChangeSynchronizationTaskDisplayMode.Failed
                form.ShowDialog(Me)
            End Using
        End Sub

        ''' <summary>
        ''' Sets the failure tool from the failure count: 1 gives "1 error occurred", 3 gives "3
        ''' errors occurred", and 0 leaves the caption empty and hides the tool. It is triggered by
        ''' the failure list's events, which may be raised off the UI thread, so the call is
        ''' re-posted there.
        ''' </summary>
        Private Sub RefreshFailureTool()
            If Not Me.IsDisposed Then
                If MyBase.InvokeRequired Then
                    MyBase.BeginInvoke(Sub() Me.RefreshFailureTool())

                Else
                    Dim caption As String = String.Empty

                    Dim syncFailedCount As Integer = Me.m_SynchonizationInfosWithFailure.Count
                    If syncFailedCount = 1 Then
                        caption = String.Format("{0} error occurred", syncFailedCount)
                    ElseIf syncFailedCount > 1 Then
                        caption = String.Format("{0} errors occurred", syncFailedCount)
                    End If

                    Dim lambdaRefreshFailure = Sub(t As ToolBase)
                                                   t.SharedProps.Caption = caption
                                                   t.SharedProps.Visible = (syncFailedCount <> 0)
                                               End Sub

                    Me.RefreshToolIfExists("failure", lambdaRefreshFailure)
                End If
            End If
        End Sub

#End Region

#End Region

#End Region

#Region "Columns"

        ''' <summary>
        ''' Defines the three main-tree columns, each filled by a callback for
        ''' ChangeDetectionResult. Only the Object column gets a custom sort comparer.
        ''' </summary>
        Private Sub InitializeColumns()

            Dim currentColumn = New ObjectSelectionColumnDefinition("obj")
            currentColumn.Text = "Object"
            currentColumn.PreferedWidth = 75
            currentColumn.SortComparer = New ObjectColumnSortComparer
            currentColumn.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(GetType(ChangeDetectionResult), AddressOf Me.GetObjectColumnValue))
            MyBase.ColumnDefinitions.Add(currentColumn)

            currentColumn = New ObjectSelectionColumnDefinition("name")
            currentColumn.Text = "Name"
            currentColumn.PreferedWidth = 75
            currentColumn.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(GetType(ChangeDetectionResult), AddressOf Me.GetNameColumnValue))
            MyBase.ColumnDefinitions.Add(currentColumn)

            currentColumn = New ObjectSelectionColumnDefinition("desc")
            currentColumn.Text = DetailViewDescriptionColumnText
            currentColumn.PreferedWidth = 200
            currentColumn.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(GetType(ChangeDetectionResult), AddressOf Me.GetDescriptionColumnValue))
            MyBase.ColumnDefinitions.Add(currentColumn)

        End Sub

        Private Function GetObjectColumnValue(result As ChangeDetectionResult) As String
            ' Uses the manager's identifier formatting, the same text that appears in the progress
            ' label and in the import confirmation list.
            Return Me.ChangeDetectionManager.FormatIdentifier(result.Identifier)
        End Function

        Private Function GetNameColumnValue(result As ChangeDetectionResult) As String
            ' A name exists only for resource identifiers that the project's resource manager can
            ' resolve; every other case yields an empty string.
            If TypeOf result.Identifier Is ResourceChangeIdentifier Then

                Dim resourceIdentifier = CType(result.Identifier, ResourceChangeIdentifier)
                Dim resInfo As ResourceUsageInfo = Project.ResourceManager.GetResourceInfo(resourceIdentifier.Type, resourceIdentifier.Index)

                If resInfo IsNot Nothing Then Return resInfo.Name

            End If
            Return ""
        End Function

        Private Function GetDescriptionColumnValue(result As ChangeDetectionResult) As String
            Return result.Change.Description
        End Function

#End Region

#Region "Detailed View"

        ''' <summary>
        ''' Detaches the base tree from its container and places it in the top panel of a horizontal
        ''' split, with a "Details" label and the details grid in the bottom panel. The Nothing
        ''' check makes a second call do nothing.
        ''' </summary>
        Private Sub SetupDetailedView()
            If m_DetailsTree Is Nothing Then
                Dim treeCtlContainer As Control = MyBase.TreeViewControl.Parent
                treeCtlContainer.Controls.Remove(MyBase.TreeViewControl)

                ' Set the TreeViewControl in the top half.
                Dim detailViewLabel As New Label()
                detailViewLabel.Text = "Details"
                detailViewLabel.TextAlign = ContentAlignment.MiddleCenter
                detailViewLabel.Dock = DockStyle.Top
                detailViewLabel.Font = New Font("Segoe UI", 8, FontStyle.Bold)
                detailViewLabel.Padding = New System.Windows.Forms.Padding(0)
                detailViewLabel.Margin = New System.Windows.Forms.Padding(0)

                m_DetailsTree = New UltraTree
                m_DetailsTree.Dock = DockStyle.Fill
                m_DetailsTree.ViewStyle = Tree.ViewStyle.OutlookExpress
                m_DetailsTree.ColumnSettings.AutoGenerateColumnSets = False
                m_DetailsTree.ColumnSettings.AutoFitColumns = AutoFitColumns.None
                m_DetailsTree.HideSelection = False
                m_DetailsTree.Override.SelectionType = SelectType.SingleAutoDrag
                m_DetailsTree.SelectionBehavior = Tree.SelectionBehavior.None

                SetupDetailsColumns()
                Dim splitContainer As New SplitContainer
                splitContainer.Orientation = Orientation.Horizontal
                ' Fixing Panel2 keeps the details height constant when the form is resized, so the
                ' extra space goes to the result tree.
                splitContainer.FixedPanel = FixedPanel.Panel2
                splitContainer.Panel1MinSize = 60
                splitContainer.Panel2MinSize = 100

                splitContainer.Panel1.Controls.Add(MyBase.TreeViewControl)
                splitContainer.Panel2.Controls.Add(detailViewLabel)
                splitContainer.Panel2.Controls.Add(m_DetailsTree)

                splitContainer.Dock = DockStyle.Fill
                ' Bringing the Fill-docked grid to the front makes it dock last, so it takes the
                ' space left below the Top-docked label instead of covering it.
                CType(m_DetailsTree, System.Windows.Forms.Control).BringToFront()

                treeCtlContainer.Controls.Add(splitContainer)
                ' Leaves the details panel about 150 pixels tall. Example: a 400-pixel container
                ' puts the splitter at 250; this is set after the split container is added so the
                ' value applies to its docked size.
                splitContainer.SplitterDistance = treeCtlContainer.Height - 150
            End If
        End Sub

        ''' <summary>
        ''' Builds the details column set in the fixed order element, description, project value,
        ''' device value and path, each with a preferred label width. The first column shows no
        ''' expansion indicator, since every detail node is added at the root.
        ''' </summary>
        Private Sub SetupDetailsColumns()
            Dim columns As New UltraTreeColumnSet With {
                .Key = "detailsColumnSet",
                .AllowColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowMoveAll
            }

            Dim elemCol As New UltraTreeNodeColumn()
            elemCol.Key = DetailViewElementColumnKey
            elemCol.Text = DetailViewElementColumnText
            columns.Columns.Add(elemCol)
            elemCol.LayoutInfo.PreferredLabelSize = New Size(125, 0)

            Dim descCol As New UltraTreeNodeColumn()
            descCol.Key = DetailViewDescriptionColumnKey
            descCol.Text = DetailViewDescriptionColumnText
            columns.Columns.Add(descCol)
            descCol.LayoutInfo.PreferredLabelSize = New Size(150, 0)

            Dim projCol As New UltraTreeNodeColumn()
            projCol.Key = DetailViewProjectColumnKey
            projCol.Text = DetailViewProjectColumnText
            columns.Columns.Add(projCol)
            projCol.LayoutInfo.PreferredLabelSize = New Size(175, 0)

            Dim devCol As New UltraTreeNodeColumn()
            devCol.Key = DetailViewDeviceColumnKey
            devCol.Text = DetailViewDeviceColumnText
            columns.Columns.Add(devCol)
            devCol.LayoutInfo.PreferredLabelSize = New Size(175, 0)

            Dim pathCol As New UltraTreeNodeColumn()
            pathCol.Key = DetailViewPathColumnKey
            pathCol.Text = DetailViewPathColumnText
            columns.Columns.Add(pathCol)
            pathCol.LayoutInfo.PreferredLabelSize = New Size(400, 0)

            m_DetailsTree.ColumnSettings.RootColumnSet = columns
            columns.Columns.Item(0).CanShowExpansionIndicator = Infragistics.Win.DefaultableBoolean.False
        End Sub

        ''' <summary>
        ''' Clears the grid and resets every column's sort so the rows appear in collection order; a
        ''' Nothing collection just leaves the grid empty.
        ''' </summary>
        Private Sub FillDetails(details As ChangeDetailCollection)
            Me.m_DetailsTree.Nodes.Clear()

            Dim columnEnumerator = m_DetailsTree.ColumnSettings.RootColumnSet.Columns.GetEnumerator()
            While columnEnumerator.MoveNext()
                columnEnumerator.Current.SortType = SortType.None
            End While


            If (details IsNot Nothing) Then
                For Each detail In details
                    AddDetail(detail)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds one root node per detail, keeping the detail in its Tag, and fills each cell by
        ''' matching its column key. The node is added to the tree before its cells are assigned.
        ''' </summary>
        Private Sub AddDetail(detail As ChangeDetail)
            Dim nodeToAdd As New UltraTreeNode()
            nodeToAdd.Tag = detail

            m_DetailsTree.Nodes.Add(nodeToAdd)

            Dim columnEnumerator = m_DetailsTree.ColumnSettings.RootColumnSet.Columns.GetEnumerator()
            While columnEnumerator.MoveNext()
                Dim colToAdd As UltraTreeNodeColumn = columnEnumerator.Current

                Select Case colToAdd.Key
                    Case DetailViewElementColumnKey
                        nodeToAdd.Cells(colToAdd.Key).Value = detail.ElementName
                    Case DetailViewDescriptionColumnKey
                        nodeToAdd.Cells(colToAdd.Key).Value = detail.Description
                    Case DetailViewProjectColumnKey
                        nodeToAdd.Cells(colToAdd.Key).Value = detail.ProjectValue
                    Case DetailViewDeviceColumnKey
                        nodeToAdd.Cells(colToAdd.Key).Value = detail.DeviceValue
                    Case DetailViewPathColumnKey
                        nodeToAdd.Cells(colToAdd.Key).Value = detail.ElementPath
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Shows details only when exactly one node is selected and that node is visible; any other
        ''' selection clears the grid. Called on selection change and after filtering.
        ''' </summary>
        Private Sub RefreshDetails()
            Dim details As ChangeDetailCollection = Nothing
            If MyBase.TreeViewControl.SelectedNodes.Count = 1 Then
                Dim treeNode As UltraTreeNode = MyBase.TreeViewControl.SelectedNodes(0)

                ' A node that stays selected but has been hidden by the filter gives an empty
                ' details grid.
                If treeNode.Visible Then
                    Dim currentResult = DirectCast(treeNode.Tag, ChangeDetectionResult)
                    details = currentResult.Change.Details
                End If
            End If

            FillDetails(details)
        End Sub

#End Region

#Region "Format"

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Attach help key to dialog.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Public Sub ConfigureHelp(topicId As String)
            ' The topic id is used as the help keyword together with the TopicId navigator; the
            ' help file path comes from the application.
            m_HelpProvider.SetHelpKeyword(Me, topicId)
            m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
            m_HelpProvider.ShowHelpOnHelpButtonClicked = True

            m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()
            Me.HelpButton = True
        End Sub

#End Region

#Region "Manager EventHandlers"

        Private Sub RegisterManagerEventHandlers()
            ' Called once from Form_OnLoad. Each subscription here must be mirrored in
            ' UnregisterManagerEventHandlers, because RemoveHandler only detaches a delegate with
            ' the same target and method.
            AddHandler Me.m_ChangeDetectionManager.PropertyChanged, AddressOf Me.OnManagerPropertyChanged

            AddHandler Me.m_ChangeDetectionManager.DetectionResults.Inserted, AddressOf Me.OnManagerDetectionResultAdded
            AddHandler Me.m_ChangeDetectionManager.DetectionResults.Removed, AddressOf Me.OnManagerDetectionResultRemoved

            AddHandler Me.m_ChangeDetectionManager.SynchronizationWorker.StateChanged, AddressOf Me.OnManagerSynchronizationStateChanged
            AddHandler Me.m_ChangeDetectionManager.SynchronizationWorker.ProgressChanged, AddressOf Me.OnManagerSynchronizationProgressChanged
            AddHandler Me.m_ChangeDetectionManager.SynchronizationWorker.WorkItemAdded, AddressOf Me.OnManagerSynchronizationWorkItemAdded
            AddHandler Me.m_ChangeDetectionManager.SynchronizationWorker.WorkItemRemoved, AddressOf Me.OnManagerSynchronizationWorkItemRemoved

            AddHandler Me.m_ChangeDetectionManager.SynchronizationInfos.Inserted, AddressOf Me.OnManagerSynchonizationInfoAdded
            AddHandler Me.m_ChangeDetectionManager.SynchronizationInfos.Removed, AddressOf Me.OnManagerSynchonizationInfoRemoved
        End Sub

        Private Sub UnregisterManagerEventHandlers()
            RemoveHandler Me.m_ChangeDetectionManager.PropertyChanged, AddressOf Me.OnManagerPropertyChanged

            RemoveHandler Me.m_ChangeDetectionManager.DetectionResults.Inserted, AddressOf Me.OnManagerDetectionResultAdded
            RemoveHandler Me.m_ChangeDetectionManager.DetectionResults.Removed, AddressOf Me.OnManagerDetectionResultRemoved

            RemoveHandler Me.m_ChangeDetectionManager.SynchronizationWorker.StateChanged, AddressOf Me.OnManagerSynchronizationStateChanged
            RemoveHandler Me.m_ChangeDetectionManager.SynchronizationWorker.ProgressChanged, AddressOf Me.OnManagerSynchronizationProgressChanged
            RemoveHandler Me.m_ChangeDetectionManager.SynchronizationWorker.WorkItemAdded, AddressOf Me.OnManagerSynchronizationWorkItemAdded
            RemoveHandler Me.m_ChangeDetectionManager.SynchronizationWorker.WorkItemRemoved, AddressOf Me.OnManagerSynchronizationWorkItemRemoved

            RemoveHandler Me.m_ChangeDetectionManager.SynchronizationInfos.Inserted, AddressOf Me.OnManagerSynchonizationInfoAdded
            RemoveHandler Me.m_ChangeDetectionManager.SynchronizationInfos.Removed, AddressOf Me.OnManagerSynchonizationInfoRemoved

            ' Handlers attached to individual work items and infos are dropped as well, so no item
            ' keeps a reference to the closed form.
            Me.UnregisterAllSynchronizationWorkItemsEventHandlers()
            Me.UnregisterAllSynchronizationInfoEventHandlers()
        End Sub

#End Region

#Region "Manager Property Changes"

        Private Sub OnManagerPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim manager = DirectCast(e.ModifiedObject, IP2ChangeDetectionManager)
            ' Only DetectionState changes matter here; they switch the title between evaluating
            ' and elapsed-time text.
            Select Case e.PropertyName
                Case "DetectionState"
                    Me.RefreshTitle()
            End Select
        End Sub

#End Region

#Region "Manager Detection Results"

        Private Sub OnManagerDetectionResultAdded(sender As Object, e As PowerListEventArgs(Of ChangeDetectionResult))
            ' Manager list events can come from a worker thread; AddResultNode and
            ' RemoveResultNode take care of marshalling to the UI thread.
            Me.AddResultNode(e.Element)
        End Sub

        Private Sub OnManagerDetectionResultRemoved(sender As Object, e As PowerListEventArgs(Of ChangeDetectionResult))
            Me.RemoveResultNode(e.Element)
        End Sub

#End Region

#Region "Manager Synchronization"

        Private Sub OnManagerSynchronizationStateChanged(sender As Object, e As WorkerStateChangedEventArgs)
            If Not Me.IsDisposed Then
                If MyBase.InvokeRequired Then
                    MyBase.BeginInvoke(Sub() Me.OnManagerSynchronizationStateChanged(sender, e))
                Else
                    ' A worker state change both enables or disables the check tool and shows or
                    ' hides the progress controls.
                    Me.RefreshToolsAvailability()
                    Me.RefreshProgressVisibility()
                End If
            End If
        End Sub

        Private Sub OnManagerSynchronizationProgressChanged(sender As Object, e As WorkerProgressChangedEventArgs)
            If Not Me.IsDisposed Then
                If MyBase.InvokeRequired Then
                    MyBase.BeginInvoke(Sub() Me.OnManagerSynchronizationProgressChanged(sender, e))
                Else
                    Me.RefreshProgress()
                End If
            End If
        End Sub

        Private Sub OnManagerSynchronizationWorkItemAdded(sender As Object, e As WorkItemEventArgs)
            ' New work items get a StateChanged handler so the progress label can name the item
            ' currently executing.
            Me.RegisterSynchronizationWorkItemEventHandlers(DirectCast(e.WorkItem, ChangeSynchronizationWorkItem))
        End Sub

        Private Sub OnManagerSynchronizationWorkItemRemoved(sender As Object, e As WorkItemEventArgs)
            Me.UnregisterSynchronizationWorkItemEventHandlers(DirectCast(e.WorkItem, ChangeSynchronizationWorkItem))
        End Sub

        Private Sub RegisterSynchronizationWorkItemEventHandlers(item As ChangeSynchronizationWorkItem)
            ' The duplicate check and the insert run under one lock, so an item can never receive
            ' two handlers; AddHandler itself runs outside the lock.
            SyncLock Me.m_SynchronizationWorkItemsWithEventHandlers
                If Me.m_SynchronizationWorkItemsWithEventHandlers.Contains(item) Then
                    Exit Sub
                End If

                Me.m_SynchronizationWorkItemsWithEventHandlers.Add(item)
            End SyncLock

            AddHandler item.StateChanged, AddressOf Me.OnSynchronizationWorkItemStateChanged
        End Sub

        Private Sub UnregisterSynchronizationWorkItemEventHandlers(item As ChangeSynchronizationWorkItem)
            SyncLock Me.m_SynchronizationWorkItemsWithEventHandlers
                ' Remove returns False for an item that was never registered, and in that case no
                ' handler is detached.
                If Not Me.m_SynchronizationWorkItemsWithEventHandlers.Remove(item) Then
                    Exit Sub
                End If
            End SyncLock

            RemoveHandler item.StateChanged, AddressOf Me.OnSynchronizationWorkItemStateChanged
        End Sub

        Private Sub UnregisterAllSynchronizationWorkItemsEventHandlers()
            ' The nested SyncLock in UnregisterSynchronizationWorkItemEventHandlers takes the same
            ' monitor on the same thread, which is reentrant. A copy is iterated because each call
            ' removes from the list.
            SyncLock Me.m_SynchronizationWorkItemsWithEventHandlers
                For Each w In Me.m_SynchronizationWorkItemsWithEventHandlers.ToList
                    Me.UnregisterSynchronizationWorkItemEventHandlers(w)
                Next
            End SyncLock
        End Sub

        Private Sub OnSynchronizationWorkItemStateChanged(sender As Object, e As WorkItemStateChangedEventArgs)
            If Not Me.IsDisposed Then
                If MyBase.InvokeRequired Then
                    MyBase.BeginInvoke(Sub() Me.OnSynchronizationWorkItemStateChanged(sender, e))

                Else
                    ' Only the transition to Executing updates the label, so the text always names
                    ' the item now running.
                    If e.NewValue = WorkItemState.Executing Then
                        Me.UpdateProgressText(CType(e.WorkItem, IP2ChangeSynchronizationWorkItem))
                    End If
                End If
            End If
        End Sub

        Private Sub OnManagerSynchonizationInfoAdded(sender As Object, e As PowerListEventArgs(Of ChangeSynchronizationInfo))
            ' Checked right after registering, so an info that is already completed when added is
            ' recorded at once and its handler removed again.
            Me.RegisterSynchonizationInfoEventHandlers(e.Element)
            Me.CheckForSynchonizationFailure(e.Element)
        End Sub

        Private Sub OnManagerSynchonizationInfoRemoved(sender As Object, e As PowerListEventArgs(Of ChangeSynchronizationInfo))
            ' The failure entry is dropped before the handler is detached.
            Me.ForgetSynchonizationFailure(e.Element)
            Me.UnregisterSynchonizationInfoEventHandlers(e.Element)
        End Sub

        Private Sub RegisterSynchonizationInfoEventHandlers(info As ChangeSynchronizationInfo)
            SyncLock Me.m_SynchronizationInfoWithEventHandlers
                Me.m_SynchronizationInfoWithEventHandlers.Add(info)
            End SyncLock

            ' The handler stays attached only until the info completes, at which point
            ' CheckForSynchonizationFailure removes it.
            AddHandler info.PropertyChanged, AddressOf Me.OnSynchonizationInfoPropertyChanged
        End Sub

        Private Sub UnregisterSynchonizationInfoEventHandlers(info As ChangeSynchronizationInfo)
            SyncLock Me.m_SynchronizationInfoWithEventHandlers
                Me.m_SynchronizationInfoWithEventHandlers.Remove(info)
            End SyncLock

            RemoveHandler info.PropertyChanged, AddressOf Me.OnSynchonizationInfoPropertyChanged
        End Sub

        Private Sub UnregisterAllSynchronizationInfoEventHandlers()
            SyncLock Me.m_SynchronizationInfoWithEventHandlers
                For Each info As ChangeSynchronizationInfo In Me.m_SynchronizationInfoWithEventHandlers.ToList
                    Me.UnregisterSynchonizationInfoEventHandlers(info)
                Next
            End SyncLock
        End Sub

        Private Sub OnSynchonizationInfoPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Every property change of a tracked info re-runs the completion and failure check.
            Me.CheckForSynchonizationFailure(CType(e.ModifiedObject, ChangeSynchronizationInfo))
        End Sub

#End Region

#Region "Platform EventHandlers"
        Private Sub RegisterPlatformEventHandlers()
            ' Connection changes only affect tool availability, which depends on DeviceIsOnline.
            AddHandler Me.m_ChangeDetectionManager.Project.DevicePlatform.DeviceConnectionStateChanged, AddressOf Me.OnDeviceConnectionStateChanged
        End Sub

        Private Sub UnregisterPlatformEventHandlers()
            RemoveHandler Me.m_ChangeDetectionManager.Project.DevicePlatform.DeviceConnectionStateChanged, AddressOf Me.OnDeviceConnectionStateChanged
        End Sub

        Private Sub OnDeviceConnectionStateChanged(sender As Object, e As EventArgs)
            If Not Me.IsDisposed Then
                If MyBase.InvokeRequired Then
                    MyBase.BeginInvoke(Sub() Me.OnDeviceConnectionStateChanged(sender, e))
                Else
                    Me.RefreshToolsAvailability()
                End If
            End If
        End Sub

#End Region

#Region "Result Nodes"

        Private Sub AddResultNode(result As ChangeDetectionResult)
            If MyBase.InvokeRequired Then
                ' The result is passed as a BeginInvoke argument and cast back on the UI thread,
                ' where the node is inserted only if the base form reports the result as
                ' selectable.
                MyBase.BeginInvoke(Sub(r As Object) Me.AddResultNode(DirectCast(r, ChangeDetectionResult)), result)
            Else
                If MyBase.IsObjectSelectable(result) Then
                    MyBase.InsertObjectNode(result)
                End If
            End If
        End Sub

        Private Sub RemoveResultNode(result As ChangeDetectionResult)
            If MyBase.InvokeRequired Then
                ' Marshalled the same way as AddResultNode; OnReadToolClicked also calls this
                ' directly from the UI thread.
                MyBase.BeginInvoke(Sub(r As Object) Me.RemoveResultNode(DirectCast(r, ChangeDetectionResult)), result)
            Else
                MyBase.RemoveObjectNode(result)
            End If
        End Sub

#End Region

#Region "Form Events"

        Protected Overrides Sub ApplyFilter()
            ' Filtering can hide the selected node, so the details are refreshed after the base
            ' form applies the filter.
            MyBase.ApplyFilter()
            Me.RefreshDetails()
        End Sub

        Protected Overrides Sub Form_OnLoad(ByVal sender As Object, ByVal e As System.EventArgs)
            MyBase.Form_OnLoad(sender, e)

            ' Subscriptions are made only after the base form has loaded, followed by one pass
            ' that brings tools, progress, title and the failure tool up to date with the current
            ' manager state.
            Me.RegisterManagerEventHandlers()
            Me.RegisterPlatformEventHandlers()


            Me.RefreshToolsAvailability()
            Me.RefreshProgressVisibility()
            Me.RefreshTitle()

            Me.CheckForSynchonizationFailures()

        End Sub

        Protected Overrides Sub Form_OnClosed(sender As Object, e As FormClosedEventArgs)
            MyBase.Form_OnClosed(sender, e)

            ' Removes every subscription made on load, including the per-item and per-info
            ' handlers.
            Me.UnregisterManagerEventHandlers()
            Me.UnregisterPlatformEventHandlers()

        End Sub

        Protected Overrides Sub Form_OnClosing(sender As Object, e As FormClosingEventArgs)
            ' Refusing here keeps the form open; a close that is refused while the worker is
            ' stopping is retried by EndFormClosingAsyncWait.
            If Not Me.ConfirmClosing() Then
                e.Cancel = True
            End If
        End Sub

        ''' <summary>
        ''' Decides whether the form may close now. A pending wait refuses. A finished wait allows
        ''' the close once, logging an error if the worker did not reach Idle. An idle worker allows
        ''' it. A working worker asks the user: No refuses, while Yes cancels all tasks, starts the
        ''' wait and refuses for now, and the later Close call from EndFormClosingAsyncWait ends up
        ''' in the finished-wait branch.
        ''' </summary>
        Private Function ConfirmClosing() As Boolean
            Dim allowClosing As Boolean

            If Me.m_FormClosingWaitTask IsNot Nothing Then
                ' Closing is in progress.
                allowClosing = False

            ElseIf Me.m_FormClosingWaitResult.HasValue Then
                If Not Me.m_FormClosingWaitResult.Value Then
                    _Logger.Error("The synchronization work is taking too long to terminate.")
                End If

                ' Cleared so that any later close attempt goes through the normal checks again.
                Me.m_FormClosingWaitResult = Nothing

                allowClosing = True

            Else
                If Me.m_ChangeDetectionManager.SynchronizationWorker.State <> WorkerState.Working Then
                    ' Worker is in a idle state.
                    allowClosing = True

                Else
                    Dim res As DialogResult =
                        MessageBox.Show(
                        "Closing the form while tasks are still in progress will cancel execution of any remaining tasks. Do you want to proceed anyway?",
                        ApplicationInformation.ApplicationName,
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Exclamation)

                    If res = DialogResult.No Then
                        ' Cancel cancellation.
                        allowClosing = False

                    Else
                        ' Cancellation is requested before the wait starts, so the worker can head
                        ' for Idle while the form waits.
                        Me.m_ChangeDetectionManager.SynchronizationWorker.CancelAll()
                        Me.BeginFormClosingAsyncWait()

                        allowClosing = False
                    End If
                End If
            End If

            Return allowClosing
        End Function

        ''' <summary>
        ''' Disables the controls the user could act on, then waits asynchronously for the worker to
        ''' reach Idle, with a 30-second limit. The continuation stores the result, disposes the
        ''' token source, clears the task and calls EndFormClosingAsyncWait; since that continuation
        ''' may run off the UI thread, End re-posts itself.
        ''' </summary>
        Private Sub BeginFormClosingAsyncWait()

            If Not Me.IsDisposed Then
                If MyBase.InvokeRequired Then

                    MyBase.BeginInvoke(Sub() Me.BeginFormClosingAsyncWait())

                Else

                    ' Temporarily block user interraction.
                    Me.FilterText.Enabled = False
                    Me.TreeViewControl.Enabled = False
                    Me.m_ProgressBar.Enabled = False
                    Me.m_ProgressCancelButton.Enabled = False
                    Me.m_ProgressLabel.Enabled = False
                    Me.ButtonCancel.Enabled = False

                    ' The token source cancels itself after 30 seconds, bounding how long the
                    ' close can wait.
                    Dim source As New CancellationTokenSource(TimeSpan.FromSeconds(30))
                    Dim cancel As CancellationToken = source.Token

                    Me.m_FormClosingWaitTask = WorkerStateTracker.WaitForStateAsync(
                            Me.m_ChangeDetectionManager.SynchronizationWorker,
                            WorkerState.Idle,
                            cancel)

                    ' Runs after the task field is set, so formClosingPending is True and all four
                    ' tools become disabled.
                    Me.RefreshToolsAvailability()

                    Me.m_FormClosingWaitTask.ContinueWith(
                        Sub(task As System.Threading.Tasks.Task)
                            ' The result is stored before the task field is cleared, because
                            ' ConfirmClosing tests the task first and the result second.
                            Me.m_FormClosingWaitResult = Me.m_FormClosingWaitTask.Result
                            source.Dispose()
                            Me.m_FormClosingWaitTask = Nothing

                            Me.EndFormClosingAsyncWait()
                        End Sub)

                End If
            End If
        End Sub

        ''' <summary>
        ''' Re-enables the controls, then calls Close; ConfirmClosing now finds the stored wait
        ''' result and lets the form close.
        ''' </summary>
        Private Sub EndFormClosingAsyncWait()
            If Not Me.IsDisposed Then
                If MyBase.InvokeRequired Then

                    MyBase.BeginInvoke(Sub() Me.EndFormClosingAsyncWait())

                Else
                    ' The task field is already Nothing here, so this refresh restores the tools
                    ' according to the device and worker state.
                    Me.RefreshToolsAvailability()

                    ' Restore user interraction.
                    Me.FilterText.Enabled = True
                    Me.TreeViewControl.Enabled = True
                    Me.m_ProgressBar.Enabled = True
                    Me.m_ProgressCancelButton.Enabled = True
                    Me.m_ProgressLabel.Enabled = True
                    Me.ButtonCancel.Enabled = True

                    ' We can close the form now.
                    Me.Close()

                End If
            End If
        End Sub

#End Region

#Region "TreeView Events"

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Handle the double-click event on a filtered object node.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Protected Overrides Sub treeView_DoubleClick(sender As Object, e As EventArgs)
        End Sub

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Handles after selection change in the filtered object tree.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Protected Overrides Sub treeView_AfterSelect(sender As System.Object, e As System.EventArgs)
            ' The selection drives both the write and read availability and the contents of the
            ' details grid.
            Me.RefreshToolsAvailability()
            Me.RefreshDetails()
        End Sub

#End Region

#Region "Progress"

        ''' <summary>
        ''' Lays out the progress bar, its Cancel button and the label left to right in the bottom
        ''' panel, starting at the base Add button's X and aligned with the base Cancel button's
        ''' row. The Nothing guard makes this run only once.
        ''' </summary>
        Private Sub InitializeProgress()
            If Me.m_ProgressBar Is Nothing Then

                Me.m_ProgressBar = New ProgressBar
                MyBase.BottomPanel.Controls.Add(Me.m_ProgressBar)

                Me.m_ProgressBar.Location = New Point(MyBase.ButtonAdd.Location.X, MyBase.ButtonCancel.Location.Y + 3)
                Me.m_ProgressBar.Size = New Size(175, 17)

                Me.m_ProgressCancelButton = New Button
                MyBase.BottomPanel.Controls.Add(Me.m_ProgressCancelButton)

                Me.m_ProgressCancelButton.Location = New Point(Me.m_ProgressBar.Location.X + Me.m_ProgressBar.Size.Width + 4, MyBase.ButtonCancel.Location.Y)
                Me.m_ProgressCancelButton.Size = MyBase.ButtonCancel.Size
                Me.m_ProgressCancelButton.Text = "Cancel"

                Me.m_ProgressLabel = New Label
                MyBase.BottomPanel.Controls.Add(Me.m_ProgressLabel)

                Me.m_ProgressLabel.Location = New Point(Me.m_ProgressCancelButton.Location.X + Me.m_ProgressCancelButton.Width + 4, MyBase.ButtonCancel.Location.Y)
                ' The label fills the gap up to the base Cancel button, with 4 pixels on each
                ' side. Example: base Cancel at X 500 and the progress Cancel at X 250 with width
                ' 75 put the label at X 329 with width 500 - 325 - 8 = 167, ending at 496.
                Me.m_ProgressLabel.Size = New Size(MyBase.ButtonCancel.Location.X - (Me.m_ProgressCancelButton.Location.X + Me.m_ProgressCancelButton.Width) - 8, Me.m_ProgressLabel.Height)
                Me.m_ProgressLabel.Anchor = AnchorStyles.Left Or AnchorStyles.Right
                Me.m_ProgressLabel.TextAlign = ContentAlignment.MiddleLeft

                AddHandler Me.m_ProgressCancelButton.Click,
                    Sub()
                        ' CancelAll is requested once and the button disables itself;
                        ' RefreshProgressVisibility enables it again the next time the progress
                        ' controls reappear.
                        Me.m_ChangeDetectionManager.SynchronizationWorker.CancelAll()
                        Me.m_ProgressCancelButton.Enabled = False
                    End Sub

                Me.RefreshProgressVisibility()
            End If
        End Sub

        ''' <summary>
        ''' Shows the progress controls only while the worker is Working. The Cancel button is
        ''' re-enabled when it goes from hidden to visible, and the label text is cleared when it
        ''' goes from visible to hidden, so the previous run's text does not reappear.
        ''' </summary>
        Private Sub RefreshProgressVisibility()
            Dim progressActive = Me.m_ChangeDetectionManager.SynchronizationWorker.State = WorkerState.Working
            Me.m_ProgressBar.Visible = progressActive

            Dim prevVisible = Me.m_ProgressCancelButton.Visible
            Me.m_ProgressCancelButton.Visible = progressActive
            If Me.m_ProgressCancelButton.Visible AndAlso Not prevVisible Then
                Me.m_ProgressCancelButton.Enabled = True
            End If

            prevVisible = Me.m_ProgressLabel.Visible
            Me.m_ProgressLabel.Visible = progressActive
            If Not Me.m_ProgressLabel.Visible Then
                If prevVisible Then
                    Me.m_ProgressLabel.Text = String.Empty
                End If
            End If
        End Sub

        Private Sub RefreshProgress()
            Dim progress As ProgressInfo = Me.m_ChangeDetectionManager.SynchronizationWorker.Progress
            ' CInt rounds the percentage, and the value must stay within the bar's range, which
            ' defaults to 0 through 100.
            Me.m_ProgressBar.Value = CInt(progress.Percentage)
        End Sub

        Private Sub UpdateProgressText(workItem As IP2ChangeSynchronizationWorkItem)
            ' Write, Read and Import get their own verb; any other action is shown as
            ' "Synchronizing".
            Select Case workItem.Action
                Case ChangeSynchronizationAction.Write
                    Me.SetProgressText(String.Format("Writing {0}", Me.m_ChangeDetectionManager.FormatIdentifier(workItem.Identifier)))
                Case ChangeSynchronizationAction.Read
                    Me.SetProgressText(String.Format("Reading {0}", Me.m_ChangeDetectionManager.FormatIdentifier(workItem.Identifier)))
                Case ChangeSynchronizationAction.Import
                    Me.SetProgressText(String.Format("Importing {0}", Me.m_ChangeDetectionManager.FormatIdentifier(workItem.Identifier)))
                Case Else
                    Me.SetProgressText(String.Format("Synchronizing {0}", Me.m_ChangeDetectionManager.FormatIdentifier(workItem.Identifier)))
            End Select
        End Sub


        Private Sub SetProgressText(text As String)
            Me.m_ProgressLabel.Text = text
        End Sub
#End Region

#Region "Synchonization Failure"


        Private Sub CheckForSynchonizationFailures()
            ' The manager's info list is enumerated while holding its SyncRoot.
            SyncLock Me.m_ChangeDetectionManager.SynchronizationInfos.SyncRoot
                ' Pending infos get a handler first, and every info is checked at once. Earlier
                ' failures are therefore still counted.
                For Each syncInfo In Me.m_ChangeDetectionManager.SynchronizationInfos

                    If Not syncInfo.Completed Then
                        Me.RegisterSynchonizationInfoEventHandlers(syncInfo)
                    End If
                    Me.CheckForSynchonizationFailure(syncInfo)
                Next
            End SyncLock
        End Sub

        Private Sub CheckForSynchonizationFailure(info As ChangeSynchronizationInfo)
            ' Acts only on completed infos: their handler is detached, and a Failed info is added
            ' to the failure list unless it is already there. Adding raises Inserted, which
            ' refreshes the failure tool. An info that is not yet completed is left alone until
            ' its next PropertyChanged.
            SyncLock Me.m_SynchonizationInfosWithFailure
                If info.Completed Then
                    Me.UnregisterSynchonizationInfoEventHandlers(info)

                    If info.State = ChangeSynchronizationState.Failed AndAlso
                    Not Me.m_SynchonizationInfosWithFailure.Contains(info) Then

                        Me.m_SynchonizationInfosWithFailure.Add(info)

                    End If
                End If
            End SyncLock
        End Sub

        Private Sub ForgetSynchonizationFailure(info As ChangeSynchronizationInfo)
            SyncLock Me.m_SynchonizationInfosWithFailure
                ' Removing an info raises the list's Removed event, which refreshes the failure
                ' tool's count.
                Me.m_SynchonizationInfosWithFailure.Remove(info)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Both failure list events funnel into RefreshFailureTool, so the tool's caption and
        ''' visibility always follow the list's Count.
        ''' </summary>
        Private Sub OnSynchonizationFailureFound(sender As Object, e As PowerListEventArgs(Of ChangeSynchronizationInfo)) Handles m_SynchonizationInfosWithFailure.Inserted
            Me.RefreshFailureTool()
        End Sub

        Private Sub OnSynchonizationFailureForgotten(sender As Object, e As PowerListEventArgs(Of ChangeSynchronizationInfo)) Handles m_SynchonizationInfosWithFailure.Removed
            Me.RefreshFailureTool()
        End Sub

#End Region

    End Class


End Namespace
