' Shows a selection form for importing objects from a device, runs the import through the assigned
' ImportHandler, and reports progress and per-object results in the tree. When the handler or its
' worker raises an event on another thread, the handler marshals itself onto the UI thread and
' then updates two trackers: a ProgressTracker that counts added and finished work items, and an
' ObjectStateTracker that holds each object's Processing, Succeeded or Failed state while an
' import runs. A work-item-to-object map ties worker items back to tree objects. When the worker
' returns to Idle, the form reports errors, copies the final outcomes into a second tracker that
' outlives the run, and clears the active one. Application and ImportHandler must be set before
' the form is shown.
Imports System.Text
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTree

Imports Braretix.Gpl.Model
Imports Braretix.Network.Win
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Workers

Imports Braretix.Gpl.Model.Configuration.Import

Namespace IP2

    Public Class ImportSelectionForm
        Inherits ObjectSelectionForm

#Region "Variables"

        ''' <summary>
        ''' Nothing, so an object in the None state shows no image in the state column.
        ''' </summary>
        Private Shared NoImage As Bitmap = Nothing
        Private Shared ProcessingImage As Bitmap = GplApplication.GetApplicationImage("Synchronize")
        Private Shared FailedImage As Bitmap = GplApplication.GetApplicationImage("CriticalError")
        Private Shared SucceededImage As Bitmap = GplApplication.GetApplicationImage("OK")

        ''' <summary>
        ''' Only Succeeded and Failed count as final outcomes. The trackers never store None;
        ''' setting None removes the object's entry.
        ''' </summary>
        Private Enum ImportState
            None
            Processing
            Failed
            Succeeded
        End Enum

#End Region

#Region "Class Implementations"

        ''' <summary>
        ''' Counts finished items against expected items and derives a percentage from the two. The
        ''' form changes it only on the UI thread.
        ''' </summary>
        Private Class ProgressTracker

#Region "Properties"

            Public ReadOnly Property ProgressTotal() As Integer
                Get
                    Return m_ProgressTotal
                End Get
            End Property

            Private m_ProgressTotal As Integer = 0

            Public ReadOnly Property ProgressCurrent() As Integer
                Get
                    Return m_ProgressCurrent
                End Get
            End Property

            Private m_ProgressCurrent As Integer = 0

            Public ReadOnly Property ProgressPercent() As Integer
                Get
                    Return m_ProgressPercent
                End Get
            End Property

            Private m_ProgressPercent As Integer = 0

#End Region

#Region "Events"

            Public Event ProgressChanged(sender As Object, e As EventArgs)

#End Region

#Region "Methods"

            ''' <summary>
            ''' Zeroes both counters. ComputeProgressPercent then yields 0 because the total is not
            ''' positive, and listeners are told so they can redraw.
            ''' </summary>
            Public Sub ResetProgress()
                m_ProgressCurrent = 0
                m_ProgressTotal = 0
                m_ProgressPercent = ComputeProgressPercent()
                OnProgressChanged(EventArgs.Empty)
            End Sub

            ''' <summary>
            ''' Applies signed deltas to the counters. The percent is recomputed only when a delta
            ''' is non-zero, but ProgressChanged is raised on every call, even with two zero deltas.
            ''' </summary>
            Public Sub UpdateProgress(Optional currentDelta As Integer = 0, Optional totalDelta As Integer = 0)
                Dim changed = False

                If currentDelta <> 0 Then
                    m_ProgressCurrent += currentDelta
                    changed = True
                End If

                If totalDelta <> 0 Then
                    m_ProgressTotal += totalDelta
                    changed = True
                End If

                If changed Then
                    m_ProgressPercent = ComputeProgressPercent()
                End If

                OnProgressChanged(EventArgs.Empty)
            End Sub

            ''' <summary>
            ''' Returns 0 while the total is 0, so there is no division by zero. Otherwise CInt
            ''' rounds the ratio: current 1 of total 3 gives 33.33 and so 33, and 2 of 3 gives 66.67
            ''' and so 67. Math.Min caps the value at 100 if current ever exceeds total.
            ''' </summary>
            Private Function ComputeProgressPercent() As Integer
                Dim value As Integer = 0

                If m_ProgressTotal > 0 Then
                    value = Math.Min(100, CInt(m_ProgressCurrent / m_ProgressTotal * 100))
                End If

                Return value
            End Function

            Private Sub OnProgressChanged(e As EventArgs)
                RaiseEvent ProgressChanged(Me, e)
            End Sub

#End Region

        End Class

        ''' <summary>
        ''' Immutable pair of an import state and the exception that caused a failure. The exception
        ''' is set only for Failed items.
        ''' </summary>
        Private Class ObjectStateInfo

#Region "Properties"

            Public ReadOnly Property State As ImportState
                Get
                    Return _State
                End Get
            End Property

            Private _State As ImportState

            Public ReadOnly Property [Error] As Exception
                Get
                    Return _Error
                End Get
            End Property

            Private _Error As Exception

#End Region

#Region "Constructors"

            Public Sub New()
                Me.New(ImportState.None)
            End Sub

            Public Sub New(newState As ImportState)
                Me.New(newState, Nothing)
            End Sub

            Public Sub New(newState As ImportState, ex As Exception)
                _State = newState
                _Error = ex
            End Sub

#End Region

