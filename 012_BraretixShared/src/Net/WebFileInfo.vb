' Describes a remote file: the name, URI and date from WebElementInfo, plus a size stored exactly
' as the caller supplies it.
Namespace Net

	''' <summary>
	''' A remote file
	''' </summary>
	Public Class WebFileInfo
		Inherits WebElementInfo

		Private m_FileSize As Long

		Public ReadOnly Property FileSize() As Long
			Get
				Return m_FileSize
			End Get
		End Property

		Public Sub New(ByVal uri As System.Uri, ByVal fileDate As DateTime, ByVal fileSize As Long)
			MyBase.New(uri, fileDate)
			m_FileSize = fileSize
		End Sub

	End Class

End Namespace
