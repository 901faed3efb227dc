''' <summary>
''' Event args that holds an event about the task manager tasks.
''' </summary>
Public Class TaskEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Set once by the constructor; listeners get the task object itself, so they read its live
    ''' state rather than a snapshot.
    ''' </summary>
    Private m_Task As Task

    ''' <summary>
    ''' Gets the <see cref="Task">task</see> that is subject of the event.
    ''' </summary>
    ''' <value>The task that is subject of the event.</value>
    ''' <returns>The task that is subject of the event, as a <see cref="Task"/> object.</returns>
    Public ReadOnly Property Task() As Task
        Get
            Return m_Task
        End Get
    End Property

    Public Sub New(ByVal task As Task)
        m_Task = task
    End Sub
End Class
