' Wraps an exception as an error-level message whose source and text come from the exception, plus
' extra text and a legacy flag that decide what GetTextContent returns. GetStackTrace flattens the
' inner-exception chain into one string.
Imports Braretix.Shared.Runtime

Namespace Runtime
	Public Class ExceptionInfo
		Inherits MessageInfo
		Private m_Exception As Exception
		Private m_ExtraMessage As String = [String].Empty
		Private m_IsLegacy As Boolean
		Public ReadOnly Property Exception() As Exception
			Get
				Return m_Exception
			End Get
		End Property
		Public ReadOnly Property ExtraMessage() As String
			Get
				Return m_ExtraMessage
			End Get
		End Property
		Public ReadOnly Property IsLegacy() As Boolean
			Get
				Return m_IsLegacy
			End Get
		End Property
		''' <summary>
		''' This overload always sets the legacy flag; exception must not be Nothing, as its Source
		''' and Message are read first.
		''' </summary>
		Public Sub New(exception As Exception, eventDate As DateTime, extraMessage As String)
			MyBase.New(exception.Source, exception.Message, MessageSeverity.[Error], eventDate)
			m_Exception = exception
			m_ExtraMessage = extraMessage
			m_IsLegacy = True
		End Sub
		Public Sub New(exception As Exception, eventDate As DateTime, extraMessage As String, isLegacyLogger As Boolean)
			MyBase.New(exception.Source, exception.Message, MessageSeverity.[Error], eventDate)
			m_Exception = exception
			m_ExtraMessage = extraMessage
			m_IsLegacy = isLegacyLogger
		End Sub
		Public Function GetStackTrace() As String
			Dim currentException As Exception
			Dim str As String = [String].Empty

			currentException = m_Exception
			' Walks outer to innermost; a dashed separator goes between blocks only, never after
			' the last.
			While currentException IsNot Nothing
				str += "Message: " & currentException.Message
				str += Environment.NewLine
				str += "Type: " & currentException.[GetType]().FullName
				str += Environment.NewLine
                ' StackTrace is Nothing for an exception that was never thrown, and concatenation
                ' then adds nothing.
                str += currentException.StackTrace
                If currentException.InnerException IsNot Nothing Then
                    str += Environment.NewLine
                    str += "------------------------------------------"
                    str += Environment.NewLine
                End If
                currentException = currentException.InnerException
			End While
			Return str
		End Function
		Public Function GetTextContent() As String
			' Legacy entries join ExtraMessage and Message with no separator; otherwise only
			' ExtraMessage is returned.
			If Me.IsLegacy Then
				Return Me.ExtraMessage & Me.Message
			End If
			Return Me.ExtraMessage
		End Function
	End Class
End Namespace
