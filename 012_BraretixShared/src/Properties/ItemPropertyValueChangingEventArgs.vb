' Event arguments for a pending change to one indexed item of a property's value. They add the
' item's position to the base changing-value data.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Properties
	Public Class ItemPropertyValueChangingEventArgs
		Inherits PropertyValueChangingEventArgs

		Private m_ItemIndex As Integer

		Public ReadOnly Property ItemIndex() As Integer
			Get
				Return m_ItemIndex
			End Get
		End Property

		Public Sub New(ByVal prop As ObjectProperty, ByVal currentValue As Object, ByVal newValue As Object, ByVal itemIndex As Integer)
			MyBase.New(prop, currentValue, newValue)

			m_ItemIndex = itemIndex
		End Sub

		''' <summary>
		''' Same as the first constructor, but the originating event args are also passed to the
		''' base class.
		''' </summary>
		Public Sub New(ByVal prop As ObjectProperty, ByVal sourceEvent As PropertyValueChangingEventArgs, ByVal currentValue As Object, ByVal newValue As Object, ByVal itemIndex As Integer)
			MyBase.New(prop, sourceEvent, currentValue, newValue)

			m_ItemIndex = itemIndex
		End Sub
	End Class
End Namespace
