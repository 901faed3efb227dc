Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Provides information for events that are associated with a list of requests.
	''' </summary>
	Public Class IP2ConfigurationRequestsEventArgs
		Inherits EventArgs

#Region "Members"

		''' <summary>
		''' A list owned by this instance, never Nothing.
		''' </summary>
		Private m_Requests As List(Of IP2ConfigurationRequest) = New List(Of IP2ConfigurationRequest)

		''' <summary>
		''' The list of associated requests.
		''' </summary>
		Public ReadOnly Property Requests() As List(Of IP2ConfigurationRequest)
			Get
				' The list is mutable, so handlers can add or remove requests.
				Return m_Requests
			End Get
		End Property

#End Region

#Region "Ctors & Dtor"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2ConfigurationRequestsEventArgs"/> class.
		''' </summary>
		''' <param name="requests">A list of associated requests.</param>
		Public Sub New(ByVal requests As List(Of IP2ConfigurationRequest))
			' The elements are copied, so later changes to the caller's list do not affect
			' Requests. Nothing throws ArgumentNullException.
			MyClass.m_Requests.AddRange(requests)
		End Sub

#End Region

	End Class
End Namespace
