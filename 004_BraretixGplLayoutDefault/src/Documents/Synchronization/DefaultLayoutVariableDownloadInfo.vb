' Holds two collections filled during a variable download: a set of variable names treated as
' unknown, and a map pairing one Variable with another. Both are exposed directly for callers to
' change.
Imports Braretix.Gpl.Model.Configuration.Variables

Namespace Documents.Synchronization
	Friend Class DefaultLayoutVariableDownloadInfo

		Private m_UnknownVariables As New HashSet(Of String)
		Private m_Variables As New Dictionary(Of Variable, Variable)

		Public Sub New()
		End Sub

		Public ReadOnly Property UnknownVariables As HashSet(Of String)
			Get
				Return m_UnknownVariables
			End Get
		End Property

		Public ReadOnly Property Variables As Dictionary(Of Variable, Variable)
			Get
				Return m_Variables
			End Get
		End Property

	End Class
End Namespace
