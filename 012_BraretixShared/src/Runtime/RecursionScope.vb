' Keeps registered recursion scopes in a list, so the depth is the count minus one and a repeated
' registration is ignored.
Namespace Runtime

	Public Class RecursionMonitor

		Private m_Scopes As New List(Of RecursionScope)

		Public ReadOnly Property RecursionDepth As Integer
			Get
				' One registered scope gives depth 0, and an empty list gives -1.
				Return Me.m_Scopes.Count - 1
			End Get
		End Property

		Public Sub RegisterScope(scope As RecursionScope)
			If Me.m_Scopes.Contains(scope) Then Return

			Me.m_Scopes.Add(scope)
		End Sub

		Public Sub UnregisterScope(scope As RecursionScope)
			Me.m_Scopes.Remove(scope)
		End Sub

	End Class

	Partial Public Class RecursionScope

	End Class

End Namespace
