''' <summary>
''' Event args that holds an event about the task manager's tasks processing state.
''' </summary>
Public Class TaskManagerProcessingStateEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Fixed at construction; one instance is created per change, so it reports the state
    ''' switched to at that moment, not the manager's current state.
    ''' </summary>
    Private m_IsProcessingTasks As Boolean

    ''' <summary>
    ''' Gets a value telling if the <see cref="TaskManager"/> is currently processing tasks.
    ''' </summary>
    ''' <value>A boolean representing the processing state of the task manager.</value>
    ''' <returns>When the task manager is starting or resuming processing of tasks, this value is True.
    ''' When the task manager is pausing or has paused or stopped processing of tasks, this value is False.</returns>
    Public ReadOnly Property IsProcessingTask() As Boolean
        Get
            Return m_IsProcessingTasks
        End Get
    End Property

    Public Sub New(ByVal isProcessingTasks As Boolean)
        m_IsProcessingTasks = isProcessingTasks
    End Sub
End Class
