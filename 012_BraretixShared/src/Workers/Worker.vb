' Schedules a list of work items onto a limited number of execution slots and keeps an aggregated
' state and progress for them. Items added with AddWorkItem get event handlers attached.
' TryExecutingNextPendingItems then moves pending items into the requested list until
' MultiTaskingCapacity is reached. When an item reports Executed or Done, or is removed, or raises
' Disposing, its slot is released and the next pending item is requested. State is Working while
' any item holds a slot, otherwise Idle or Stopped depending on Enabled. All shared fields are
' guarded by one lock, the item list itself, and change events are raised while that lock is held.
Namespace Workers
Public Class Worker
    Implements IDisposable

    ''' <summary>
    ''' Starts as Stopped and is changed only by SetState, which receives its value from
    ''' EvaluateState through RefreshState.
    ''' </summary>
    Private m_State As WorkerState = WorkerState.Stopped
    Private m_Enabled As Boolean
    ''' <summary>
    ''' Every item owned by this worker, in insertion order; it is also the object returned by
    ''' ExecutionLock, so replacing it would change the lock.
    ''' </summary>
    Private m_WorkItems As New List(Of WorkItem)
    ''' <summary>
    ''' Subset of m_WorkItems that currently hold an execution slot; its count is compared with
    ''' MultiTaskingCapacity and decides whether the state is Working.
    ''' </summary>
    Private m_RequestedWorkItems As New List(Of WorkItem)
    ''' <summary>
    ''' Defaults to one, so unless it is changed, items run one at a time.
    ''' </summary>
    Private m_MultiTaskingCapacity As Integer = 1
    Private m_Progress As New ProgressInfo(0, 100)
    ''' <summary>
    ''' Stays True after Dispose completes; together with m_IsDisposed it blocks adding items and
    ''' re-enabling.
    ''' </summary>
    Private m_IsDisposing As Boolean
    Private m_IsDisposed As Boolean

#Region "Public properties"

    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            SetEnabled(value)
        End Set
    End Property

    Public ReadOnly Property Progress As ProgressInfo
        Get
            Return m_Progress
        End Get
    End Property

    Public ReadOnly Property State As WorkerState
        Get
            Return m_State
        End Get
    End Property

    ''' <summary>
    ''' Locking on the item list lets subclasses synchronize on the same monitor; SyncLock is
    ''' reentrant, so the nested locked calls below on one thread do not deadlock.
    ''' </summary>
    Protected ReadOnly Property ExecutionLock As Object
        Get
            Return m_WorkItems
        End Get
    End Property

    ''' <summary>
    ''' Returns a copy taken under the lock, so callers such as CancelAll and EvaluateProgress can
    ''' enumerate it while items are added or removed.
    ''' </summary>
    Public ReadOnly Property WorkItems As IEnumerable(Of WorkItem)
        Get
            SyncLock ExecutionLock
                Return m_WorkItems.ToList()
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property RequestedWorkItems As IEnumerable(Of WorkItem)
        Get
            SyncLock ExecutionLock
                Return m_RequestedWorkItems.ToList()
            End SyncLock
        End Get
    End Property

    Public Property MultiTaskingCapacity As Integer
        Get
            Return m_MultiTaskingCapacity
        End Get
        Set(value As Integer)
            SetMultiTaskingCapacity(value)
        End Set
    End Property

    Public ReadOnly Property IsDisposing As Boolean
        Get
            Return m_IsDisposing
        End Get
    End Property

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return m_IsDisposed
        End Get
    End Property

#End Region

#Region "Public events"

    Public Event StateChanged(sender As Object, e As WorkerStateChangedEventArgs)
    Public Event EnabledChanged(sender As Object, e As WorkerEnabledChangedEventArgs)
    Public Event WorkItemAdded(sender As Object, e As WorkItemEventArgs)
    Public Event WorkItemRemoved(sender As Object, e As WorkItemEventArgs)
    Public Event ProgressChanged(sender As Object, e As WorkerProgressChangedEventArgs)
    Public Event MultiTaskingCapacityChanged(sender As Object, e As WorkerMultiTaskingCapacityChangedEventArgs)

    Public Event Disposing(sender As Object, e As EventArgs)
    Public Event Disposed(sender As Object, e As EventArgs)

#End Region

#Region "Public methods"

    ''' <summary>
    ''' A second call, or one made from a Disposing handler, returns at the guard. Disabling comes
    ''' before cancelling so that state changes caused by Cancel cannot request new items. The
    ''' Finally marks the worker disposed and raises Disposed even if a handler or Cancel throws.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        SyncLock ExecutionLock

            If IsDisposing OrElse IsDisposed Then
                Return
            End If

            Try
                m_IsDisposing = True
                OnDisposing()

                Enabled = False
                CancelAll()

            Finally
                m_IsDisposed = True
                OnDisposed()

            End Try

        End SyncLock

    End Sub

#End Region

#Region "Protected methods"

    Protected Overridable Sub OnDisposing()
        RaiseEvent Disposing(Me, EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnDisposed()
        RaiseEvent Disposed(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Setting the same value does nothing. Enabling after disposal has begun throws
    ''' ObjectDisposedException, but disabling never throws, which Dispose relies on. EnabledChanged
    ''' fires before RefreshState, so its handlers still see the old State; enabling then fills free
    ''' slots with pending items.
    ''' </summary>
    Private Sub SetEnabled(value As Boolean)
        SyncLock ExecutionLock
            Dim oldValue As Boolean = m_Enabled
            If oldValue = value Then
                Return
            End If

            If value Then
                If (IsDisposing OrElse IsDisposed) Then
                    Throw New ObjectDisposedException("Worker")
                End If
            End If

            m_Enabled = value
            OnEnabledChanged(New WorkerEnabledChangedEventArgs(Me, oldValue, value))
            RefreshState()

            If value Then
                TryExecutingNextPendingItems()
            End If
        End SyncLock
    End Sub

    Protected Overridable Sub OnEnabledChanged(e As WorkerEnabledChangedEventArgs)
        RaiseEvent EnabledChanged(Me, e)
    End Sub

#End Region

#Region "State"

    Private Sub RefreshState()
        Dim state As WorkerState = EvaluateState()
        SetState(state)
    End Sub

    ''' <summary>
    ''' hasWorkItems is a constant True, so the comparisons reduce to this: any requested item gives
    ''' Working, otherwise Enabled gives Idle and disabled gives Stopped. A disabled worker whose
    ''' requested items are still running therefore stays Working until the last one releases its
    ''' slot.
    ''' </summary>
    Private Function EvaluateState() As WorkerState
        Dim hasWorkItems As Boolean = True
        If hasWorkItems = (RequestedWorkItems.Count() <> 0) Then
            'executing state is managed by executing items
            Return WorkerState.Working
        ElseIf hasWorkItems = Enabled Then
            Return WorkerState.Idle
        Else
            Return WorkerState.Stopped
        End If
    End Function

    ''' <summary>
    ''' Comparing and assigning under the lock prevents two concurrent refreshes from raising
    ''' StateChanged twice for one transition; handlers run while the lock is held.
    ''' </summary>
    Private Sub SetState(state As WorkerState)
        SyncLock ExecutionLock
            Dim oldValue As WorkerState = m_State
            If oldValue = state Then
                Return
            End If

            m_State = state
            OnStateChanged(New WorkerStateChangedEventArgs(Me, oldValue, state))
        End SyncLock
    End Sub

    Protected Overridable Sub OnStateChanged(e As WorkerStateChangedEventArgs)
        RaiseEvent StateChanged(Me, e)
    End Sub

#End Region

#Region "WorkItems"

    ''' <summary>
    ''' An item already in the list is ignored. ValidateWorkItemAddition runs before any change, so
    ''' an override that throws leaves this worker and the item's previous worker untouched. An item
    ''' owned by another worker is first removed there and then attached here. State changes only
    ''' through RequestWorkItemExecution, when the item takes the first slot.
    ''' </summary>
    Public Sub AddWorkItem(item As WorkItem)
        SyncLock ExecutionLock
            If IsDisposing OrElse IsDisposed Then
                Throw New ObjectDisposedException("Worker")
            End If

            If m_WorkItems.Contains(item) Then
                Return
            End If

            ValidateWorkItemAddition(item)

            If Not ReferenceEquals(item.Worker, Me) Then
                item.Worker?.RemoveWorkItem(item)
            End If

            m_WorkItems.Add(item)
            item.SetWorker(Me)
            SubscribeToWorkItem(item)
            OnWorkItemAdded(New WorkItemEventArgs(item))

            TryExecutingNextPendingItems()
            RefreshProgress()
        End SyncLock
    End Sub

    Protected Overridable Sub OnWorkItemAdded(e As WorkItemEventArgs)
        RaiseEvent WorkItemAdded(Me, e)
    End Sub

    ''' <summary>
    ''' Empty hook for subclasses; throwing here rejects the item.
    ''' </summary>
    Protected Overridable Sub ValidateWorkItemAddition(item As WorkItem)

    End Sub

    ''' <summary>
    ''' Called by RemoveWorkItem and by the item's Disposing handler; it returns False once the item
    ''' is gone, so running both paths is harmless. After detaching handlers and freeing any slot,
    ''' it lets the next pending item take that slot and refreshes State, for example to Idle when
    ''' the last requested item leaves.
    ''' </summary>
    Private Function ReleaseWorkItem(item As WorkItem) As Boolean
        SyncLock ExecutionLock
            If Not m_WorkItems.Remove(item) Then
                Return False
            End If

            UnsubscribeFromWorkItem(item)
            ReleaseWorkItemExecution(item)
            OnWorkItemRemoved(New WorkItemEventArgs(item))
            RefreshProgress()
            TryExecutingNextPendingItems()
            RefreshState()

            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' Clears the item's Worker reference before releasing it; the Disposing path calls
    ''' ReleaseWorkItem directly and leaves that reference set.
    ''' </summary>
    Public Function RemoveWorkItem(item As WorkItem) As Boolean
        SyncLock ExecutionLock
            If Not m_WorkItems.Contains(item) Then
                Return False
            End If

            item.SetWorker(Nothing)
            ReleaseWorkItem(item)

            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' Any exception from removal, including one thrown by a WorkItemRemoved handler, is swallowed
    ''' and reported as False.
    ''' </summary>
    Public Function TryRemoveWorkItem(item As WorkItem) As Boolean
        Try
            Return RemoveWorkItem(item)

        Catch ex As Exception
            Return False

        End Try
    End Function

    Protected Overridable Sub OnWorkItemRemoved(e As WorkItemEventArgs)
        RaiseEvent WorkItemRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' Iterates the snapshot from WorkItems, so Cancel handlers that remove items do not disturb
    ''' the loop; this method only asks items to cancel and removes none itself.
    ''' </summary>
    Public Sub CancelAll()
        SyncLock ExecutionLock
            For Each item As WorkItem In WorkItems
                item.Cancel()
            Next
        End SyncLock
    End Sub

