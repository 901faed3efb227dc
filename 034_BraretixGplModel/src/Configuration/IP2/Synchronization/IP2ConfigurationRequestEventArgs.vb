Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Provides information for events that are associated with a request.
	''' </summary>
	Public Class IP2ConfigurationRequestEventArgs
		Inherits EventArgs

#Region "Members"
		Private m_Request As IP2ConfigurationRequest

		Public ReadOnly Property Request() As IP2ConfigurationRequest
			Get
				Return m_Request
			End Get
		End Property

#End Region

#Region "Ctors & Dtor"
		''' <summary>
		''' The request is stored as given; Nothing is accepted.
		''' </summary>
		Public Sub New(ByVal request As IP2ConfigurationRequest)
			MyClass.m_Request = request
		End Sub

#End Region

	End Class
End Namespace
