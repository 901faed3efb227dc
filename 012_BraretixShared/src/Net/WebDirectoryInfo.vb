Namespace Net

	''' <summary>
	''' A remote directory
	''' </summary>
	Public Class WebDirectoryInfo
		Inherits WebElementInfo

		''' <summary>
		''' The name comes from the last segment of the URI.
		''' </summary>
		Public Sub New(ByVal uri As System.Uri, ByVal fileDate As DateTime)
			MyBase.New(uri, fileDate)
		End Sub

	End Class

End Namespace
