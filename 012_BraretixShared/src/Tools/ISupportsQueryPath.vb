Namespace Tools

	Public Interface ISupportsQueryPath

		''' <summary>
		''' Provides a path that is used to navigate in a XML, Html or thelike file
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		ReadOnly Property QueryPath() As String

	End Interface
End Namespace
