' Keeps arbitrary objects under string keys. SetState replaces any earlier entry for the key, and
' GetState returns the stored object or, when the key is absent, the given default, which is
' Nothing if none is given.
Namespace Collections

	Public Class ObjectStateStore

		Private m_States As Dictionary(Of String, Object)

		Public Sub New()

			' Keys match case-insensitively, so "Width" and "WIDTH" share one entry.
			Me.m_States = New Dictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)

		End Sub

		Public Sub SetState(ByVal key As String, ByVal state As Object)

			If Me.m_States.ContainsKey(key) Then
				Me.m_States.Remove(key)
			End If

			Me.m_States.Add(key, state)

		End Sub

		Public Function GetState(ByVal key As String) As Object

			Return Me.GetState(key, Nothing)

		End Function

		Public Function GetState(ByVal key As String, ByVal defaultValue As Object) As Object

			If Me.m_States.ContainsKey(key) Then

				Return Me.m_States(key)

			Else

				Return defaultValue

			End If

		End Function

	End Class

End Namespace