#Region "Methods"

            ''' <summary>
            ''' Treats two Nothing values as equal. Otherwise it compares the state by value and the
            ''' exception by reference, so two distinct exceptions with the same message count as
            ''' different.
            ''' </summary>
            Public Shared Function AreEquals(state1 As ObjectStateInfo, state2 As ObjectStateInfo) As Boolean
                If state1 Is Nothing AndAlso state2 Is Nothing Then
                    Return True
                ElseIf state1 Is Nothing OrElse state2 Is Nothing Then
                    Return False
                Else
                    Return state1.State = state2.State AndAlso state1.Error Is state2.Error
                End If
            End Function

#End Region

        End Class

        ''' <summary>
        ''' Event data naming the object whose state changed and the state it now has.
        ''' </summary>
        Private Class ObjectStateInfoEventArgs
            Inherits EventArgs

#Region "Properties"

            Public ReadOnly Property [Object] As IObjectImportInfo
                Get
                    Return _Object
                End Get
            End Property

            Private _Object As IObjectImportInfo

            Public ReadOnly Property State As ObjectStateInfo
                Get
                    Return _State
                End Get
            End Property

            Private _State As ObjectStateInfo

#End Region

#Region "Constructors"

            Public Sub New(obj As IObjectImportInfo, objState As ObjectStateInfo)
                _Object = obj
                _State = objState
            End Sub

#End Region

        End Class

        ''' <summary>
        ''' Maps each object to its current non-None state and raises ObjectStateChanged only when a
        ''' state actually changes.
        ''' </summary>
        Private Class ObjectStateTracker

#Region "Variables"

            Private m_ObjectStates As New Dictionary(Of IObjectImportInfo, ObjectStateInfo)

#End Region

#Region "Properties"

            Public ReadOnly Property StatesCount As Integer
                Get
                    Return m_ObjectStates.Count
                End Get
            End Property

#End Region

#Region "Events"

            Public Event ObjectStateChanged(sender As Object, e As ObjectStateInfoEventArgs)

#End Region

#Region "Methods"

            ''' <summary>
            ''' Iterates over a copy of the keys because each reset removes the entry from the
            ''' dictionary during the loop.
            ''' </summary>
            Public Sub ResetObjectsStates()
                For Each obj In m_ObjectStates.Keys.ToList()
                    ResetObjectState(obj)
                Next
            End Sub

            Public Sub ResetObjectState(obj As IObjectImportInfo)
                SetObjectState(obj, New ObjectStateInfo())
            End Sub

            ''' <summary>
            ''' Does nothing when the new state equals the stored one, which suppresses redundant
            ''' tree refreshes. A None state removes the entry, so StatesCount counts only objects
            ''' with a real state. The event carries the new state even when the entry was removed.
            ''' </summary>
            Public Sub SetObjectState(obj As IObjectImportInfo, state As ObjectStateInfo)
                Dim curState As ObjectStateInfo = Nothing
                m_ObjectStates.TryGetValue(obj, curState)

                If Not ObjectStateInfo.AreEquals(curState, state) Then
                    If state.State = ImportState.None Then
                        m_ObjectStates.Remove(obj)
                    Else
                        m_ObjectStates(obj) = state
                    End If

                    OnObjectStateChanged(New ObjectStateInfoEventArgs(obj, state))
                End If
            End Sub

            ''' <summary>
            ''' Never returns Nothing: an object with no entry gets a fresh None state.
            ''' </summary>
            Public Function GetObjectState(obj As IObjectImportInfo) As ObjectStateInfo
                Dim state As ObjectStateInfo = Nothing
                m_ObjectStates.TryGetValue(obj, state)

                If state Is Nothing Then
                    state = New ObjectStateInfo()
                End If

                Return state
            End Function

            Public Function GetObjectsWithState(state As ImportState) As List(Of IObjectImportInfo)
                Return m_ObjectStates _
                    .Where(Function(s) s.Value.State = state) _
                    .Select(Function(kvp) kvp.Key) _
                    .ToList()
            End Function

            Private Sub OnObjectStateChanged(e As ObjectStateInfoEventArgs)
                RaiseEvent ObjectStateChanged(Me, e)
            End Sub

            ''' <summary>
            ''' Copies only Succeeded and Failed entries from the other tracker. Objects still
            ''' Processing there, and objects it does not hold, keep whatever state this tracker
            ''' already had.
            ''' </summary>
            Public Sub UpdateFinalStates([from] As ObjectStateTracker)
                For Each obj In [from].m_ObjectStates.Keys
                    Dim state = [from].GetObjectState(obj)

                    If IsFinalState(state.State) Then
                        SetObjectState(obj, state)
                    End If
                Next
            End Sub

            Private Function IsFinalState(state As ImportState) As Boolean
                Return {ImportState.Succeeded, ImportState.Failed}.Contains(state)
            End Function

#End Region

        End Class

        ''' <summary>
        ''' Runs a callback at most once per interval. Calls that arrive too soon are dropped, not
        ''' queued.
        ''' </summary>
        Private Class RefreshThrottler

#Region "Properties"

            Private Property LastRefresh As Stopwatch

            Private ReadOnly Property Interval As TimeSpan
                Get
                    Return _Interval
                End Get
            End Property

            Private _Interval As TimeSpan

#End Region

#Region "Constructors"

            Public Sub New(refreshInterval As TimeSpan)
                _Interval = refreshInterval
            End Sub

#End Region

#Region "Methods"

            ''' <summary>
            ''' The stopwatch is created lazily and is not yet running at that point, so the first
            ''' call always runs the callback. After that, a call made less than Interval since the
            ''' last run returns False without calling back.
            ''' </summary>
            Public Function TryRefresh(callback As Action) As Boolean
                If LastRefresh Is Nothing Then
                    LastRefresh = New Stopwatch()
                End If

                If LastRefresh.IsRunning AndAlso LastRefresh.Elapsed < Interval Then

                    Return False
                End If

                LastRefresh.Restart()
                callback()

                Return True
            End Function

