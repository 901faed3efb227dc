Imports System.Collections.ObjectModel
Imports System.Threading
Imports Braretix.Shared.Collections

''' <summary>
''' Manages background multitasking jobs.
''' </summary>
Public Class TaskManager
    Implements IDisposable

    ''' <summary>
    ''' Stopped is the initial state and the only one from which Start creates a new task
    ''' thread; Paused keeps the thread alive but blocked.
    ''' </summary>
    Private Enum TaskManagerState
        Stopped
        Paused
        Running
    End Enum

    ''' <summary>
    ''' Reassigned in the constructor; the Handles bindings follow the new instance, and the
    ''' read-only view wraps that same instance.
    ''' </summary>
    Private WithEvents m_Tasks As New PowerList(Of Task)
    Private m_ReadOnlyTasks As ReadOnlyCollection(Of Task)
    Private m_TaskThread As Thread
    Private m_TaskManagerState As TaskManagerState = TaskManagerState.Stopped
    Private m_LockEvent As ManualResetEvent
    Private m_Project As Project
    Private m_Platform As Platforms.Platform
    ''' <summary>
    ''' Releases for tasks held back while the configuration is not live: one task or all of
    ''' them. ResumeHoldBackState clears both.
    ''' </summary>
    Private m_ProcessAllHeldBackTasks As Boolean
    Private m_ProcessOneHeldBackTask As Boolean
    Private m_IsProcessingTasks As Boolean
    Private m_LockTrackingTask As Boolean = False   ' If we lock the tracking, source site must update everything from the devices (Project Initialization X network tab on platform treeview)

    ''' <summary>
    ''' Represents the method that handles the <see cref="TaskAdded">TaskAdded</see> event of a <see cref="TaskManager">TaskManager</see>.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="e">Event data that holds information about the operation.</param>
    Public Delegate Sub TaskAddedEventHandler(ByVal sender As Object, ByVal e As TaskEventArgs)

    ''' <summary>
    ''' Represents the method that handles the <see cref="TaskAdding">TaskAdding</see> event of a <see cref="TaskManager">TaskManager</see>.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="e">Event data that holds information about the operation.</param>
    Public Delegate Sub TaskAddingEventHandler(ByVal sender As Object, ByVal e As TaskAddingEventArgs)

    ''' <summary>
    ''' Represents the method that handles the <see cref="TaskRemoved">TaskRemoved</see> event of a <see cref="TaskManager">TaskManager</see>.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="e">Event data that holds information about the operation.</param>
    Public Delegate Sub TaskRemovedEventHandler(ByVal sender As Object, ByVal e As TaskEventArgs)

    ''' <summary>
    ''' Represents the method that handles the <see cref="TaskStateChanged">TaskStateChanged</see> event of a <see cref="TaskManager">TaskManager</see>.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="e">Event data that holds information about the operation.</param>
    Public Delegate Sub TaskStateChangedEventHandler(ByVal sender As Object, ByVal e As TaskEventArgs)

    ''' <summary>
    ''' Represents the method that handles the <see cref="ProcessingStateChanged">ProcessingStateChanged</see> event of a <see cref="TaskManager">TaskManager</see>.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="e">Event data that holds information about the operation.</param>
    Public Delegate Sub ProcessingStateChangedEventHandler(ByVal sender As Object, ByVal e As TaskManagerProcessingStateEventArgs)


    ''' <summary>
    ''' Gets the collection of tasks that are currently managed by the task manager.
    ''' </summary>
    ''' <value>The collection of managed tasks.</value>
    ''' <returns> The collection of managed tasks as a ReadOnlyCollection(Of <see cref="Task"/>) object.</returns>
    Public ReadOnly Property Tasks() As ReadOnlyCollection(Of Task)
        Get
            Return m_ReadOnlyTasks
        End Get
    End Property

    ''' <summary>
    ''' Gets a value telling if this task manager is currently processing tasks.
    ''' </summary>
    ''' <value>The task manager task processing state.</value>
    ''' <returns>True when this task manager is processing tasks; False otherwise.</returns>
    Public ReadOnly Property IsProcessingTasks() As Boolean
        Get
            Return m_IsProcessingTasks
        End Get
    End Property

    ''' <summary>
    '''  Gets or sets a value indicating if the tasks will no longer be processed.
    ''' </summary>
    ''' <value>A Boolean value indicating if we want to lock the task processing.</value>
    ''' <returns>True to lock the tracking; False to be able to process the tasks.</returns>
    Public Property LockTrackingTask() As Boolean
        Get
            Return m_LockTrackingTask
        End Get
        Set(ByVal value As Boolean)
            m_LockTrackingTask = value

            ' Setting True empties the queue, and AddTask ignores new tasks until it is set
            ' False again; setting False restores nothing.
            If value = True Then
                SyncLock m_Tasks
                    m_Tasks.FastClear()               ' If current tasks are blocked because device is not accessible become they will work because of lock tracking
                End SyncLock
            End If
        End Set
    End Property

    ''' <summary>
    ''' Occurs when a new task is added to the task manager.
    ''' </summary>
    Public Event TaskAdded As TaskAddedEventHandler

    ''' <summary>
    ''' Occurs when a new task is being added to the task manager.
    ''' </summary>
    ''' <remarks>This event is raised before the tasks have been added
    ''' to the task manager. Then the event is raised, the handler may cancel
    ''' the task addition.</remarks>
    Public Event TaskAdding As TaskAddingEventHandler

    ''' <summary>
    ''' Occurs when a task is removed from the task manager.
    ''' </summary>
    Public Event TaskRemoved As TaskRemovedEventHandler

    ''' <summary>
    ''' Occurs when a task's state changed.
    ''' </summary>
    Public Event TaskStateChanged As TaskStateChangedEventHandler

    ''' <summary>
    ''' Occurs when the tasks' processing state of this <see cref="TaskManager">task manager</see> changes.
    ''' </summary>
    Public Event ProcessingStateChanged As ProcessingStateChangedEventHandler

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TaskManager">TaskManager</see> class.
    ''' </summary>
    ''' <param name="project">The project of the task manager.</param>
    Public Sub New(ByVal project As Project)
        m_Project = project
        m_Tasks = New PowerList(Of Task)
        ' Callers get a view of the live list, not a copy, so it changes as tasks are added
        ' and removed.
        m_ReadOnlyTasks = New ReadOnlyCollection(Of Task)(m_Tasks)
        m_ProcessAllHeldBackTasks = False
        m_ProcessOneHeldBackTask = False
        m_IsProcessingTasks = False

        ' m_Platform stays Nothing until this event fires, and with no platform every task is
        ' held back.
        AddHandler project.DevicePlatformChanged, AddressOf OnDevicePlatformChanged
    End Sub

    ''' <summary>
    ''' Disposes resources used by the task manager.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Detaches from the current platform so its connection changes no longer reach this
        ' manager.
        If m_Platform IsNot Nothing Then
            RemoveHandler m_Platform.DeviceConnectionStateChanged, AddressOf OnDeviceConnectionStateChanged
        End If
        RemoveHandler m_Project.DevicePlatformChanged, AddressOf OnDevicePlatformChanged
        [Stop]()
    End Sub

    ''' <summary>
    ''' Starts processing of task in the follow-up to a call to <see cref="Pause">Pause</see>
    ''' or <see cref="Stop">Stop</see>.
    ''' </summary>
    Public Sub Start()
        If m_TaskManagerState <> TaskManagerState.Running Then
            ' Create a lock event object and the task thread when the task manager is stopped.
            '
            If m_TaskManagerState = TaskManagerState.Stopped Then
                m_LockEvent = New ManualResetEvent(False)
                m_TaskThread = New Thread(AddressOf OnRunTaskThread)

                ' A background thread does not keep the process alive when the application
                ' exits.
                m_TaskThread.IsBackground = True

                ' Mark the task manager state as being running before starting the task thread.
                '
                m_TaskManagerState = TaskManagerState.Running

                ' Must come after the state change: the thread loop exits at once if it sees
                ' Stopped.
                m_TaskThread.Start()
            Else
                ' Mark the task manager as running when the task manager is resuming its activity.
                '
                m_TaskManagerState = TaskManagerState.Running
            End If

            ' Unlock the tasks to be executed if there are such tasks left from the previous activity before pausing.
            '
            If IsRunnableTaskPending() Then
                ' IsRunnableTaskPending returns False unless the state is already Running,
                ' hence its place after the state change.
                m_LockEvent.Set()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pauses processing of tasks.
    ''' </summary>
    Public Sub Pause()
        ' A task already executing is not interrupted; the thread blocks at its next wait, and
        ' GetFirstRunnableTask returns Nothing meanwhile.
        If m_TaskManagerState = TaskManagerState.Running Then
            ' Set the state of the task manager as being "Paused" to indicate
            ' that we are pausing execution of pending tasks.
            '
            m_TaskManagerState = TaskManagerState.Paused

            ' Set the synchronization event to "Non-signaled" state so that
            ' task execution thread will wait for the event to become signaled.
            '
            m_LockEvent.Reset()
        End If
    End Sub

    ''' <summary>
    ''' Stops processing of tasks, cancels any pending task and releases resources.
    ''' </summary>
    Public Sub [Stop]()
        If m_TaskManagerState <> TaskManagerState.Stopped Then
            ' Signal the task manager as being "Stopped" to the task execution thread.
            ' The thread will detect this state when the lock event will become set.
            '
            m_TaskManagerState = TaskManagerState.Stopped

            ' Clear the task list.
            SyncLock m_Tasks
                m_Tasks.Clear()
            End SyncLock

            ' Unlock the task execution thread so that it can detect that the task manager
            ' state has changed.
            '
            m_LockEvent.Set()
            ' The task thread closes its event when it exits; a later Start creates a new
            ' event and a new thread.
        End If
    End Sub

    ''' <summary>
    ''' Runs the synchronization thread that executes pending tasks.
    ''' </summary>
    Private Sub OnRunTaskThread()
        ' Also loops while Paused, so a paused thread stays blocked in WaitOne and resumes
        ' without being recreated.
        Dim LockEvent As ManualResetEvent = m_LockEvent
        While Thread.CurrentThread Is m_TaskThread AndAlso (m_TaskManagerState = TaskManagerState.Running Or m_TaskManagerState = TaskManagerState.Paused)
            ' Wait for a lock event to become signaled, which indicates that there
            ' might be a job available for execution.
            '
            LockEvent.WaitOne()

            ' Exit the thread if the "Stop" method has been called.
            '
            If m_TaskManagerState = TaskManagerState.Stopped OrElse Thread.CurrentThread IsNot m_TaskThread Then
                Exit While
            End If

            ' Try to find a runnable task.
            Dim Task As Task = Nothing
            ' When held back, Task stays Nothing and the else branch resets the event; the
            ' thread then sleeps until something sets it again, such as AddTask, a release
            ' call or a connection change.
            If Not GetHoldBackState() Then
                Task = GetFirstRunnableTask()
            End If

            If Task IsNot Nothing Then
                ChangeProcessingState(True)

                ' Runs outside any lock on m_Tasks, so tasks can be added or cancelled
                ' meanwhile; the event stays set, so the loop goes straight to the next task.
                ExecuteTask(Task)

                ' Clears only the one-task release, so after ProcessNextHeldBackTask exactly
                ' one held task runs.
                ResumeHoldBackState(False)
            Else
                ' If no task is available, reset the lock event and resume
                ' thread execution.
                SyncLock m_Tasks
                    If GetHoldBackState() OrElse GetFirstRunnableTask() Is Nothing Then
                        LockEvent.Reset()

                        ' The all-tasks release ends once nothing runnable is left. Example: with
                        ' three waiting tasks, ProcessAllHeldBackTasks runs all three, then the flag
                        ' is cleared and a fourth task added later is held back again.
                        ResumeHoldBackState(True)
                    End If
                End SyncLock
                ChangeProcessingState(False)
            End If
        End While
        LockEvent.Close()
    End Sub

    ''' <summary>
    ''' Updates and returns the hold back state of this <see cref="TaskManager">task manager</see> depending
    ''' on the current properties of the device platform and this task manager.
    ''' </summary>
    ''' <returns>True if tasks should be held back; False otherwise.</returns>
    Private Function GetHoldBackState() As Boolean
        Dim HoldBack As Boolean = True

        ' Without a platform every task is held back, whatever the release flags say.
        If m_Platform IsNot Nothing Then
            ' In live configuration tasks run without any release.
            If m_Platform.LiveConfiguration Then
                HoldBack = False
            Else
                If m_ProcessAllHeldBackTasks OrElse m_ProcessOneHeldBackTask Then
                    HoldBack = False
                End If
            End If
        End If

        Return HoldBack
    End Function

    ''' <summary>
    ''' Resumes the hold back state of this <see cref="TaskManager">task manager</see> after the current task has completed.
    ''' </summary>
    ''' <param name="resumeAll">True so resume the hold back state of all tasks, False to resume only the hold back state of one task.</param>
    Private Sub ResumeHoldBackState(ByVal resumeAll As Boolean)
        ' With live configuration or no platform the flags are left untouched, so a release
        ' given before a platform exists stays pending.
        If m_Platform IsNot Nothing Then
            If Not m_Platform.LiveConfiguration Then
                m_ProcessOneHeldBackTask = False

                If resumeAll Then
                    m_ProcessAllHeldBackTasks = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Notifies that the processing state of tasks of this <see cref="TaskManager">task manager</see> changed.
    ''' </summary>
    ''' <param name="isProcessingTasks">The new processing state of tasks.</param>
    Private Sub ChangeProcessingState(ByVal isProcessingTasks As Boolean)
        ' Raise the ProcessingStateChanged event only if the new processing state is different.
        If isProcessingTasks <> m_IsProcessingTasks Then
            m_IsProcessingTasks = isProcessingTasks

            ' Raised on the task thread, so handlers run there rather than on the caller's
            ' thread.
            RaiseEvent ProcessingStateChanged(Me, New TaskManagerProcessingStateEventArgs(isProcessingTasks))
        End If
    End Sub

    ''' <summary>
    ''' Adds a new task to this <see cref="TaskManager">task manager</see>.
    ''' </summary>
    ''' <param name="task">The new <see cref="Task">task</see> to be added to this task manager.</param>
    Public Sub AddTask(ByVal task As Task)
        ' When the task tracking is locked, tasks are not added to the task manager.
        '
        If Not LockTrackingTask Then
            ' Allow other objects to cancel the addition of "task"
            Dim Args As New TaskAddingEventArgs(task)

            ' Raising the event while "m_Tasks" is locked can cause a deadlock
            ' In the case of GV9000, removal of all of the tasks" in the task manager should not interfere with the current file being updated!
            RaiseEvent TaskAdding(Me, Args)
            ' A listener can veto the task; a vetoed task is not added and gets no manager.
            If Not Args.Canceled Then
                SyncLock m_Tasks
                    ' Remove any task that would be replaced by "task".
                    For I As Integer = m_Tasks.Count - 1 To 0 Step -1
                        ' Walks backwards so RemoveAt does not shift entries not yet tested.
                        If m_Tasks(I).CanBeReplacedBy(task) Then
                            m_Tasks.RemoveAt(I)
                        End If
                    Next

                    ' Set the task manager with the one of the current instance.
                    '
                    task.SetTaskManager(Me)

                    ' Add the task to the task list of this task manager.
                    '
                    m_Tasks.Add(task)
                    ' While Paused the event is left alone; Start sets it later if a runnable
                    ' task is pending.
                    If m_TaskManagerState = TaskManagerState.Running Then
                        ' When the task manager is running, unlock the task thread so that it
                        ' can be executed very soon.
                        '
                        m_LockEvent.Set()
                    End If
                End SyncLock
            End If
        End If
    End Sub

    ''' <summary>
    ''' Execute the given task.
    ''' </summary>
    ''' <param name="task">The task to be executed.</param>
    Private Sub ExecuteTask(ByVal task As Task)
        ' Execute the task.
        '
        task.Execute(m_Project)
    End Sub

    Private Sub OnDevicePlatformChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Detach before reassigning, so only the current platform's connection events reach
        ' this manager.
        If m_Platform IsNot Nothing Then
            RemoveHandler m_Platform.DeviceConnectionStateChanged, AddressOf OnDeviceConnectionStateChanged
        End If

        m_Platform = m_Project.DevicePlatform

        If m_Platform IsNot Nothing Then
            AddHandler m_Platform.DeviceConnectionStateChanged, AddressOf OnDeviceConnectionStateChanged
        End If
    End Sub

    Private Sub OnDeviceConnectionStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        SyncLock m_Tasks
            For Each Task As Task In m_Tasks
                ' WaitingForExecute is not a final state, so SetTaskState here removes nothing
                ' and the For Each is not disturbed.
                If Task.TaskState = TaskState.WaitingForNetworkAccess AndAlso
                    m_Platform.DeviceIsOnline Then

                    Task.SetTaskState(TaskState.WaitingForExecute)
                ElseIf Task.TaskState = TaskState.WaitingForServerConnection AndAlso
                    Not m_Platform.WorkOffline Then

                    Task.SetTaskState(TaskState.WaitingForExecute)
                End If
            Next

            ' IsRunnableTaskPending takes the same lock again; SyncLock is reentrant on one
            ' thread, so this does not block.
            If IsRunnableTaskPending() Then
                ' Unlock the tasks to be executed if a task became available to be worked on
                ' when the device became online.
                '
                m_LockEvent.Set()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Determines if a runnable task is pending with this <see cref="TaskManager">task manager</see>.
    ''' </summary>
    ''' <returns>True if a runnable task is pending; False otherwise.</returns>
    Public Function IsRunnableTaskPending() As Boolean
        Return GetFirstRunnableTask() IsNot Nothing
    End Function

    ''' <summary>
    ''' Gets the first runnable task not yet executed or being executed.
    ''' </summary>
    ''' <returns>The first runnable task, or Nothing if a runnable task has not been found.</returns>
    Public Function GetFirstRunnableTask() As Task
        ' A paused or stopped manager reports no runnable task even when tasks are waiting.
        If m_TaskManagerState <> TaskManagerState.Running Then
            Return Nothing
        End If

        Dim REturnValue As Task = Nothing

        SyncLock m_Tasks
            ' First match in list order; tasks that are Running or waiting on network or
            ' server access are skipped.
            For Each Task As Task In m_Tasks
                If Task.TaskState = TaskState.WaitingForExecute Then
                    REturnValue = Task
                    Exit For
                End If
            Next
        End SyncLock

        Return REturnValue
    End Function

    ''' <summary>
    ''' Cancels all the tasks that are managed by this <see cref="TaskManager">task manager</see>.
    ''' </summary>
    Public Sub CancelAllTasks()
        SyncLock m_Tasks
            ' The base Cancel moves a task to Cancelled, a final state, and
            ' NotifyTaskStateChanged removes it from m_Tasks inside this loop; going backwards
            ' keeps the remaining indices valid, and the nested SyncLock is reentrant.
            For I As Integer = m_Tasks.Count - 1 To 0 Step -1
                m_Tasks(I).Cancel()
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Specified that all tasks that have been held back due of a serial connection are processed.
    ''' </summary>
    Public Sub ProcessAllHeldBackTasks()
        ' Stays set until the task thread finds nothing runnable; set while paused, it takes
        ' effect after the next Start.
        SyncLock m_Tasks
            m_ProcessAllHeldBackTasks = True

            If m_TaskManagerState = TaskManagerState.Running Then
                m_LockEvent.Set()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Specified that the next holden back task is to be processed.
    ''' </summary>
    Public Sub ProcessNextHeldBackTask()
        ' Releases one task only; cleared after the next task executes, whether or not that
        ' task was held back.
        SyncLock m_Tasks
            m_ProcessOneHeldBackTask = True

            If m_TaskManagerState = TaskManagerState.Running Then
                m_LockEvent.Set()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Notifies that a change occured on the state of a task.
    ''' </summary>
    ''' <param name="task">The <see cref="Task">task</see> that changed.</param>
    Friend Sub NotifyTaskStateChanged(ByVal task As Task)
        ' Raised before removal, on whichever thread changed the state, so handlers still find
        ' the task in Tasks.
        RaiseEvent TaskStateChanged(Me, New TaskEventArgs(task))

        If task.CanBeRemoved() Then
            SyncLock m_Tasks
                ' Detached first so later state changes of the removed task do not come back
                ' here.
                task.SetTaskManager(Nothing)

                ' Use "Remove" method in order to reduce the risk of a race condition
                ' where more than one thread tries concurrently to remove the same task
                ' from the task list.
                '
                m_Tasks.Remove(task)
            End SyncLock
        End If
    End Sub

    Private Sub m_Tasks_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Task)) Handles m_Tasks.Inserted
        ' Turns the list's Inserted event into TaskAdded.
        RaiseEvent TaskAdded(Me, New TaskEventArgs(e.Element))
    End Sub

    Private Sub m_Tasks_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Task)) Handles m_Tasks.Removed
        ' Turns the list's Removed event into TaskRemoved.
        RaiseEvent TaskRemoved(Me, New TaskEventArgs(e.Element))
    End Sub
End Class
