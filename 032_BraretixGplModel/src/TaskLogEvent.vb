''' <summary>
''' Represents a <see cref="Task"/> event.
''' </summary>
Public Class TaskLogEvent

    ''' <summary>
    ''' Written only by the constructor, so an event never changes after it has been appended to
    ''' a task log.
    ''' </summary>
    Private m_Timestamp As Date
    Private m_Type As TaskLogEventType
    Private m_Text As String

    ''' <summary>
    ''' Gets the timestamp of the task.
    ''' </summary>
    ''' <value>The timestamp of the task.</value>
    ''' <returns>The date and time of the task, as a <see cref="DateTime"/> object. </returns>
    Public ReadOnly Property Timestamp() As Date
        Get
            Return m_Timestamp
        End Get
    End Property

    ''' <summary>
    ''' Gets the type of the log event, that represents the severity of the task.
    ''' </summary>
    ''' <value>The type of the log event</value>
    ''' <returns>The type of the log event, as a <see cref="TaskLogEventType"/> enumerated value.</returns>
    Public ReadOnly Property Type() As TaskLogEventType
        Get
            Return m_Type
        End Get
    End Property

    ''' <summary>
    ''' Gets the message of the log event.
    ''' </summary>
    ''' <value>The message of the log event.</value>
    ''' <returns>The message of the log event, as a string.</returns>
    Public ReadOnly Property Text() As String
        Get
            Return m_Text
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the TaskLogEvent class.
    ''' </summary>
    ''' <param name="type">The type of the log event, that represents its severity.</param>
    ''' <param name="text">The message of the log event.</param>
    Public Sub New(ByVal type As TaskLogEventType, ByVal text As String)
        ' Local clock time taken when the event object is created, not when it is read or
        ' shown.
        m_Timestamp = DateTime.Now()
        m_Type = type
        m_Text = text
    End Sub
End Class
