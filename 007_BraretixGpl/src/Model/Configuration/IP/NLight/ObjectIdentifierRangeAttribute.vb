Imports System

Namespace Model.Configuration.IP.NLight

	''' <summary>
	''' Defines the X..Y range of the identifier offset space scoped by a nLight feature
	''' </summary>
	<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
	Public Class ObjectIdentifierRangeAttribute
		Inherits Attribute

		''' <summary>
		''' Targets classes, unlike the feature attributes, which target enum fields.
		''' </summary>
		Private m_MinIdentifier As Integer
		Private m_MaxIdentifier As Integer

		Public ReadOnly Property MinIdentifier() As Integer
			Get
				Return m_MinIdentifier
			End Get
		End Property

		Public ReadOnly Property MaxIdentifier() As Integer
			Get
				Return m_MaxIdentifier
			End Get
		End Property

		''' <summary>
		''' The bounds are stored as given, without checking their order.
		''' </summary>
		Public Sub New(minimum As Integer, maximum As Integer)
			m_MinIdentifier = minimum
			m_MaxIdentifier = maximum
		End Sub

	End Class

End Namespace