#End Region

#Region "WorkItem item subscription"
    ''' <summary>
    ''' Every item gets state and disposing handlers, and only WorkItemWithProgress items also get a
    ''' progress handler. UnsubscribeFromWorkItem must mirror this exactly, or released items keep
    ''' raising events into this worker.
    ''' </summary>
    Protected Overridable Sub SubscribeToWorkItem(item As WorkItem)

        AddHandler item.StateChanged, AddressOf OnWorkItemStateChanged
        AddHandler item.Disposing, AddressOf OnWorkItemDisposing
        Dim progressItem As WorkItemWithProgress = TryCast(item, WorkItemWithProgress)
        If progressItem IsNot Nothing Then
            AddHandler progressItem.ProgressChanged, AddressOf OnWorkItemProgressChanged
        End If

    End Sub

    Protected Overridable Sub UnsubscribeFromWorkItem(item As WorkItem)

        RemoveHandler item.StateChanged, AddressOf OnWorkItemStateChanged
        RemoveHandler item.Disposing, AddressOf OnWorkItemDisposing
        Dim progressItem As WorkItemWithProgress = TryCast(item, WorkItemWithProgress)
        If progressItem IsNot Nothing Then
            RemoveHandler progressItem.ProgressChanged, AddressOf OnWorkItemProgressChanged
        End If

    End Sub

    ''' <summary>
    ''' Lets an item disposed elsewhere drop out of the worker and free its slot.
    ''' </summary>
    Private Sub OnWorkItemDisposing(sender As Object, e As EventArgs)
        ReleaseWorkItem(DirectCast(sender, WorkItem))
    End Sub

    ''' <summary>
    ''' Runs for every owned item, separately from the execution handler below, and takes no lock
    ''' itself; RefreshProgress locks inside. A Done item is disposed asynchronously with a
    ''' ten-second timeout, and if that raises Disposing, the handler above removes the item.
    ''' </summary>
    Private Sub OnWorkItemStateChanged(sender As Object, e As WorkItemStateChangedEventArgs)

        RefreshProgress()

        If e.NewValue = WorkItemState.Done Then
            e.WorkItem.DisposeAsync(TimeSpan.FromSeconds(10))
        End If

    End Sub

    Private Sub OnWorkItemProgressChanged(sender As Object, e As WorkItemProgressChangedEventArgs)
        RefreshProgress()
    End Sub

#End Region

#Region "WorkItem execution"

    ''' <summary>
    ''' True only for an item holding an execution slot while the worker is enabled; a disabled
    ''' worker returns False even for items already requested.
    ''' </summary>
    Public Overridable Function IsWorkItemReadyToExecute(item As WorkItem) As Boolean
        If RequestedWorkItems.Contains(item) = False Then
            Return False
        End If
        Return Enabled
    End Function

#Region "Execution request"

    Private Sub RequestWorkItemExecution(item As WorkItem)
        Dim isFirst As Boolean
        RequestWorkItemExecution(item, isFirst)
    End Sub

    ''' <summary>
    ''' Items not owned here, or already requested, are ignored. isFirst is True when the list was
    ''' empty, and only then is State refreshed to Working. The item is subscribed for completion
    ''' before RequestExecutionAsync, so a state change raised during that call is not missed.
    ''' </summary>
    Private Sub RequestWorkItemExecution(item As WorkItem, ByRef isFirst As Boolean)
        isFirst = False

        SyncLock ExecutionLock
            If m_WorkItems.Contains(item) = False OrElse m_RequestedWorkItems.Contains(item) Then
                Return
            End If

            isFirst = (m_RequestedWorkItems.Count = 0)
            m_RequestedWorkItems.Add(item)
            SubscribeToWorkItemExecution(item)
            If isFirst Then
                RefreshState()
            End If

            item.RequestExecutionAsync()
        End SyncLock
    End Sub

    Private Sub ReleaseWorkItemExecution(item As WorkItem)
        Dim wasLast As Boolean
        ReleaseWorkItemExecution(item, wasLast)
    End Sub

    ''' <summary>
    ''' Returns without change if the item held no slot. wasLast reports whether the list emptied;
    ''' the one-argument overload discards it, and its callers refresh State themselves.
    ''' </summary>
    Private Sub ReleaseWorkItemExecution(item As WorkItem, ByRef wasLast As Boolean)
        wasLast = False

        SyncLock ExecutionLock
            If m_RequestedWorkItems.Remove(item) = False Then
                Return
            End If

            wasLast = (m_RequestedWorkItems.Count = 0)
            UnsubscribeFromWorkItemExecution(item)
        End SyncLock
    End Sub

