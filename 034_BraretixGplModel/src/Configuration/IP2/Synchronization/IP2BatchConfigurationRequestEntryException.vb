Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Defines an exception specific for a batch configuration request, 
	''' providing information about which actionid provoked the exception.
	''' </summary>
	Public Class IP2BatchConfigurationRequestEntryException
		Inherits IP2BatchConfigurationRequestException

#Region "Public properties"

		''' <summary>
		''' Identifies the failing entry inside the batch, while Request identifies the
		''' configuration request. It is set only by the constructors and may be Nothing.
		''' </summary>
		Private _Id As String
		''' <summary>
		''' Gets the id associated with this request entry
		''' </summary>
		''' <value>The id of the request entry.</value>
		Public ReadOnly Property Id() As String
			Get
				Return _Id
			End Get
		End Property


#End Region

#Region "Ctors"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2BatchConfigurationRequestEntryException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		''' <param name="id">The id associated with the request entry that caused the exception.</param>
		Public Sub New(request As IP2ConfigurationRequest, id As String)
			' No message is passed down, so Message is the default text of Exception.
			MyBase.New(request)
			_Id = id
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="IP2BatchConfigurationRequestEntryException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		'''<param name="id">The id associated with the request entry that caused the exception.</param>
		''' <param name="message">The message associated with this exception.</param>
		Public Sub New(request As IP2ConfigurationRequest, id As String, message As String)
			' The message goes to the base; only the entry id is stored here.
			MyBase.New(request, message)
			_Id = id
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="IP2BatchConfigurationRequestEntryException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		'''<param name="id">The id associated with the request entry that caused the exception.</param>
		''' <param name="message">The message associated with this exception.</param>
		''' <param name="innerException">The exception which is the cause of this exception.</param>
		Public Sub New(request As IP2ConfigurationRequest, id As String, message As String, innerException As Exception)
			' innerException is passed down so the original failure stays reachable through
			' InnerException.
			MyBase.New(request, message, innerException)
			_Id = id
		End Sub

#End Region

	End Class
End Namespace
