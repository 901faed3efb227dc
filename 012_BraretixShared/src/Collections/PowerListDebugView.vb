' Gives the debugger a flat view of a PowerList: the constructor casts the collection to
' PowerList, and Items copies its elements into a new array sized to Count.
Namespace Collections

	Friend NotInheritable Class PowerListDebugView(Of P)

		Private m_Collection As PowerList(Of P)

		<System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.RootHidden)> _
		Public ReadOnly Property Items() As P()
			Get

				Dim elements(Me.m_Collection.Count - 1) As P

				Me.m_Collection.CopyTo(elements, 0)

				Return elements

			End Get
		End Property

		Public Sub New(ByVal collection As ICollection(Of P))

			Me.m_Collection = DirectCast(collection, PowerList(Of P))

		End Sub

	End Class

End Namespace
