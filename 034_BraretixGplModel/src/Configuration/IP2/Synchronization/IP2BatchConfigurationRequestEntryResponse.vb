Imports RestSharp

Namespace Configuration.IP2.Synchronization

	''' <summary>
	''' Associates a rest response result with an RestRequestAsync URL (specified by its Id).
	''' </summary>
	Public Class IP2BatchConfigurationRequestEntryResponse
		Inherits RestResponse

#Region "Ctors"

		''' <summary>
		''' See overload.
		''' </summary>
		Public Sub New()
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Nothing until assigned after construction; the constructor sets nothing. It must equal
		''' the entry id in the submitted JSON for the response to be matched.
		''' </summary>
		Private _Id As String
		''' <summary>
		''' The ID of the request to provide a correlation between the <see cref="RestRequestAsync.Url" /> and the request entry Id.
		''' </summary>
		Public Property Id() As String
			Get
				Return _Id
			End Get
			Set
				_Id = Value
			End Set
		End Property

#End Region

	End Class

End Namespace
