' Carries the index and element of a pending PowerList insertion or removal; a handler sets the
' inherited Cancel flag to make PowerList skip the change.
Imports System.ComponentModel

Namespace Collections

	Public Class CancelPowerListEventArgs(Of T)
		Inherits CancelEventArgs

		Private m_Element As T

		Private m_Index As Integer

		Public ReadOnly Property Element() As T
			Get
				Return m_Element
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
