Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Defines an exception specific to the IP2 configuration requests.
	''' </summary>
	Public Class IP2ConfigurationRequestException
		Inherits Exception

#Region "Members"
		''' <summary>
		''' Set only by the constructors, and Nothing is accepted.
		''' </summary>
		Private m_Request As IP2ConfigurationRequest

		''' <summary>
		''' Gets the request associated with this exception.
		''' </summary>
		Public ReadOnly Property Request() As IP2ConfigurationRequest
			Get
				Return m_Request
			End Get
		End Property

#End Region

#Region "Ctors"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2ConfigurationRequestException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		Public Sub New(request As IP2ConfigurationRequest)
			' No message is given, so Message is the default text of Exception.
			m_Request = request
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="IP2ConfigurationRequestException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		''' <param name="message">The message associated with this exception.</param>
		Public Sub New(request As IP2ConfigurationRequest, message As String)
			MyBase.New(message)
			m_Request = request
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="IP2ConfigurationRequestException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		''' <param name="message">The message associated with this exception.</param>
		''' <param name="innerException">The exception which is the cause of this exception.</param>
		Public Sub New(request As IP2ConfigurationRequest, message As String, innerException As Exception)
			' innerException keeps the original failure reachable through InnerException.
			MyBase.New(message, innerException)
			m_Request = request
		End Sub

#End Region

	End Class
End Namespace
