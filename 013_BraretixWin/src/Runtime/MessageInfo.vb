' Holds one logged message as a read-only record: the constructor sets the title, text, severity
' and time once, and they are only read afterwards. The history window stores it in a list row's
' Tag and hands it to the message viewer.
Imports Braretix.Shared.Runtime

Namespace Runtime
Public Class MessageInfo
  Private m_Message As String
  Private m_Title As String
  Private m_Severity As MessageSeverity
  Private m_EventDate As DateTime

  Public ReadOnly Property Message As String
    Get
      Return m_Message
    End Get
  End Property

  Public ReadOnly Property Title As String
    Get
      Return m_Title
    End Get
  End Property

  Public ReadOnly Property Severity As MessageSeverity
    Get
      Return m_Severity
    End Get
  End Property

  Public ReadOnly Property EventDate As DateTime
    Get
      Return m_EventDate
    End Get
  End Property

  Public Sub New(ByVal title As String, ByVal message As String, ByVal severity As MessageSeverity, ByVal eventDate As DateTime)
    m_Title = title
    m_Message = message
    m_Severity = severity
    m_EventDate = eventDate
  End Sub
End Class
End Namespace
