' Holds the outcome of one synchronization task: success and cancellation flags, the error message
' and exception, an untyped Data payload and a text log. SynchronizationManager.Run fills these
' fields. It writes timestamped lines before and after each task. On failure it stores the
' exception and, for a CompilationException, puts its compilation output in Data. The log builds
' up in a StringBuilder, and Log returns a new string on each read.
Imports System.Text

Namespace Configuration
  Public Class SynchronizationTaskResult
#Region "Members"
    Private m_Success As Boolean
    Private m_CancelledByUser As Boolean
    Private m_ErrorMessage As String
    Private m_Exception As Exception
    ''' <summary>
    ''' No member clears this builder, so running the same task again appends to the same log.
    ''' </summary>
    Private m_Log As New StringBuilder
    Private m_Data As Object
#End Region

#Region "Properties"
    Public Property Success() As Boolean
      Get
        Return m_Success
      End Get
      Set(ByVal value As Boolean)
        m_Success = value
      End Set
    End Property

    Public Property ErrorMessage() As String
      Get
        Return m_ErrorMessage
      End Get
      Set(ByVal value As String)
        m_ErrorMessage = value
      End Set
    End Property

    Public Property Exception() As Exception
      Get
        Return m_Exception
      End Get
      Set(ByVal value As Exception)
        m_Exception = value
      End Set
    End Property

    Public ReadOnly Property Log() As String
      Get
        Return m_Log.ToString()
      End Get
    End Property

    Public Property Data() As Object
      Get
        Return m_Data
      End Get
      Set(ByVal value As Object)
        m_Data = value
      End Set
    End Property

    Public Property CancelledByUser() As Boolean
      Get
        Return m_CancelledByUser
      End Get
      Set(ByVal value As Boolean)
        m_CancelledByUser = value
      End Set
    End Property
#End Region

#Region "Public API"
    Public Sub AppendDateAndTime()
      ' Writes a bracketed local timestamp on a 24-hour clock, followed by two spaces, ahead of
      ' the caller's text.
      m_Log.Append(String.Format("[{0}]  ", System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")))
    End Sub

    Public Sub AppendTextToLog(ByVal text As String)
      m_Log.Append(text)
    End Sub

    Public Sub AppendTextToLog(ByVal text As String, ByVal addDateAndTime As Boolean)
      If addDateAndTime Then
        Me.AppendDateAndTime()
      End If

      m_Log.Append(text)
    End Sub

    ''' <summary>
    ''' The prefix is written only when a timestamp is requested; with addDateAndTime False it is
    ''' silently dropped. For example, Run passes "--&gt;" to produce "--&gt;[timestamp]  Error
    ''' occured: message".
    ''' </summary>
    Public Sub AppendTextToLog(ByVal text As String, ByVal addDateAndTime As Boolean, ByVal prefix As String)
      If addDateAndTime Then
        m_Log.Append(prefix)
        Me.AppendDateAndTime()
      End If

      m_Log.Append(text)
    End Sub

    ''' <summary>
    ''' The AppendLineToLog overloads end the text with a newline, while the AppendTextToLog
    ''' overloads do not, so the next text continues on the same line.
    ''' </summary>
    Public Sub AppendLineToLog(ByVal text As String)
      m_Log.AppendLine(text)
    End Sub

    Public Sub AppendLineToLog(ByVal text As String, ByVal addDateAndTime As Boolean)
      If addDateAndTime Then
        Me.AppendDateAndTime()
      End If

      m_Log.AppendLine(text)
    End Sub

    Public Sub AppendLineToLog(ByVal text As String, ByVal addDateAndTime As Boolean, ByVal prefix As String)
      If addDateAndTime Then
        m_Log.Append(prefix)
        Me.AppendDateAndTime()
      End If

      m_Log.AppendLine(text)
    End Sub
#End Region

  End Class
End Namespace
