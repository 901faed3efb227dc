Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Defines an exception specific for a batch configuration request.
	''' </summary>
	Public Class IP2BatchConfigurationRequestException
		Inherits IP2ConfigurationRequestException

#Region "Ctors"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2BatchConfigurationRequestException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		Public Sub New(request As IP2ConfigurationRequest)
			' Adds no state. Catching this type separates batch failures from other
			' IP2ConfigurationRequestException cases.
			MyBase.New(request)
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="IP2BatchConfigurationRequestException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		''' <param name="message">The message associated with this exception.</param>
		Public Sub New(request As IP2ConfigurationRequest, message As String)
			' Request and message are both stored by the base class.
			MyBase.New(request, message)
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="IP2BatchConfigurationRequestException"/> class.
		''' </summary>
		''' <param name="request">The request associated with this exception instance.</param>
		''' <param name="message">The message associated with this exception.</param>
		''' <param name="innerException">The exception which is the cause of this exception.</param>
		Public Sub New(request As IP2ConfigurationRequest, message As String, innerException As Exception)
			' innerException is kept as InnerException by the base chain.
			MyBase.New(request, message, innerException)
		End Sub

#End Region

	End Class
End Namespace
