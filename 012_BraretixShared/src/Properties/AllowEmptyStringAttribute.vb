Namespace Properties
	''' <summary>
	''' Defines that a string property can have null or empty value.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=True)> _
	Public Class AllowEmptyStringAttribute
		Inherits ValidatorAttribute
		Implements IBooleanAttribute

		''' <summary>
		''' With the one-argument constructor, trimming stays False and the custom message stays
		''' Nothing. Several instances may be applied to one member.
		''' </summary>
		Private m_AllowEmptyString As Boolean
		Private m_TrimWhitespaces As Boolean
		Private m_CustomErrorMessage As String

		''' <summary>
		''' Gets a <see cref="Boolean"/> value specifying whether the property can have null or empty value.
		''' </summary>
		Public ReadOnly Property AllowEmptyString() As Boolean
			Get
				Return m_AllowEmptyString
			End Get
		End Property

		''' <summary>
		''' Gets a <see cref="Boolean"/> value specifying whether the whitespaces must be trim or not.
		''' </summary>
		Public ReadOnly Property TrimWhitespaces() As Boolean
			Get
				Return m_TrimWhitespaces
			End Get
		End Property

		''' <summary>
		''' Gets a custom error message.
		''' </summary>
		Public ReadOnly Property CustomErrorMessage() As String
			Get
				Return m_CustomErrorMessage
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of the <see cref="AllowEmptyStringAttribute"/> class, with the specified AllowEmptyString
		''' value and ignoring the whitespace.
		''' </summary>
		''' <param name="allowEmptyString">True to allow the property to have null or empty value, False otherwise.</param>
		Public Sub New(allowEmptyString As Boolean)
			m_AllowEmptyString = allowEmptyString
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="AllowEmptyStringAttribute"/> class, with the specified AllowEmptyString and TrimWhitespaces
		''' values.
		''' </summary>
		''' <param name="allowEmptyString">True to allow the property to have null or empty value, False otherwise.</param>
		''' <param name="trimWhitespaces">True to need to trim the whitespace, False to not trim the whitespaces.</param>
		Public Sub New(allowEmptyString As Boolean, trimWhitespaces As Boolean)
			m_AllowEmptyString = allowEmptyString
			m_TrimWhitespaces = trimWhitespaces
			' The message is not a parameter here, so it stays Nothing and the default error text
			' is used.
			m_CustomErrorMessage = CustomErrorMessage
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="AllowEmptyStringAttribute"/> class, with the specified AllowEmptyString, TrimWhitespaces and CustomErrorMessage
		''' </summary>
		''' <param name="allowEmptyString">True to allow the property to have null or empty value, False otherwise.</param>
		''' <param name="trimWhitespaces">True to need to trim whitespace, False otherwise.</param>
		''' <param name="customErrorMessage">A custom error message.</param>
		Public Sub New(allowEmptyString As Boolean, trimWhitespaces As Boolean, customErrorMessage As String)
			m_AllowEmptyString = allowEmptyString
			m_TrimWhitespaces = trimWhitespaces
			m_CustomErrorMessage = customErrorMessage
		End Sub

		Public Overrides Function Validate(prop As ObjectProperty, value As Object) As Object
			' A property without an owner or a non-string value is returned unchanged. Neither
			' reaches the trim or the empty check; a Nothing value counts as empty text.
			If prop.Owner Is Nothing OrElse (value IsNot Nothing AndAlso Not (TypeOf value Is String)) Then
				Return value
			End If

			If value Is Nothing Then
				value = String.Empty
			End If

			' Trimming happens before the empty check, so "   " counts as empty when
			' TrimWhitespaces is True. The trimmed text is the value returned.
			If TrimWhitespaces Then
				value = CStr(value).Trim()
			End If

			If Not AllowEmptyString AndAlso String.IsNullOrEmpty(CStr(value)) Then
				' An empty or Nothing custom message falls back to the default text.
				If String.IsNullOrEmpty(CustomErrorMessage) Then
					Throw New ArgumentException("The value cannot be empty.")
				Else
					Throw New ArgumentException(CustomErrorMessage)
				End If
			End If

			Return value
		End Function

		''' <summary>
		''' IsTrue reflects AllowEmptyString only, not TrimWhitespaces.
		''' </summary>
		Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
			Get
				Return AllowEmptyString
			End Get
		End Property
	End Class
End Namespace
