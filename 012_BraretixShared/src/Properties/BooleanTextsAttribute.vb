Namespace Properties
	''' <summary>
	''' Defines the best texts for true and false meaning in the current culture.
	''' </summary>
	<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property Or AttributeTargets.Class, _
	 AllowMultiple:=False)> _
	Public NotInheritable Class BooleanTextsAttribute
		Inherits Attribute

		''' <summary>
		''' All four values are set only by the constructors. The texts are stored as given, and the
		''' attribute does no culture lookup of its own.
		''' </summary>
		Private _FalseText As String
		Private _TrueText As String
		Private _IsFalseTextSelectable As Boolean
		Private _IsTrueTextSelectable As Boolean

		''' <summary>
		''' Gets text to display when the value is false.
		''' </summary>
		Public ReadOnly Property FalseText() As String
			Get
				Return _FalseText
			End Get
		End Property

		''' <summary>
		''' Gets text to display when the value is true.
		''' </summary>
		Public ReadOnly Property TrueText() As String
			Get
				Return _TrueText
			End Get
		End Property

		''' <summary>
		''' Gets a boolean value specifying if the text of false state is selectable by the enduser.
		''' </summary>
		Public ReadOnly Property IsFalseTextSelectable() As Boolean
			Get
				Return _IsFalseTextSelectable
			End Get
		End Property

		''' <summary>
		''' Gets a boolean value specifying if the text of true state is selectable by the enduser.
		''' </summary>
		Public ReadOnly Property IsTrueTextSelectable() As Boolean
			Get
				Return _IsTrueTextSelectable
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of the <see cref="BooleanTextsAttribute"/> with the best texts for true and false meaning in the current culture.
		''' </summary>
		''' <param name="falseText">The text to display when the value is false.</param>
		''' <param name="trueText">The text to display when the value is true.</param>
		Public Sub New(falseText As String, trueText As String)
			' The two-text form makes both texts selectable.
			Me.New(falseText, trueText, True, True)
		End Sub

		''' <summary>
		''' Creates a new instance of the <see cref="BooleanTextsAttribute"/> with the best texts for true and false meaning in the current culture.
		''' </summary>
		''' <param name="falseText">The text to display when the value is false.</param>
		''' <param name="trueText">The text to display when the value is true.</param>
		''' <param name="isFalseTextSelectable">A boolean value specifying if the text of false state is selectable by the enduser.</param>
		''' <param name="isTrueTextSelectable">A boolean value specifying if the text of true state is selectable by the enduser.</param>
		Public Sub New(falseText As String, trueText As String, isFalseTextSelectable As Boolean, isTrueTextSelectable As Boolean)
			' Nothing is validated, so Nothing or empty texts are kept as passed. The attribute
			' may also be placed on a class.
			_FalseText = falseText
			_TrueText = trueText
			_IsFalseTextSelectable = isFalseTextSelectable
			_IsTrueTextSelectable = isTrueTextSelectable
		End Sub
	End Class
End Namespace
