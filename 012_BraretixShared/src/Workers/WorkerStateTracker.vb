' Turns a worker reaching a given state into a Task(Of Boolean) that completes True when that
' state is observed and False when the caller's token cancels first. WaitForStateAsync is the only
' way to create one. The tracker subscribes to the worker's StateChanged through its WithEvents
' field and checks the current state at once. It disposes itself when its task completes, which
' unhooks the worker, and any token registration is released at the same point.
Imports System.Threading
Imports System.Threading.Tasks

Namespace Workers
Public Class WorkerStateTracker
    Implements IDisposable

    Private Sub New(worker As Worker, trackedState As WorkerState)
        Me._TrackedState = trackedState
        Me.m_Worker = worker
        ' The field assignment above hooks StateChanged before the current state is checked, so a
        ' worker already in the tracked state completes the task immediately.
        Me.EvaluateState(Me.Worker.State)
    End Sub

    ' Lock -------------------------------------------------------------------------------------------------------------------------------------------------------
    Private ReadOnly Property Lock As New Object
    Private ReadOnly Property Worker As Worker
        Get
            Return Me.m_Worker
        End Get
    End Property
    Private WithEvents m_Worker As Worker
    ' -------------------------------------------------------------------------------------------------------------------------------------------------------------


    Private ReadOnly Property TrackedState As WorkerState
    Private ReadOnly Property Task As Task(Of Boolean)
        Get
            Return Me.m_TaskCompletionSource.Task
        End Get
    End Property

    ' Event handling ----------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub OnWorkerStateChanged(sender As Object, e As WorkerStateChangedEventArgs) Handles m_Worker.StateChanged
        Me.EvaluateState(e.NewValue)
    End Sub
    ' -------------------------------------------------------------------------------------------------------------------------------------------------------------

    ' Evaluate state -------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub EvaluateState(state As WorkerState)
        If (state = Me.TrackedState) Then
            Me.SetResult(True)
        End If
    End Sub

    Private Sub SetResult(result As Boolean)
        SyncLock Me.Lock
            ' Only the first result counts; a cancel arriving after the state was reached leaves
            ' the result True.
            If (m_IsResultSet) Then Return

            Me.m_TaskCompletionSource.SetResult(result)
            Me.m_IsResultSet = True
        End SyncLock
    End Sub
    Private Sub Cancel()
        Me.SetResult(False)
    End Sub
    Private m_IsResultSet As Boolean
    ' -------------------------------------------------------------------------------------------------------------------------------------------------------------


    ' Dispose ------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Dispose() Implements IDisposable.Dispose
        SyncLock Me.Lock
            If (Me.m_IsDisposed) Then Return

            Me.m_IsDisposed = True
            ' Also completes a task that is still pending with False.
            Me.Cancel()
            ' Clearing the WithEvents field removes the StateChanged handler.
            Me.m_Worker = Nothing
        End SyncLock
    End Sub
    Private ReadOnly Property IsDisposed As Object
        Get
            Return Me.m_IsDisposed
        End Get
    End Property
    Private m_IsDisposed As Boolean
    ' -------------------------------------------------------------------------------------------------------------------------------------------------------------

    Public Shared Function WaitForStateAsync(worker As Worker, state As WorkerState, cancellationToken As CancellationToken) As Task(Of Boolean)
        Dim tracker As New WorkerStateTracker(worker, state)
        tracker.Task.ContinueWith(Sub() tracker.Dispose())

        ' The default token can never cancel, so no registration is made for it.
        If (cancellationToken <> CancellationToken.None) Then
            Dim registration As CancellationTokenRegistration = cancellationToken.Register(Sub() tracker.Cancel())
            tracker.Task.ContinueWith(Sub() registration.Dispose())
        End If
        Return tracker.Task
    End Function

    Private ReadOnly m_TaskCompletionSource As New TaskCompletionSource(Of Boolean)
End Class
End Namespace
