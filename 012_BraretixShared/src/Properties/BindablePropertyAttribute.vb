Namespace Properties
	''' <summary>
	''' Defines that a property can be bound to other via a bindable expression drop-down list.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
	Public NotInheritable Class BindablePropertyAttribute
		Inherits Attribute
		Implements IBooleanAttribute

		''' <summary>
		''' Set only by the constructor, so the value is fixed once the attribute is applied.
		''' </summary>
		Private m_Bindable As Boolean

		''' <summary>
		''' Gets a <see cref="Boolean"/> value specifying whether the property can be binded.
		''' </summary>
		Public ReadOnly Property Bindable() As Boolean
			Get
				Return m_Bindable
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of the <see cref="BindablePropertyAttribute"/> class, with the specified bindable value.
		''' </summary>
		''' <param name="bindable">Defines if the property is bindable ot not.</param>
		Public Sub New(bindable As Boolean)
			m_Bindable = bindable
		End Sub

		''' <summary>
		''' Lets callers read the flag through IBooleanAttribute without knowing the concrete
		''' attribute type.
		''' </summary>
		Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
			Get
				Return Bindable
			End Get
		End Property
	End Class
End Namespace