#End Region

#Region "Pending item handling"

    ''' <summary>
    ''' Does nothing while disabled. Free slots are capacity minus the requested count, and the For
    ''' bound is evaluated once, so it stays fixed as requests are added. Example: capacity 3 with 1
    ''' requested runs i from 0 to 1, making up to two requests and stopping early when no pending
    ''' item remains. If the requested count already reaches capacity, for example after capacity
    ''' was lowered, the bound is negative and nothing is requested.
    ''' </summary>
    Private Function TryExecutingNextPendingItems() As Integer
        SyncLock ExecutionLock
            If Enabled = False Then
                Return 0
            End If

            Dim requestedCount = 0
            For i = 0 To MultiTaskingCapacity - m_RequestedWorkItems.Count - 1
                Dim item = GetNextPendingWorkItem()
                If item Is Nothing Then
                    Exit For
                End If
                RequestWorkItemExecution(item)
                requestedCount += 1
            Next

            Return requestedCount
        End SyncLock
    End Function

    ''' <summary>
    ''' Picks the first item in insertion order whose State compares at or below Pending in the
    ''' enum's order and that holds no slot, or Nothing when none qualifies; overrides can change
    ''' which item runs next.
    ''' </summary>
    Protected Overridable Function GetNextPendingWorkItem() As WorkItem
        For Each item As WorkItem In WorkItems
            If item.State <= WorkItemState.Pending AndAlso m_RequestedWorkItems.Contains(item) = False Then
                Return item
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Workers subscriptions"

    Protected Overridable Sub SubscribeToWorkItemExecution(item As WorkItem)

        AddHandler item.StateChanged, AddressOf OnExecutingWorkItemStateChanged

    End Sub

    Protected Overridable Sub UnsubscribeFromWorkItemExecution(item As WorkItem)

        RemoveHandler item.StateChanged, AddressOf OnExecutingWorkItemStateChanged

    End Sub

