' Base class for a unit of work that is attached to a worker, run at most once on the thread pool,
' and tracked through a fixed sequence of states. SetWorker attaches the item (Pending),
' RequestExecutionAsync starts a single task (Requested), and Execute waits for readiness, runs
' the subclass's InternalExecute and ends in Done. Two locks divide the shared state: the item
' itself guards worker, task, cancellation and disposal, while the timestamp dictionary guards
' state, timestamps, status message and error. Changes are reported through events raised while
' the matching lock is held, so handlers run inside that lock.
Imports System.Collections.ObjectModel
Imports System.Threading
Imports System.Threading.Tasks

Namespace Workers
Public MustInherit Class WorkItem : Implements IDisposable
    ' Constructor ------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub

    ' Worker ===================================================================================================================================================
    Public ReadOnly Property ExecutionLock As Object
        Get
            ' Returning the instance means any outside code that locks on the item contends with
            ' SetWorker, RequestExecutionAsync, Cancel and Dispose.
            Return Me
        End Get
    End Property
    Public ReadOnly Property Worker As Worker
        Get
            Return Me.m_Worker
        End Get
    End Property
    Private m_Worker As Worker

    ' State ----------------------------------------------------------------------------------------------------------------------
    Public ReadOnly Property StateLock As Object
        Get
            ' The timestamp dictionary doubles as the state lock, so it is never handed out
            ' directly; StateTimeStamps returns a copy instead.
            Return Me.m_StateTimeStamps
        End Get
    End Property
    Public ReadOnly Property State As WorkItemState
        Get
            Return Me.m_State
        End Get
    End Property
    Private m_State As WorkItemState = WorkItemState.New
    Public ReadOnly Property StateTimeStamps As ReadOnlyDictionary(Of WorkItemState, DateTime)
        Get
            SyncLock Me.StateLock
                ' Copies under the state lock so callers get a snapshot that later SetState calls
                ' do not change; after a normal run it holds New, Pending, Requested, Executing,
                ' Executed and Done.
                Return New ReadOnlyDictionary(Of WorkItemState, DateTime)(New Dictionary(Of WorkItemState, DateTime)(m_StateTimeStamps))
            End SyncLock
        End Get
    End Property
    ''' <summary>
    ''' Seeded with the construction time for New, since m_State starts at New without going through
    ''' SetState.
    ''' </summary>
    Private m_StateTimeStamps As New Dictionary(Of WorkItemState, DateTime) From {{WorkItemState.New, DateTime.Now}}

    Public ReadOnly Property IsDisposing As Boolean
        Get
            Return Me.m_IsDisposing
        End Get
    End Property
    Private m_IsDisposing As Boolean
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.m_IsDisposed
        End Get
    End Property
    Private m_IsDisposed As Boolean

    Public ReadOnly Property CancellationToken As CancellationToken
        Get
            Return Me.m_CancellationToken
        End Get
    End Property
    Private m_CancellationTokenSource As New CancellationTokenSource
    ''' <summary>
    ''' The token is cached so CancellationToken stays readable after DisposeCancellationTokenSource
    ''' clears the source.
    ''' </summary>
    Private m_CancellationToken As CancellationToken = Me.m_CancellationTokenSource.Token

    Public ReadOnly Property Task As Task
        Get
            Return Me.m_Task
        End Get
    End Property
    ''' <summary>
    ''' Set once by RequestExecutionAsync; once it is non-null, the worker can no longer be
    ''' detached.
    ''' </summary>
    Private m_Task As Task
    Public ReadOnly Property [Error] As Exception
        Get
            Return Me.m_Error
        End Get
    End Property
    ''' <summary>
    ''' Holds only the first exception; SetError ignores later ones.
    ''' </summary>
    Private m_Error As Exception
    ' ------------------------------------------------------------------------------------------------------------------------

    ' Status ----------------------------------------------------------------------------------------------------------------------
    Public Property StatusMessage As String
        Get
            Return Me.m_StatusMessage
        End Get
        Set(value As String)
            Me.SetStatusMessage(value)
        End Set
    End Property
    Private m_StatusMessage As String
    ' ------------------------------------------------------------------------------------------------------------------------

    Public Overridable ReadOnly Property Succeeded As Boolean
        Get
            ' The Executed timestamp check separates a finished run from an item that reached Done
            ' without InternalExecute completing, such as one canceled before it was ever
            ' requested.
            Return (Me.State = WorkItemState.Done) AndAlso (Me.Error Is Nothing) AndAlso (Me.StateTimeStamps.ContainsKey(WorkItemState.Executed))
        End Get
    End Property
    Public Overridable ReadOnly Property Canceled As Boolean
        Get
            ' True both for the error Cancel records before a task exists and for cancellation
            ' thrown by the waits during execution, since TaskCanceledException derives from
            ' OperationCanceledException.
            Return TypeOf (Me.Error) Is OperationCanceledException
        End Get
    End Property
    ' ==========================================================================================================================================================

    ' Events ==================================================================================================================================================
    Public Event WorkerChanged(sender As Object, e As WorkItemWorkerChangedEventArgs)
    Public Event StateChanged(sender As Object, e As WorkItemStateChangedEventArgs)
    Public Event StatusMessageChanged(sender As Object, e As WorkItemStatusMessageChangedEventArgs)
    Public Event ExecutionError(sender As Object, e As WorkItemEventArgs)

    Public Event Disposing(sender As Object, e As EventArgs)
    Public Event Disposed(sender As Object, e As EventArgs)
    ' ==========================================================================================================================================================

    ' Dispose ==================================================================================================================================================
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose does nothing on a second call and is only allowed in New or Done; a Pending,
        ' Requested, Executing or Executed item throws InvalidOperationException.
        SyncLock Me.ExecutionLock
            If (Me.IsDisposed OrElse Me.IsDisposing) Then
                Return
            End If

            If (Me.State <> WorkItemState.New) AndAlso (Me.State <> WorkItemState.Done) Then Throw New InvalidOperationException("Cannot dispose a pending or currently executing work item")

            Try
                ' The Finally block below still sets IsDisposed and raises Disposed if a Disposing
                ' handler throws; IsDisposing stays True afterwards.
                Me.m_IsDisposing = True
                Me.OnDisposing()
                Me.DisposeCancellationTokenSource()
            Finally
                Me.m_IsDisposed = True
                Me.OnDisposed()
            End Try
        End SyncLock
    End Sub

    Private Sub DisposeCancellationTokenSource()
        SyncLock Me.ExecutionLock
            If (Me.m_CancellationTokenSource IsNot Nothing) Then
                Me.m_CancellationTokenSource.Dispose()
                ' Clearing the field makes later Cancel calls return early.
                Me.m_CancellationTokenSource = Nothing
            End If
        End SyncLock
    End Sub

    Public Function DisposeAsync(delay As TimeSpan) As Task
        ' The delay runs on the thread pool, and any exception from Dispose, such as one for an
        ' item still executing, faults the returned task instead of reaching the caller.
        Return Task.Run(
            Async Function() As Task
                Await Task.Delay(delay)
                Me.Dispose()
            End Function)
    End Function

    Protected Overridable Sub OnDisposing()
        RaiseEvent Disposing(Me, EventArgs.Empty)
    End Sub
    Protected Overridable Sub OnDisposed()
        RaiseEvent Disposed(Me, EventArgs.Empty)
    End Sub
    ' ==========================================================================================================================================================

    ' Worker ==================================================================================================================================================
    Public Sub SetWorker(worker As Worker)
        ' Attaching the same worker again or detaching when none is attached does nothing; a
        ' different worker can only be attached after detaching, and detaching is refused once a
        ' task exists. Attaching moves the state to Pending, detaching back to New.
        SyncLock Me.ExecutionLock
            If (Me.IsDisposing OrElse Me.IsDisposed) Then Throw New ObjectDisposedException(Me.GetType().Name)

            Dim oldWorker As Worker = Me.Worker
            Dim state As WorkItemState

            If (worker Is Nothing) Then
                If (oldWorker Is Nothing) Then Return
                If (Me.m_Task IsNot Nothing) Then Throw New InvalidOperationException("Cannot remove reference from worker once work execution has been requested")

                state = WorkItemState.New
            Else
                If (oldWorker Is worker) Then Return
                If (oldWorker IsNot Nothing) Then Throw New InvalidOperationException("The previous worker reference must be removed before setting a new one")

                state = WorkItemState.Pending
            End If

            ' The old worker is told first, then the field, WorkerChanged and state are updated,
            ' and the new worker is told last, so it receives an item that already references it
            ' and is Pending.
            If (oldWorker IsNot Nothing) Then oldWorker.RemoveWorkItem(Me)

            Me.m_Worker = worker
            Me.OnWorkerChanged(New WorkItemWorkerChangedEventArgs(Me, oldWorker, worker))
            Me.SetState(state)

            If (worker IsNot Nothing) Then worker.AddWorkItem(Me)
        End SyncLock
    End Sub
    Protected Overridable Sub OnWorkerChanged(e As WorkItemWorkerChangedEventArgs)
        RaiseEvent WorkerChanged(Me, e)
    End Sub
    ' ==========================================================================================================================================================

    ' Work execution ==========================================================================================================================================
    Protected Overridable Sub WaitBeforeExecution()
        ' Overridable hook called by Execute; with an infinite timeout the wait can only return
        ' True or throw on cancellation.
        Me.WaitBeforeExecution(Timeout.InfiniteTimeSpan)
    End Sub
    Protected Function WaitBeforeExecution(waitTimeout As TimeSpan) As Boolean
        Me.CancellationToken.ThrowIfCancellationRequested()

        Dim stopWatch As Stopwatch = Nothing
        If (waitTimeout <> Timeout.InfiniteTimeSpan) Then
            stopWatch = New Stopwatch
            stopWatch.Start()
        End If
        ' Polls every 100 ms; with a 250 ms timeout and an item that never becomes ready, checks
        ' fall near 0, 100, 200 and 300 ms and the last returns False.
        Do Until Me.IsReadyToExecute()
            If (stopWatch IsNot Nothing) AndAlso (stopWatch.Elapsed > waitTimeout) Then
                Return False
            End If

            ' Passing the token makes a cancel end the delay early by throwing, which Execute
            ' records as the item's error.
            Task.Delay(100, Me.CancellationToken).GetAwaiter().GetResult()
        Loop

        ' Checked again because readiness can be reached in the same poll in which a cancel
        ' arrives.
        Me.CancellationToken.ThrowIfCancellationRequested()
        Return True
    End Function
    Protected Overridable Function IsReadyToExecute() As Boolean
        Return Me.Worker?.IsWorkItemReadyToExecute(Me)
    End Function

    Public Function RequestExecutionAsync() As Task
        SyncLock Me.ExecutionLock
            If (Me.IsDisposing OrElse Me.IsDisposed) Then Throw New ObjectDisposedException(Me.GetType().Name)
            ' Repeated calls return the same task, so each item executes at most once.
            If (Me.m_Task IsNot Nothing) Then Return Me.m_Task
            If (Me.Worker Is Nothing) Then Throw New InvalidOperationException("A work item must be associated with a worker to be executed.")

            ' The state moves to Requested before the task starts, so Execute's own transitions
            ' always come after it.
            Me.SetState(WorkItemState.Requested)

            Me.m_Task = Task.Run(Sub()
                                     Me.Execute()
                                 End Sub)

            Return Me.m_Task
        End SyncLock
    End Function
    ''' <summary>
    ''' Runs on the pool thread: Executing and Executed bracket InternalExecute, any exception is
    ''' stored as the error and rethrown so the task faults, and Finally always ends in Done, which
    ''' WaitForCompletion watches for.
    ''' </summary>
    Private Sub Execute()
        Try
            Me.WaitBeforeExecution()

            Me.SetState(WorkItemState.Executing)
            Me.InternalExecute()
            Me.SetState(WorkItemState.Executed)
        Catch ex As Exception
            Me.SetError(ex)
            Throw
        Finally
            Me.SetState(WorkItemState.Done)
        End Try
    End Sub
    ''' <summary>
    ''' A Cancel during this call only takes effect if the implementation observes
    ''' CancellationToken.
    ''' </summary>
    Protected MustOverride Sub InternalExecute()

    Public Sub Cancel()
        SyncLock Me.ExecutionLock
            ' Returns early once disposed or finished; only the first call that gets past these
            ' checks cancels the source.
            If (Me.m_CancellationTokenSource Is Nothing) Then Return
            If (Me.State = WorkItemState.Done) Then Return

            Dim setStateToDone As Boolean = False

            If (Not Me.m_CancellationTokenSource.IsCancellationRequested) Then
                Me.m_CancellationTokenSource.Cancel()
                ' Without a task no Execute will reach its Finally, so Cancel records the
                ' cancellation and moves to Done itself; with a task, the running Execute reaches
                ' Done on its own.
                setStateToDone = (Me.m_Task Is Nothing)
            End If

            If (setStateToDone) Then
                Me.SetError(New OperationCanceledException(Me.m_CancellationToken))
                Me.SetState(WorkItemState.Done)
            End If
        End SyncLock
    End Sub
    Public Sub WaitForCompletion()
        Me.WaitForCompletion(CancellationToken.None)
    End Sub
    Public Sub WaitForCompletion(cancellationToken As CancellationToken)
        ' Polls the state every 100 ms; canceling the token makes Wait throw an AggregateException
        ' that wraps the cancellation.
        Do While (Me.State <> WorkItemState.Done)
            Task.Delay(100, cancellationToken).Wait()
        Loop
    End Sub
    Public Function WaitForCompletionAsync() As Task
        ' Nothing becomes the default token through GetValueOrDefault, and that token never
        ' cancels.
        Return Me.WaitForCompletionAsync(Nothing)
    End Function
    Public Function WaitForCompletionAsync(cancellationToken As CancellationToken?) As Task
        Return Task.Run(Sub()
                            Me.WaitForCompletion(cancellationToken.GetValueOrDefault())
                        End Sub)
    End Function

    Private Sub SetState([state] As WorkItemState)
        SyncLock Me.StateLock
            Dim oldValue As WorkItemState = Me.State
            ' Setting the current state again neither updates its timestamp nor raises
            ' StateChanged.
            If (oldValue = state) Then Return

            Me.m_State = [state]
            ' A state entered again later, such as New after detaching, overwrites its earlier
            ' timestamp.
            Me.m_StateTimeStamps(state) = DateTime.Now
            Me.OnStateChanged(New WorkItemStateChangedEventArgs(Me, oldValue, state))
        End SyncLock
    End Sub
    Protected Overridable Sub OnStateChanged(e As WorkItemStateChangedEventArgs)
        RaiseEvent StateChanged(Me, e)
    End Sub

    Private Sub SetStatusMessage(message As String)
        SyncLock Me.StateLock
            Dim oldValue As String = Me.StatusMessage
            ' String.Equals treats two Nothing values as equal, so setting Nothing again raises no
            ' event.
            If (String.Equals(oldValue, message)) Then Return

            Me.m_StatusMessage = message
            Me.OnStatusMessageChanged(New WorkItemStatusMessageChangedEventArgs(Me, oldValue, message))
        End SyncLock
    End Sub
    Protected Overridable Sub OnStatusMessageChanged(e As WorkItemStatusMessageChangedEventArgs)
        RaiseEvent StatusMessageChanged(Me, e)
    End Sub

    Private Sub SetError(err As Exception)
        SyncLock Me.StateLock
            ' The first error wins: a cancellation recorded by Cancel is not replaced by a later
            ' exception.
            If (Me.Error IsNot Nothing) Then Return

            Me.m_Error = err
            Me.OnExecutionError(New WorkItemEventArgs(Me))
        End SyncLock
    End Sub
    Protected Overridable Sub OnExecutionError(e As WorkItemEventArgs)
        RaiseEvent ExecutionError(Me, e)
    End Sub
    ' ==========================================================================================================================================================

End Class
End Namespace
