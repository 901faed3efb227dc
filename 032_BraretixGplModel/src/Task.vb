Imports NLog

''' <summary>
''' Represents a <see cref="TaskManager"/> background task.
''' </summary>
Public MustInherit Class Task

    ''' <summary>
    ''' New tasks start in WaitingForExecute, the only state the manager's thread picks up, so a
    ''' queued task runs as soon as it is not held back.
    ''' </summary>
    Private m_TaskState As TaskState = TaskState.WaitingForExecute
    Private m_TaskLog As New List(Of TaskLogEvent)
    Private m_TaskManager As TaskManager

    ''' <summary>
    ''' Must leave the task in a final state such as Succeeded before returning; otherwise it
    ''' stays Running, is never picked up again and, with the base CanBeRemoved, never removed.
    ''' </summary>
    Protected MustOverride Sub InternalExecute(ByVal project As Project)

    ''' <summary>
    ''' Gets the name of the task.
    ''' </summary>
    ''' <value>The name of the task.</value>
    ''' <returns>A string containing the name of the task.</returns>
    Public Overridable ReadOnly Property Name() As String
        Get
            Return "Background Task"
        End Get
    End Property

    ''' <summary>
    ''' Gets the state of the task.
    ''' </summary>
    ''' <value>The state of the task.</value>
    ''' <returns>The state of the task as a <see cref="TaskState"/> enumerated value.</returns>
    Public ReadOnly Property TaskState() As TaskState
        Get
            Return m_TaskState
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of events about the task execution.
    ''' </summary>
    ''' <value>The list of events about the task execution.</value>
    ''' <returns>The list of events about the task execution as a <see cref="List(Of TaskLogEvent)">List of TaskLogEvents</see> objects.</returns>
    Public ReadOnly Property TaskLog() As List(Of TaskLogEvent)
        Get
            Return m_TaskLog
        End Get
    End Property

    ''' <summary>
    ''' Gets the task manager that manages the execution of the task.
    ''' </summary>
    ''' <value>The task manager that manages the execution of the task.</value>
    ''' <returns>The task manager that manages the execution of the task as a <see cref="TaskManager"/> object.</returns>
    Public ReadOnly Property TaskManager() As TaskManager
        Get
            Return m_TaskManager
        End Get
    End Property

    ''' <summary>
    ''' Executes the task.
    ''' </summary>
    ''' <param name="project">The <see cref="Project">project</see> object where the task is to be executed.</param>
    Public Sub Execute(ByVal project As Project)
        Dim Logger As Logger = LogManager.GetLogger("PlatformTraceSource")

        Logger.Info("Executing Task " + Name)
        ' Exceptions are caught here so a failing task cannot end the manager's task thread;
        ' the task is marked ErrorOccured and, that state being final, removed from the list.
        Try
            SetTaskState(TaskState.Running)

            ' Do actual execution of the task.
            InternalExecute(project)

            ' Only logged when InternalExecute set Succeeded itself; a task left in any other
            ' state ends without this line.
            If TaskState = TaskState.Succeeded Then
                Logger.Info("Task " + Name + " executed successfully.")
            End If
        Catch ex As Exception
            SetTaskState(TaskState.ErrorOccured)

            Logger.Error("Task " + Name + " failed with error: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the current task.
    ''' </summary>
    Public Overridable Sub Cancel()
        SetTaskState(TaskState.Cancelled)
    End Sub

    ''' <summary>
    ''' Sets the state of the task.
    ''' </summary>
    ''' <param name="state">The state of the task as a <see cref="TaskState"/> enumerated value to be set.</param>
    Protected Friend Sub SetTaskState(ByVal state As TaskState)
        ' Setting the state it already has raises no event.
        If state <> m_TaskState Then
            m_TaskState = state

            ' Nothing once the manager has removed the task, so later changes notify no one.
            If TaskManager IsNot Nothing Then
                TaskManager.NotifyTaskStateChanged(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new event in the task log.
    ''' </summary>
    ''' <param name="type">The severity of the event.</param>
    ''' <param name="text">The message of the event.</param>
    ''' <returns>The event that was added to the task log.</returns>
    Protected Overridable Function AppendTaskLogEvent(ByVal type As TaskLogEventType, ByVal text As String) As TaskLogEvent
        Dim TaskLogEvent As New TaskLogEvent(type, text)

        m_TaskLog.Add(TaskLogEvent)

        Return TaskLogEvent
    End Function

    ''' <summary>
    ''' Tests if the task can be removed from the task list of the <see cref="TaskManager"/>.
    ''' </summary>
    ''' <returns>True if the task can be removed; False otherwise.</returns>
    Public Overridable Function CanBeRemoved() As Boolean
        ' These are the final states; reaching any of them makes the manager remove the task
        ' at once.
        Select Case m_TaskState
            Case TaskState.Cancelled, TaskState.Succeeded, TaskState.ErrorOccured
                Return True

            Case Else
                Return False
        End Select
    End Function

    Friend Sub SetTaskManager(ByVal manager As TaskManager)
        m_TaskManager = manager
    End Sub

    ''' <summary>
    ''' Tests if a given task can replace this one within the task list of the <see cref="TaskManager"/>.
    ''' </summary>
    ''' <param name="task">The task to test.</param>
    ''' <returns>True if the given task can replace this one; False otherwise.</returns>
    Public Overridable Function CanBeReplacedBy(ByVal task As Task) As Boolean
        ' By default a new task never replaces a queued one; AddTask drops every queued task
        ' for which this returns True.
        Return False
    End Function
End Class
