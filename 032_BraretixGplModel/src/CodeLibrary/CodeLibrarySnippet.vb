Namespace CodeLibrary

	''' <summary>
	''' Defines the type of CodeLibraryNode corresponding to a snippet
	''' </summary>
	''' <remarks></remarks>
	Public MustInherit Class CodeLibrarySnippet
		Inherits CodeLibraryNode


#Region "Constructor"

		''' <summary>
		''' Leaves Name as Nothing. Set it before reading Path, since IO.Path.Combine rejects a
		''' Nothing segment.
		''' </summary>
		Public Sub New()
      
		End Sub

		''' <summary>
		''' Creates a new instance of CodeLibrarySnippet with the specified name.
		''' </summary>
		''' <param name="name">The name of the code library snippet</param>
		''' <remarks></remarks>
		Public Sub New(ByVal name As String)
			' The name is the last Path segment without extension; links add the extension of
			' their file.
			MyBase.New(name)
		End Sub
		
#End Region


#Region "Properties"
        ''' <summary>
		''' Gets an instance of a CodeSnippet object.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
        Public MustOverride ReadOnly Property Snippet() As CodeSnippetPlaceHolder

#End Region

	End Class


End Namespace
