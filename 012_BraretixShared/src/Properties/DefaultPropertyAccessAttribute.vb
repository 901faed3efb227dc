Namespace Properties

	''' <summary>
	''' Allows to indicate if, within a collection, a property is read-only by default or not.
	''' </summary>
	<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
	Public NotInheritable Class DefaultPropertyAccessAttribute
		Inherits Attribute

		''' <summary>
		''' Class-level marker, one per class. The member is bracketed because ReadOnly is a Visual
		''' Basic keyword.
		''' </summary>
		Private m_ReadOnly As Boolean

		''' <summary>
		''' Indicates if the property is read-only or not.
		''' </summary>
		Public ReadOnly Property [ReadOnly] As Boolean
            Get
                Return m_ReadOnly
            End Get
        End Property

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="readOnly">Indicates if the property is read-only or not.</param>
		Public Sub New(ByVal [readOnly] As Boolean)
            m_ReadOnly = [readOnly]
		End Sub

	End Class

End Namespace
