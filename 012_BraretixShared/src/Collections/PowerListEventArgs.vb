' Carries the index and element of a PowerList insertion or removal that has already happened;
' unlike the cancellable version, handlers cannot undo the change.
Namespace Collections

	Public Class PowerListEventArgs(Of T)
		Inherits EventArgs

		Private m_Element As T

		Private m_Index As Integer

		Public ReadOnly Property Element() As T
			Get
				Return Me.m_Element
			End Get
		End Property

		Public ReadOnly Property Index() As Integer
			Get
				Return m_Index
			End Get
		End Property

		Public Sub New(ByVal index As Integer, ByVal element As T)

			Me.m_Index = index
			Me.m_Element = element

		End Sub

	End Class

End Namespace
