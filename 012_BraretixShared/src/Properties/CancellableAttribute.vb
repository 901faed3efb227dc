Namespace Properties
	''' <summary>
	''' Defines that a property value may be canceled by the end user interface.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
	Public NotInheritable Class CancellableAttribute
		Inherits Attribute
		Implements IBooleanAttribute

		''' <summary>
		''' Set only by the constructor, so the value is fixed once the attribute is applied.
		''' </summary>
		Private m_Cancellable As Boolean

		''' <summary>
		''' Gets a <see cref="Boolean"/> value specifying whether the property is cancellable or not.
		''' </summary>
		Public ReadOnly Property Cancellable() As Boolean
			Get
				Return m_Cancellable
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of the <see cref="CancellableAttribute"/> class, with the specified cancellable value.
		''' </summary>
		''' <param name="cancellable">Defines if the property is cancellable ot not.</param>
		Public Sub New(cancellable As Boolean)
			m_Cancellable = cancellable
		End Sub

		''' <summary>
		''' Lets callers read the flag through IBooleanAttribute without knowing the concrete
		''' attribute type.
		''' </summary>
		Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
			Get
				Return Cancellable
			End Get
		End Property
	End Class
End Namespace