#End Region

        End Class

#End Region

#Region "Properties"

        ''' <summary>
        ''' Nothing when no handler is assigned.
        ''' </summary>
        Public ReadOnly Property ImportWorker As ImportWorker
            Get
                Return ImportHandler?.ImportWorker
            End Get
        End Property

        ''' <summary>
        ''' May be changed only while the form is hidden. Assigning a different handler moves the
        ''' event subscriptions from the old handler and worker to the new ones; assigning the same
        ''' handler does nothing.
        ''' </summary>
        Public Property ImportHandler As ImportHandler
            Get
                Return m_ImportHandler
            End Get
            Set(value As ImportHandler)
                If Me.Visible Then
                    Throw New InvalidOperationException("The import handler cannot be changed while the form is visible.")
                End If

                Dim oldValue = m_ImportHandler

                If oldValue IsNot value Then
                    m_ImportHandler = value
                    OnImportHandlerChanged(oldValue, value)
                End If
            End Set
        End Property

        Private m_ImportHandler As ImportHandler

        ''' <summary>
        ''' Like ImportHandler, this is fixed while the form is visible. Form_OnLoad requires it to
        ''' be set.
        ''' </summary>
        Public Property Application As GplApplication
            Get
                Return m_Application
            End Get
            Set(value As GplApplication)
                If Me.Visible Then
                    Throw New InvalidOperationException("The application cannot be changed while the form is visible.")
                End If

                m_Application = value
            End Set
        End Property

        Private m_Application As GplApplication

        Protected ReadOnly Property Project As Model.Project
            Get
                Return ImportHandler?.Project
            End Get
        End Property

        Private WithEvents btnCancelProgress As Button
        Private WithEvents prgAdd As ProgressBar
        Private lbProgressText As Label
        ''' <summary>
        ''' Work items whose StateChanged this form currently handles. Worker events can arrive on
        ''' other threads, so every access locks the list.
        ''' </summary>
        Private m_WorkItemsWithEventHandlers As New List(Of ImportWorkItem)
        ''' <summary>
        ''' Per-form help provider, set up by ConfigureHelp.
        ''' </summary>
        Private m_HelpProvider As New Braretix.Win.Forms.HelpProvider()

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The selection callback casts the chosen tree objects to IObjectImportInfo and starts an
        ''' import; it does not close the form.
        ''' </summary>
        Public Sub New()
            Me.Text = "Import From Device"

            Me.InitializeAdditionalComponents()

            Me.MultipleSelect = True

            Me.ConfigureHelp("2221")

            ' The size reached after the extra controls are set up becomes the minimum size, so
            ' the bottom panel layout cannot be squeezed.
            Me.MinimumSize = New Size(Me.Width, Me.Height)

            AddHandler Me.TreeViewControl.MouseEnterElement, AddressOf treeView_MouseEnterElement
            AddHandler Me.TreeViewControl.MouseLeaveElement, AddressOf treeView_MouseLeaveElement

            Me.SelectionCallback = Sub(selectedObjects) ImportObjectsAsync(selectedObjects.Cast(Of IObjectImportInfo)().ToList())
        End Sub

        ''' <summary>
        ''' Adds a progress bar, a progress label and a progress cancel button to the bottom panel.
        ''' All three stay hidden until ShowProgress.
        ''' </summary>
        Private Sub InitializeAdditionalComponents()
            Me.btnCancelProgress = New Button()
            Me.lbProgressText = New Label()
            Me.prgAdd = New ProgressBar()
            Me.BottomPanel.Controls.Add(Me.prgAdd)
            Me.BottomPanel.Controls.Add(Me.btnCancelProgress)
            Me.BottomPanel.Controls.Add(Me.lbProgressText)
            '
            'btnCancelProgress
            '
            Me.btnCancelProgress.DialogResult = DialogResult.Cancel
            Me.btnCancelProgress.Location = New Point(277, 7)
            Me.btnCancelProgress.Name = "btnCancelProgress"
            Me.btnCancelProgress.Size = New Size(75, 23)
            Me.btnCancelProgress.TabIndex = 4
            Me.btnCancelProgress.Text = "Cancel"
            Me.btnCancelProgress.UseVisualStyleBackColor = True
            Me.btnCancelProgress.Visible = False
            '
            'prgAdd
            '
            Me.prgAdd.Location = New Point(79, 7)
            Me.prgAdd.Name = "prgAdd"
            Me.prgAdd.Size = New Size(192, 23)
            Me.prgAdd.Step = 1
            Me.prgAdd.TabIndex = 3
            Me.prgAdd.Visible = False
            '
            'lbProgressText
            '
            Me.lbProgressText.Visible = False
            ' The label begins 5 pixels right of the progress cancel button and stretches to 10
            ' pixels before the base Cancel button. It is anchored to the right so it widens with
            ' the form.
            Me.lbProgressText.Location = New Point(Me.btnCancelProgress.Location.X + Me.btnCancelProgress.Size.Width + 5, Me.btnCancelProgress.Location.Y)
            Me.lbProgressText.TextAlign = ContentAlignment.MiddleLeft
            Me.lbProgressText.Size = New Size(Me.ButtonCancel.Location.X - Me.lbProgressText.Location.X - 10, 23)
            Me.lbProgressText.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            Me.AcceptButton = Me.ButtonAdd
            ' Esc goes to the progress cancel button. That button has DialogResult.Cancel, so
            ' OnCancelProgressClick resets the form's DialogResult to keep the form open.
            Me.CancelButton = Me.btnCancelProgress
        End Sub

        ''' <summary>
        ''' Enables the title bar help button and opens the given topic id from the application help
        ''' file.
        ''' </summary>
        Public Sub ConfigureHelp(helpKeywordTopicId As String)
            m_HelpProvider.SetHelpKeyword(Me, helpKeywordTopicId)
            m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
            m_HelpProvider.ShowHelpOnHelpButtonClicked = True
            m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()

            MyBase.HelpButton = True
        End Sub

        ''' <summary>
        ''' Rebuilds the columns in a fixed order: the state image column, then the caller's
        ''' columns, then an "In Project?" column when the handler can check project membership.
        ''' ImportHandler must already be assigned because its import info type and capability are
        ''' read here.
        ''' </summary>
        Public Sub PerformImportColumnsInitialization(setupCallback As Action(Of ObjectSelectionColumnDefinitionCollection))
            ColumnDefinitions.Clear()

            Const columnWidth = 20

            Dim importImageColDef = New ObjectSelectionColumnDefinition(ImportStateColumnKey) With {.Text = " ", .PreferedWidth = columnWidth}
            importImageColDef.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(ImportHandler.ImportInfoType, Function(o) GetObjectImportStateImage(o)))
            ColumnDefinitions.Add(importImageColDef)

            Dim additionalColumns = New ObjectSelectionColumnDefinitionCollection()
            setupCallback(additionalColumns)
            additionalColumns.ForEach(Sub(colDef) Me.ColumnDefinitions.Add(colDef))

            If ImportHandler.CanCheckIfObjectIsInProject Then
                Dim colInProjectDef = New ObjectSelectionColumnDefinition(InProjectColumnKey) With {.Text = "In Project?", .PreferedWidth = 75}
                colInProjectDef.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(ImportHandler.ImportInfoType, Function(o) GetObjectDisplayableInProject(o)))
                ColumnDefinitions.Add(colInProjectDef)
            End If
        End Sub

        ''' <summary>
        ''' The state column takes the value as an image, not text. A value that is not a Bitmap,
        ''' including NoImage, clears the image.
        ''' </summary>
        Protected Overrides Sub SetCellValue(cell As UltraTreeNodeCell, value As Object)
            Select Case cell.Key
                Case ImportStateColumnKey
                    cell.Appearance.Image = TryCast(value, Bitmap)
                Case Else
                    MyBase.SetCellValue(cell, value)
            End Select
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Drops every subscription this form holds on work items, the handler and the worker, so
        ''' those objects no longer call back into a disposed form.
        ''' </summary>
        Private Sub OnDisposed() Handles Me.Disposed
            UnregisterAllWorkItemsEventHandlers()

            If m_ImportHandler IsNot Nothing Then
                UnregisterImportHandlerEventHandlers(m_ImportHandler)
                m_ImportHandler = Nothing
            End If
        End Sub

        Private Sub OnImportHandlerChanged(oldValue As ImportHandler, newValue As ImportHandler)
            If oldValue IsNot Nothing Then
                UnregisterImportHandlerEventHandlers(oldValue)
            End If

            If newValue IsNot Nothing Then
                RegisterImportHandlerEventHandlers(newValue)
            End If
        End Sub

        Private Sub RegisterImportHandlerEventHandlers(handler As ImportHandler)
            AddHandler handler.ObjectImportWorkItemCreated, AddressOf OnObjectImportWorkItemCreated
            RegisterImportWorkerEventHandlers(handler.ImportWorker)
        End Sub

        Private Sub UnregisterImportHandlerEventHandlers(handler As ImportHandler)
            RemoveHandler handler.ObjectImportWorkItemCreated, AddressOf OnObjectImportWorkItemCreated
            UnregisterImportWorkerEventHandlers(handler.ImportWorker)
        End Sub

        Private Sub RegisterImportWorkerEventHandlers(worker As ImportWorker)
            AddHandler worker.WorkItemAdded, AddressOf OnImportWorkerWorkItemAdded
            AddHandler worker.WorkItemRemoved, AddressOf OnImportWorkerWorkItemRemoved
            AddHandler worker.StateChanged, AddressOf OnImportWorkerStateChanged
        End Sub

        Private Sub UnregisterImportWorkerEventHandlers(worker As ImportWorker)
            RemoveHandler worker.WorkItemAdded, AddressOf OnImportWorkerWorkItemAdded
            RemoveHandler worker.WorkItemRemoved, AddressOf OnImportWorkerWorkItemRemoved
            RemoveHandler worker.StateChanged, AddressOf OnImportWorkerStateChanged
        End Sub

        ''' <summary>
        ''' Runs on the UI thread, re-posting itself when needed, so the work-item-to-object map is
        ''' changed only there. A form disposed before the posted call runs ignores it.
        ''' </summary>
        Private Sub OnObjectImportWorkItemCreated(sender As Object, e As ObjectImportWorkItemEventArgs)
            If IsDisposed Then
                Return
            End If

            If InvokeRequired Then
                BeginInvoke(Sub() OnObjectImportWorkItemCreated(sender, e))

                Return
            End If

            RegisterWorkItemObject(e.WorkItem, e.ObjectToImport)
        End Sub

        ''' <summary>
        ''' Checks the required properties before the base load runs, so no tree columns or bindings
        ''' are built without a handler.
        ''' </summary>
        Protected Overrides Sub Form_OnLoad(sender As Object, e As EventArgs)
            If Application Is Nothing Then
                Throw New InvalidOperationException("The Application property must be set before the form is shown.")
            End If

            If ImportHandler Is Nothing Then
                Throw New InvalidOperationException("The ImportHandler property must be set before the form is shown.")
            End If

            MyBase.Form_OnLoad(sender, e)
        End Sub

        ''' <summary>
        ''' Closing is refused, with a message, while the worker is in the Working state. Otherwise
        ''' the base closing logic is not called from here.
        ''' </summary>
        Protected Overrides Sub Form_OnClosing(sender As Object, e As FormClosingEventArgs)
            If ImportWorker IsNot Nothing AndAlso ImportWorker.State = WorkerState.Working Then
                e.Cancel = True

                MessageBox.Show("This form cannot be closed until it finishes processing the remaining objects.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub

        ''' <summary>
        ''' Work item subscriptions are released on close, but the handler and worker subscriptions
        ''' stay until the form is disposed.
        ''' </summary>
        Protected Overrides Sub Form_OnClosed(sender As Object, e As FormClosedEventArgs)
            MyBase.Form_OnClosed(sender, e)
            UnregisterAllWorkItemsEventHandlers()
        End Sub

        Private Sub treeView_MouseEnterElement(sender As Object, e As Infragistics.Win.UIElementEventArgs)
            TryShowImportErrorTooltipFromElement(e.Element)
        End Sub

        Private Sub treeView_MouseLeaveElement(sender As Object, e As Infragistics.Win.UIElementEventArgs)
            TryHideImportErrorToolTip()
        End Sub

        ''' <summary>
        ''' Disables both buttons so the user cannot cancel again or start a new import while
        ''' cancellation runs. HideProgress enables them again when the worker goes Idle. Resetting
        ''' DialogResult cancels the Cancel result set by the button, so a modal form stays open.
        ''' </summary>
        Private Sub OnCancelProgressClick(sender As Object, e As EventArgs) Handles btnCancelProgress.Click
            btnCancelProgress.Enabled = False
            ButtonAdd.Enabled = False

            ImportWorker?.CancelAll()
            DialogResult = System.Windows.Forms.DialogResult.None
        End Sub

        ''' <summary>
        ''' Each time the bar appears it starts from 0 rather than the last run's value.
        ''' </summary>
        Private Sub OnAddProgressBarVisibleChanged(sender As Object, e As EventArgs) Handles prgAdd.VisibleChanged
            If prgAdd.Visible Then
                prgAdd.Value = 0
            End If
        End Sub

        ''' <summary>
        ''' Subscribes to the item on the raising thread, before marshalling. Item state changes
        ''' raised before the UI thread runs HandleWorkItemAdded are therefore still received.
        ''' </summary>
        Private Sub OnImportWorkerWorkItemAdded(sender As Object, e As WorkItemEventArgs)
            RegisterWorkItemEventHandlers(e.WorkItem)

            HandleWorkItemAdded(e)
        End Sub

        ''' <summary>
        ''' Each added item raises the expected total by one. If the item is already mapped to an
        ''' object, that object is marked Processing, which shows the processing image in its row.
        ''' </summary>
        Private Sub HandleWorkItemAdded(e As WorkItemEventArgs)
            If IsDisposed Then
                Return
            End If

            If InvokeRequired Then
                BeginInvoke(Sub() HandleWorkItemAdded(e))

                Return
            End If

            m_ImportProgressTracker.UpdateProgress(totalDelta:=1)

            Dim obj = GetWorkItemObject(e.WorkItem)

            If obj IsNot Nothing Then
                m_ImportObjectStatesTracker.SetObjectState(obj, New ObjectStateInfo(ImportState.Processing))
            End If
        End Sub

        Private Sub OnImportWorkerWorkItemRemoved(sender As Object, e As WorkItemEventArgs)
            UnregisterWorkItemEventHandlers(e.WorkItem)
        End Sub

        ''' <summary>
        ''' Marshals with the sender and args passed as BeginInvoke arguments. Idle ends a run and
        ''' Working starts one; any other worker state is ignored.
        ''' </summary>
        Private Sub OnImportWorkerStateChanged(sender As Object, e As WorkerStateChangedEventArgs)
            If InvokeRequired Then
                BeginInvoke(Sub(s2, e2) OnImportWorkerStateChanged(s2, CType(e2, WorkerStateChangedEventArgs)), sender, e)

                Return
            End If

            Select Case e.NewValue
                Case WorkerState.Idle
                    OnImportCompleted()
                Case WorkerState.Working
                    OnImportStarted()
            End Select
        End Sub

        ''' <summary>
        ''' The list guarantees one StateChanged subscription per item, so a duplicate add never
        ''' makes Done count twice. AddHandler runs outside the lock.
        ''' </summary>
        Private Sub RegisterWorkItemEventHandlers(item As ImportWorkItem)
            SyncLock m_WorkItemsWithEventHandlers
                If m_WorkItemsWithEventHandlers.Contains(item) Then
                    Return
                End If

                m_WorkItemsWithEventHandlers.Add(item)
            End SyncLock

            AddHandler item.StateChanged, AddressOf OnWorkItemStateChanged
        End Sub

        ''' <summary>
        ''' Only items found in the list are unsubscribed, so an unknown item or a second removal is
        ''' ignored.
        ''' </summary>
        Private Sub UnregisterWorkItemEventHandlers(item As ImportWorkItem)
            SyncLock m_WorkItemsWithEventHandlers
                If Not m_WorkItemsWithEventHandlers.Remove(item) Then
                    Return
                End If
            End SyncLock

            RemoveHandler item.StateChanged, AddressOf OnWorkItemStateChanged
        End Sub

        ''' <summary>
        ''' Works on a copy because each unregister removes the item from the list. The nested
        ''' SyncLock on the same list is re-entrant for the thread that already holds it.
        ''' </summary>
        Private Sub UnregisterAllWorkItemsEventHandlers()
            SyncLock m_WorkItemsWithEventHandlers
                For Each item In m_WorkItemsWithEventHandlers.ToList()
                    UnregisterWorkItemEventHandlers(item)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Only the Done transition matters here; every other item state is ignored.
        ''' </summary>
        Private Sub OnWorkItemStateChanged(sender As Object, e As WorkItemStateChangedEventArgs)
            If IsDisposed Then
                Return
            End If

            If e.NewValue = WorkItemState.Done Then
                HandleWorkItemDone(e)
            End If
        End Sub

        ''' <summary>
        ''' Every Done item advances the progress count by one, whatever its outcome. The first true
        ''' case wins: success gives Succeeded; failure that was not a cancel gives Failed with the
        ''' item's error; a cancelled item gives None, which removes its entry. The map entry is
        ''' then dropped because the item has finished.
        ''' </summary>
        Private Sub HandleWorkItemDone(e As WorkItemStateChangedEventArgs)
            If IsDisposed Then
                Return
            End If

            If InvokeRequired Then
                BeginInvoke(Sub() HandleWorkItemDone(e))

                Return
            End If

            m_ImportProgressTracker.UpdateProgress(currentDelta:=1)

            Dim obj = GetWorkItemObject(e.WorkItem)

            If obj IsNot Nothing Then
                Select Case True
                    Case e.WorkItem.Succeeded
                        m_ImportObjectStatesTracker.SetObjectState(obj, New ObjectStateInfo(ImportState.Succeeded))
                    Case Not e.WorkItem.Canceled
                        m_ImportObjectStatesTracker.SetObjectState(obj, New ObjectStateInfo(ImportState.Failed, e.WorkItem.Error))
                    Case Else
                        m_ImportObjectStatesTracker.SetObjectState(obj, New ObjectStateInfo(ImportState.None))
                End Select
            End If

            UnregisterWorkItemObject(e.WorkItem)
        End Sub

        ''' <summary>
        ''' The overwrite check may shrink the list in place before it is passed to the handler.
        ''' </summary>
        Private Sub ImportObjectsAsync(objects As List(Of IObjectImportInfo))
            If CheckForOverwrite(objects) Then
                ImportHandler.ImportObjectsAsync(objects)
            End If
        End Sub

        ''' <summary>
        ''' Returns True straight away when no selected object is in the project. One selected
        ''' object gets a Yes/No question. Several get Yes/No/Cancel: No removes every in-project
        ''' object from the caller's list and still returns True. For example, three selected with
        ''' one in the project and No chosen leaves two objects to import. The list may end up
        ''' empty.
        ''' </summary>
        Protected Overridable Function CheckForOverwrite(objects As List(Of IObjectImportInfo)) As Boolean
            If Not objects.Any(Function(o) IsObjectInProject(o)) Then
                Return True
            ElseIf objects.Count = 1 Then
                Dim message As StringBuilder = New StringBuilder

                message.AppendLine("The selected object is already in the project.")
                message.AppendLine
                message.AppendLine("Overwrite project's configuration with device configuration?")

                Select Case MessageBox.Show(message.ToString, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    Case DialogResult.No
                        Return False
                    Case Else
                        Return True
                End Select
            Else
                Dim message As StringBuilder = New StringBuilder

                message.AppendLine("At least one of the objects selected is already in the project.")
                message.AppendLine
                message.AppendLine("Overwrite project's configurations with device configurations?")
                message.AppendLine
                message.AppendLine("Choose <Yes> to overwrite existing project's configurations.")
                message.AppendLine
                message.AppendLine("Choose <No> to prevent overwrite of existing project's configurations.")
                message.AppendLine
                message.AppendLine("Choose <Cancel> to cancel the operation.")

                Dim answer As DialogResult = MessageBox.Show(message.ToString, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                If answer = DialogResult.Cancel Then
                    Return False
                ElseIf answer = DialogResult.No Then
                    objects.RemoveAll(Function(o) IsObjectInProject(o))
                End If

                Return True
            End If
        End Function

        Private Sub OnImportStarted()
            ShowProgress()
        End Sub

        ''' <summary>
        ''' Errors are counted before ResetImportTrackers clears the active states that
        ''' CheckForImportErrors reads.
        ''' </summary>
        Private Sub OnImportCompleted()
            HideProgress()
            CheckForImportErrors()
            ResetImportTrackers()
        End Sub

        ''' <summary>
        ''' Final outcomes are copied before the active tracker is cleared. Each reset raises
        ''' ObjectStateChanged and refreshes the row, and GetObjectImportState then falls back to
        ''' the copied final state, so the succeeded and failed images stay visible.
        ''' </summary>
        Private Sub ResetImportTrackers()
            m_ImportProgressTracker.ResetProgress()
            m_FinalObjectStatesTracker.UpdateFinalStates(m_ImportObjectStatesTracker)
            m_ImportObjectStatesTracker.ResetObjectsStates()
        End Sub

#End Region

#Region "Objects state management"

        ''' <summary>
        ''' Handles progress and state events from these two trackers. The final tracker has no
        ''' handlers, so its changes trigger no refresh.
        ''' </summary>
        Private WithEvents m_ImportProgressTracker As New ProgressTracker()
        Private WithEvents m_ImportObjectStatesTracker As New ObjectStateTracker()
        ''' <summary>
        ''' Keeps the last Succeeded or Failed outcome per object across imports. Rows show it
        ''' whenever the object has no active state.
        ''' </summary>
        Private m_FinalObjectStatesTracker As New ObjectStateTracker()
        ''' <summary>
        ''' Links each worker item to the tree object it imports. Entries are added when the handler
        ''' creates an item and removed when the item is done. Only marshalled UI-thread code uses
        ''' the map.
        ''' </summary>
        Private m_WorkItemObjectMap As New Dictionary(Of ImportWorkItem, IObjectImportInfo)

        Private Sub RegisterWorkItemObject(workItem As ImportWorkItem, obj As IObjectImportInfo)
            m_WorkItemObjectMap(workItem) = obj
        End Sub

        Private Function UnregisterWorkItemObject(workItem As ImportWorkItem) As Boolean
            Return m_WorkItemObjectMap.Remove(workItem)
        End Function

        Private Function GetWorkItemObject(workItem As ImportWorkItem) As IObjectImportInfo
            Dim obj As IObjectImportInfo = Nothing
            m_WorkItemObjectMap.TryGetValue(workItem, obj)

            Return obj
        End Function

        ''' <summary>
        ''' Objects that never received a state, or whose item was cancelled and so removed, are
        ''' counted as the total minus the stored states. For example, a total of 5 with 2
        ''' succeeded, 1 failed and 2 cancelled reports one error and then "2 objects have not been
        ''' processed". The plural on "object" follows the total, not the error count.
        ''' </summary>
        Private Sub CheckForImportErrors()
            Dim errorCount As Integer = m_ImportObjectStatesTracker.GetObjectsWithState(ImportState.Failed).Count

            If errorCount > 0 Then
                MessageBox.Show(String.Format("{0} error{1} occurred while processing the object{2}.", errorCount, If(errorCount > 1, "s", String.Empty), If(m_ImportProgressTracker.ProgressTotal > 1, "s", String.Empty)), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Dim noStatesCount As Integer = (m_ImportProgressTracker.ProgressTotal - m_ImportObjectStatesTracker.StatesCount)

            ' The "not processed" message is shown whenever some objects ended with no state.
            If noStatesCount > 0 Then
                MessageBox.Show(String.Format("{0} {1} not been processed.", noStatesCount, If(noStatesCount > 1, "objects have", "object has")), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Sub

#End Region

#Region "Object import state"

        ''' <summary>
        ''' Limits progress bar and label updates to once per second, so many fast item completions
        ''' do not flood the UI.
        ''' </summary>
        Private ReadOnly m_ProgressRefreshThrottler As New RefreshThrottler(TimeSpan.FromSeconds(1))

        ''' <summary>
        ''' The "Processed x of y" text appears only while the run is partly done. For example, 3 of
        ''' 10 gives 30 and the text shows. At 0 or 100 percent, or when current equals total, the
        ''' text is cleared. Controls are written only when their value differs.
        ''' </summary>
        Private Sub RefreshProgress()
            Dim progressPercent = m_ImportProgressTracker.ProgressPercent
            Dim progressMsg = String.Empty

            If m_ImportProgressTracker.ProgressCurrent <> m_ImportProgressTracker.ProgressTotal AndAlso progressPercent <> 0 AndAlso progressPercent <> 100 Then
                progressMsg = String.Format("Processed {0} of {1}.", m_ImportProgressTracker.ProgressCurrent, m_ImportProgressTracker.ProgressTotal)
            End If

            If prgAdd.Value <> progressPercent Then
                prgAdd.Value = progressPercent
            End If

            If Not String.Equals(lbProgressText.Text, progressMsg) Then
                lbProgressText.Text = progressMsg
            End If
        End Sub

        ''' <summary>
        ''' Progress events come from whichever thread changed the counters, so the handler re-posts
        ''' itself to the UI thread before the throttled refresh.
        ''' </summary>
        Private Sub OnProgresChanged(sender As Object, e As EventArgs) Handles m_ImportProgressTracker.ProgressChanged
            If IsDisposed Then
                Return
            End If

            If InvokeRequired Then
                BeginInvoke(Sub() OnProgresChanged(sender, e))

                Return
            End If

            m_ProgressRefreshThrottler.TryRefresh(Sub() RefreshProgress())
        End Sub

        ''' <summary>
        ''' Redraws the changed object's row, which re-runs the column bindings such as
        ''' GetObjectImportStateImage.
        ''' </summary>
        Private Sub OnObjectImportSateChanged(sender As Object, e As ObjectStateInfoEventArgs) Handles m_ImportObjectStatesTracker.ObjectStateChanged
            If IsDisposed Then
                Return
            End If

            If InvokeRequired Then
                BeginInvoke(Sub() OnObjectImportSateChanged(sender, e))

                Return
            End If

            RefreshObjectNodeCells(e.Object)
        End Sub

        ''' <summary>
        ''' An active state from the current run, including Processing, wins. Only when the object
        ''' has none is the last final outcome used.
        ''' </summary>
        Private Function GetObjectImportState(obj As IObjectImportInfo) As ObjectStateInfo
            Dim state = m_ImportObjectStatesTracker.GetObjectState(obj)

            If state.State = ImportState.None Then
                state = m_FinalObjectStatesTracker.GetObjectState(obj)
            End If

            Return state
        End Function

        Private Function GetObjectImportStateImage(obj As IObjectImportInfo) As Bitmap
            Return GetImportStateImage(GetObjectImportState(obj).State)
        End Function

        Private Function GetImportStateImage(state As ImportState) As Bitmap
            Select Case state
                Case ImportState.Processing
                    Return ProcessingImage
                Case ImportState.Failed
                    Return FailedImage
                Case ImportState.Succeeded
                    Return SucceededImage
                Case Else
                    Return NoImage
            End Select
        End Function

#End Region

#Region "Tooltip"

        ''' <summary>
        ''' Balloon tooltip showing a failed object's exception message. m_ErrorTooltipElement
        ''' records the UI element it was shown for.
        ''' </summary>
        Private m_ErrorTooltip As New System.Windows.Forms.ToolTip() With {.IsBalloon = True, .ToolTipTitle = "Processing Error"}
        Private m_ErrorTooltipElement As Infragistics.Win.UIElement

        ''' <summary>
        ''' Hovering the same element again keeps the tooltip. Otherwise the old one is hidden
        ''' first. A new one is shown only for an image element whose node holds an import object
        ''' with a non-empty error, and only when that element shows the failed image; other images
        ''' in the row are skipped. The node is found from the element's top-left corner.
        ''' </summary>
        Private Function TryShowImportErrorTooltipFromElement(element As Infragistics.Win.UIElement) As Boolean
            If element Is m_ErrorTooltipElement Then
                Return True
            End If

            TryHideImportErrorToolTip()

            Dim imgElement = TryCast(element, Infragistics.Win.ImageUIElement)

            If imgElement Is Nothing Then
                Return False
            End If

            Dim node = TreeViewControl.GetNodeFromPoint(New Point(element.Rect.X, element.Rect.Y))
            Dim importObj = CType(node?.Tag, IObjectImportInfo)

            If importObj Is Nothing Then
                Return False
            End If

            Dim objState = GetObjectImportState(importObj)

            If String.IsNullOrEmpty(objState.Error?.Message) Then
                Return False
            End If

            Dim expectedImage = GetImportStateImage(objState.State)

            If expectedImage IsNot FailedImage OrElse imgElement.Image IsNot expectedImage Then
                Return False
            End If

            m_ErrorTooltip.SetToolTip(TreeViewControl, objState.Error.Message)
            m_ErrorTooltip.Active = True

            m_ErrorTooltipElement = element

            Return True
        End Function

        ''' <summary>
        ''' Returns False when no tooltip is shown, so leaving an element with no error tooltip
        ''' changes nothing.
        ''' </summary>
        Private Function TryHideImportErrorToolTip() As Boolean
            If m_ErrorTooltipElement Is Nothing Then
                Return False
            End If

            m_ErrorTooltip.Active = False
            m_ErrorTooltipElement = Nothing

            Return True
        End Function

#End Region

#Region "Object in project verification"

        ''' <summary>
        ''' Delegates to the handler. ImportHandler must be set, which Form_OnLoad enforces before
        ''' the tree is shown.
        ''' </summary>
        Protected Function IsObjectInProject(obj As IObjectImportInfo) As Boolean
            Return ImportHandler.IsObjectInProject(obj)
        End Function

        Private Function GetObjectDisplayableInProject(obj As IObjectImportInfo) As String
            Return If(IsObjectInProject(obj), "Yes", "No")
        End Function

#End Region

#Region "Progress control management"

        ''' <summary>
        ''' While an import runs, OK and Cancel are disabled, so the form can be left only through
        ''' the progress cancel button or by waiting. The selection count label gives way to the
        ''' progress controls.
        ''' </summary>
        Private Sub ShowProgress()
            Me.ButtonOk.Enabled = False
            Me.ButtonCancel.Enabled = False

            Me.prgAdd.Visible = True
            Me.lbProgressText.Visible = True
            Me.btnCancelProgress.Enabled = True
            Me.btnCancelProgress.Visible = True
            Me.LabelSelectionCount.Visible = False
        End Sub

        ''' <summary>
        ''' Re-enables ButtonAdd as well, which OnCancelProgressClick may have disabled.
        ''' </summary>
        Private Sub HideProgress()
            Me.ButtonAdd.Enabled = True
            Me.ButtonOk.Enabled = True
            Me.ButtonCancel.Enabled = True

            Me.prgAdd.Visible = False
            Me.lbProgressText.Visible = False
            Me.btnCancelProgress.Visible = False
            Me.LabelSelectionCount.Visible = True
        End Sub

#End Region

#Region "Constants"

        ''' <summary>
        ''' Keys tie the column definitions built in PerformImportColumnsInitialization to the cell
        ''' handling in SetCellValue.
        ''' </summary>
        Protected Const ImportStateColumnKey As String = "importState"
        Protected Const InProjectColumnKey As String = "inProject"

#End Region

    End Class

End Namespace
