Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Provides information for a request error event.
	''' </summary>
	Public Class IP2ConfigurationRequestErrorEventArgs
		Inherits IP2ConfigurationRequestEventArgs

#Region "Members"
		Private m_Error As Exception

		''' <summary>
		''' The associated error.
		''' </summary>
		Public ReadOnly Property [Error]() As Exception
			Get
				Return m_Error
			End Get
		End Property

		''' <summary>
		''' Starts False and changes only through the setter.
		''' </summary>
		Private m_IsHandled As Boolean

		''' <summary>
		''' Gets or sets whether this event has been handled or not.
		''' </summary>
		Public Property IsHandled() As Boolean
			Get
				Return m_IsHandled
			End Get
			Set
				m_IsHandled = Value
			End Set
		End Property

#End Region

#Region "Ctors & Dtor"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2ConfigurationRequestErrorEventArgs"/> class.
		''' </summary>
		''' <param name="request">The associated request.</param>
		''' <param name="error">The error.</param>
		Public Sub New(ByVal request As IP2ConfigurationRequest, ByVal [error] As Exception)
			MyBase.New(request)
			' The error is stored as given and may be Nothing.
			MyClass.m_Error = [error]
		End Sub

#End Region

	End Class
End Namespace
