' Event data that pairs a resource and its LogicalTreeTag, both passed to the base class, with a
' tree path string that is kept here and exposed read-only.
Namespace Configuration.IP

	Public Class LogicalTreeTagObserverEventArgs
		Inherits ResourceTagEventArgs(Of LogicalTreeTag)

		#Region " Members "

		Private m_TreePath As String

		#End Region

		#Region " Properties "

		Public ReadOnly Property TreePath() As String
			Get
				Return Me.m_TreePath
			End Get
		End Property

		''' <summary>
		''' Shadows, not Overrides: code holding this object through a base-class reference reaches
		''' the base Tag member instead.
		''' </summary>
		Public Shadows ReadOnly Property Tag() As LogicalTreeTag
			Get
				Return MyBase.Tag
			End Get
		End Property

		#End Region

		#Region " Construction "

		''' <summary>
		''' treePath is stored as given, with no check for Nothing or format.
		''' </summary>
		Public Sub New(ByVal resource As AdvancedConfigurableResource, ByVal tag As LogicalTreeTag, ByVal treePath As String)
			MyBase.New(resource, tag)
			Me.m_TreePath = treePath
		End Sub

		#End Region

		#Region " Methods "

		#End Region

	End Class

End Namespace