#End Region

#Region "Worker event handlers"

    ''' <summary>
    ''' Executed or Done frees the slot, lets the next pending item start and refreshes State.
    ''' Releasing detaches this handler, so a later Done from the same item no longer arrives here.
    ''' </summary>
    Private Sub OnExecutingWorkItemStateChanged(sender As Object, e As WorkItemStateChangedEventArgs)
        If e.NewValue = WorkItemState.Executed OrElse e.NewValue = WorkItemState.Done Then
            SyncLock ExecutionLock
                ReleaseWorkItemExecution(e.WorkItem)
                TryExecutingNextPendingItems()
                RefreshState()
            End SyncLock
        End If
    End Sub

#End Region

#End Region

#Region "Worker item multi threading management"

#Region "Multitasking capacity"

    ''' <summary>
    ''' Assigning the current value returns before the range check, so it never throws, while values
    ''' below 1 throw. A higher capacity immediately requests more pending items. A lower one only
    ''' stops new requests until enough running items release their slots.
    ''' </summary>
    Private Sub SetMultiTaskingCapacity(capacity As Integer)
        SyncLock ExecutionLock
            Dim oldValue As Integer = m_MultiTaskingCapacity
            If oldValue = capacity Then
                Return
            End If

            If capacity < 1 Then
                Throw New ArgumentOutOfRangeException("capacity", "MultiTaskCapacity cannot be less then 1")
            End If

            m_MultiTaskingCapacity = capacity
            OnMultiTaskingCapacityChanged(New WorkerMultiTaskingCapacityChangedEventArgs(Me, oldValue, capacity))
            TryExecutingNextPendingItems()
        End SyncLock
    End Sub

    Protected Overridable Sub OnMultiTaskingCapacityChanged(e As WorkerMultiTaskingCapacityChangedEventArgs)
        RaiseEvent MultiTaskingCapacityChanged(Me, e)
    End Sub

#End Region

#Region "Worker progress"

    Private Sub RefreshProgress()
        Dim progress = EvaluateProgress()
        SetProgress(progress)
    End Sub

    ''' <summary>
    ''' Each item weighs 100. Items at Executed or later count in full, and others add their
    ''' progress Percentage if they have one, otherwise nothing. Example: three items, one Executed,
    ''' one at 50 and one without progress give 150 / 300 * 100 = 50. One of three done gives 33,
    ''' and no items gives 0 of 100.
    ''' </summary>
    Protected Overridable Function EvaluateProgress() As ProgressInfo
        Dim total As Double = 0
        Dim value As Double = 0
        For Each item As WorkItem In WorkItems
            total += 100
            If item.State >= WorkItemState.Executed Then
                value += 100
            Else
                Dim progressed = TryCast(item, WorkItemWithProgress)
                If Not progressed Is Nothing Then
                    Dim progress = progressed.Progress
                    If Not progress Is Nothing Then
                        value += progress.Percentage
                    End If
                End If
            End If
        Next
        Dim maximum As Integer = 100
        Dim percentage As Integer = 0
        If Not total = 0 Then
            percentage = CInt((value / total) * 100)
        End If
        Return New ProgressInfo(percentage, maximum)
    End Function

    ''' <summary>
    ''' ProgressInfo.AreEqual filters out repeated refreshes from item events, so ProgressChanged is
    ''' raised only on an actual change, carrying both the old and the new value.
    ''' </summary>
    Private Sub SetProgress(progress As ProgressInfo)
        SyncLock ExecutionLock
            Dim oldValue As ProgressInfo = m_Progress
            If ProgressInfo.AreEqual(progress, oldValue) Then
                Return
            End If

            m_Progress = progress
            OnProgressChanged(New WorkerProgressChangedEventArgs(Me, oldValue, progress))
        End SyncLock
    End Sub

    Protected Overridable Sub OnProgressChanged(e As WorkerProgressChangedEventArgs)
        RaiseEvent ProgressChanged(Me, e)
    End Sub

#End Region

#End Region

End Class
End Namespace
