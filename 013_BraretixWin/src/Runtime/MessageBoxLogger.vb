' Shows each logged error or message in a modal message box on the calling thread, but only once
' Enabled has been set to True. m_Enabled starts as False, so a new instance stays silent.
' LogError reports the inner exception when there is one, and LogMessage picks the box icon from
' the severity.
Imports System.Diagnostics
Imports Braretix.Shared.Runtime

Namespace Runtime
Public Class MessageBoxLogger
  Implements IExceptionLogger
  Implements IMessageLogger

#Region " IMessageLogger "

  Private m_Enabled As Boolean

  Public ReadOnly Property IsBackgroundLogger As Boolean Implements ILogger.IsBackgroundLogger
    Get
      Return False
    End Get
  End Property

  Public Property Enabled As Boolean Implements ILogger.Enabled
    Get
      Return m_Enabled
    End Get
    Set(ByVal value As Boolean)
      m_Enabled = value
    End Set
  End Property

  Public Sub LogError(ByVal ex As Exception, ByVal isUnhandled As Boolean, ByVal isTerminating As Boolean, ByVal extraMessage As String) Implements IExceptionLogger.LogError
    If m_Enabled = False Then
      Return
    End If

    Dim innerEx As Exception
    ' Only one level is unwrapped: an exception with an inner exception reports the inner one, and
    ' otherwise reports itself.
    innerEx = DirectCast(IIf(ex.InnerException Is Nothing, ex, ex.InnerException), Exception)
    ' Unhandled errors name the throwing method, taken from frame 0 of the trace, or from Source
    ' when there are no frames. Handled errors show only the message.
    If (isUnhandled) Then
      Dim sourceMethodName As String
      Dim st As StackTrace = New StackTrace(innerEx)

      st = New StackTrace(innerEx)

      If (st.FrameCount > 0) Then
        Dim sf As StackFrame = st.GetFrame(0)
        sourceMethodName = sf.GetMethod().DeclaringType.ToString() + "." + sf.GetMethod().Name
      Else
        sourceMethodName = innerEx.Source
      End If

      MessageBox.Show(String.Format(My.Resources.MessageBoxLogger_UnhandledException, innerEx.Message, sourceMethodName), My.Resources.MessageBoxLogger_ApplicationErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Else
      MessageBox.Show(String.Format(My.Resources.MessageBoxLogger_HandledException, innerEx.Message), My.Resources.MessageBoxLogger_ApplicationErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End If
  End Sub

  Public Sub LogMessage(ByVal message As String, ByVal title As String, ByVal severity As MessageSeverity) Implements IMessageLogger.LogMessage
    If m_Enabled = False Then
      Return
    End If

    Dim messageIcon As MessageBoxIcon
    ' A severity outside these three leaves messageIcon at its default, MessageBoxIcon.None, so
    ' the box shows no icon.
    Select Case (severity)
      Case MessageSeverity.Error
        messageIcon = MessageBoxIcon.Error
      Case MessageSeverity.Warning
        messageIcon = MessageBoxIcon.Exclamation
      Case MessageSeverity.Info
        messageIcon = MessageBoxIcon.Information
    End Select

    MessageBox.Show(message, title, MessageBoxButtons.OK, messageIcon)
  End Sub

#End Region

End Class
End Namespace
