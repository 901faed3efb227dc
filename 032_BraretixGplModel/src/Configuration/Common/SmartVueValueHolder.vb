' Holds a fixed integer value selection for the ISmartVueValueHolder contract. It never uses a
' register, and the constructor sets the value once through the privately implemented
' SetValueSelect.
Imports Braretix.Gpl.Info

Namespace Configuration.Common
	''' <summary>
	''' Holds available value selection
	''' </summary>
	Public Class SmartVueValueHolder
		Implements ISmartVueValueHolder

		Private m_ValueSelect As Integer


		Public Sub New(ByVal valueSelect As Integer)
			Me.SetValueSelect(valueSelect)
		End Sub

		#Region "Properties"
		Public ReadOnly Property UseRegister() As Boolean Implements ISmartVueValueHolder.UseRegister
			Get
				Return False
			End Get
		End Property

		Public ReadOnly Property ValueSelect() As Integer Implements ISmartVueValueHolder.ValueSelect
			Get
				Return Me.m_ValueSelect
			End Get
		End Property
		#End Region

		#Region "Methods"
		Private Sub SetValueSelect(ByVal valueSelect As Integer) Implements ISmartVueValueHolder.SetValueSelect
			Me.m_ValueSelect = valueSelect
		End Sub

		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			' Any other ISmartVueValueHolder implementation with the same selection counts as
			' equal.
			If TypeOf obj Is ISmartVueValueHolder Then
				Return Me.ValueSelect = DirectCast(obj, ISmartVueValueHolder).ValueSelect
			Else
				Return False
			End If
		End Function
		#End Region
	End Class
End Namespace
