' Base for remote listing entries, storing a URI, a date and a display name derived from the URI
' when the entry is built.
Imports System.IO

Namespace Net

	''' <summary>
	''' A remote file or directory
	''' </summary>
	Public MustInherit Class WebElementInfo

		Private m_Name As String
		Private m_Uri As System.Uri
		Private m_Date As DateTime

		Public ReadOnly Property Name() As String
			Get
				Return m_Name
			End Get
		End Property

		Public ReadOnly Property Uri() As System.Uri
			Get
				Return m_Uri
			End Get
		End Property

		Public ReadOnly Property [Date]() As DateTime
			Get
				Return m_Date
			End Get
		End Property

		Protected Sub New(ByVal uri As System.Uri, ByVal [date] As DateTime)
			m_Uri = uri
			' The name is the last segment of the unescaped URI: ".../docs/a%20b.txt" gives "a
			' b.txt", while a URI ending in a slash gives an empty name.
			m_Name = Path.GetFileName(System.Uri.UnescapeDataString(m_Uri.AbsoluteUri))
			m_Date = [date]
		End Sub

	End Class

End Namespace
