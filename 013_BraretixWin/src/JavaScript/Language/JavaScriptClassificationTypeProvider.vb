' Lazily supplies nine classification types that a JavaScript syntax language uses to tag text,
' each paired with a default highlighting style. Each getter first asks the highlighting style
' registry for a type already stored under its key. It creates and registers a new type with a
' style only when none is found, and caches the result in a field so later reads skip the
' registry. The registry is fixed at construction, and RegisterAll just reads every getter to
' force all nine lookups or registrations at once.
Option Strict On
Option Explicit On

Namespace JavaScript.Language
	
	'''<summary>
	''' Supplies classification types that are specific to a Javascript language.
	'''</summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "16.1.633.0")> _
	Public Class JavaScriptClassificationTypeProvider
		Implements IJavaScriptClassificationTypeProvider
		
		''' <summary>
		''' Set once in the constructor and never reassigned, so every getter looks up and registers
		''' types in the same registry.
		''' </summary>
		Private registryValue As ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyleRegistry
		''' <summary>
		''' Each of these fields is Nothing until its matching getter first runs, then holds that
		''' classification type for the life of the provider.
		''' </summary>
		Private builtInValue As ActiproSoftware.Text.IClassificationType
		Private commentValue As ActiproSoftware.Text.IClassificationType
		Private delimiterValue As ActiproSoftware.Text.IClassificationType
		Private identifierValue As ActiproSoftware.Text.IClassificationType
		Private keywordValue As ActiproSoftware.Text.IClassificationType
		Private numberValue As ActiproSoftware.Text.IClassificationType
		Private operatorValue As ActiproSoftware.Text.IClassificationType
		Private promptValue As ActiproSoftware.Text.IClassificationType
		Private stringValue As ActiproSoftware.Text.IClassificationType
		
		'''<summary>
		''' Initializes a new instance of the JavaScriptClassificationTypeProvider class.
		'''</summary>
		Public Sub New()
			' Passing Nothing sends the call to the other constructor, which then falls back to
			' the ambient registry.
			Me.New(Nothing)
		End Sub
		
		'''<summary>
		''' Initializes a new instance of the JavaScriptClassificationTypeProvider class.
		'''</summary>
		Public Sub New(targetRegistry As ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyleRegistry)
			' A supplied registry wins; otherwise the shared ambient registry is used, so all
			' providers built with the parameterless constructor register into that one registry.
			If targetRegistry IsNot Nothing Then
				registryValue = targetRegistry
			Else
				registryValue = ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.AmbientHighlightingStyleRegistry.Instance
			End If
		End Sub
		
		'''<summary>
		''' Gets the BuiltIn classification type.
		'''</summary>
		Public ReadOnly Property BuiltIn() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.BuiltIn
			Get
				' The registry is consulted only on the first read; after that the cached field is
				' returned, even if the registry's contents change later.
				If builtInValue Is Nothing Then
					Const classificationTypeKey As String = "BuiltIn"
					' If a type already exists under this key, for example one registered by
					' another provider sharing the registry, it is reused as is and the default
					' style below is never applied.
					builtInValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If builtInValue Is Nothing Then
						' Key and description are both "BuiltIn", and the new type is registered
						' together with its style in the next step so the two stay paired.
						builtInValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "BuiltIn")
						' Color.FromArgb(255, 0, 0, 255) is opaque blue, passed as the first brush
						' argument; the remaining style arguments are Nothing or no line style.
						Me.Registry.Register(builtInValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle(New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(CType(255, Byte), CType(0, Byte), CType(0, Byte), CType(255, Byte))), Nothing, Nothing, Nothing, ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleLineStyle.None, Nothing))
					End If
				End If
				Return builtInValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the Comment classification type.
		'''</summary>
		Public ReadOnly Property Comment() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.Comment
			Get
				If commentValue Is Nothing Then
					Const classificationTypeKey As String = "Comment"
					' Same lookup-then-create pattern as BuiltIn; a "Comment" type already in the
					' registry takes precedence over the green default below.
					commentValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If commentValue Is Nothing Then
						commentValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "Comment")
						' FromArgb(255, 0, 128, 0) gives an opaque green brush.
						Me.Registry.Register(commentValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle(New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(CType(255, Byte), CType(0, Byte), CType(128, Byte), CType(0, Byte))), Nothing, Nothing, Nothing, ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleLineStyle.None, Nothing))
					End If
				End If
				Return commentValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the Delimiter classification type.
		'''</summary>
		Public ReadOnly Property Delimiter() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.Delimiter
			Get
				If delimiterValue Is Nothing Then
					Const classificationTypeKey As String = "Delimiter"
					delimiterValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If delimiterValue Is Nothing Then
						delimiterValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "Delimiter")
						' Delimiter is registered with a parameterless HighlightingStyle, so no
						' brush is set here, unlike the colored types.
						Me.Registry.Register(delimiterValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle())
					End If
				End If
				Return delimiterValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the Identifier classification type.
		'''</summary>
		Public ReadOnly Property Identifier() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.Identifier
			Get
				If identifierValue Is Nothing Then
					Const classificationTypeKey As String = "Identifier"
					identifierValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If identifierValue Is Nothing Then
						identifierValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "Identifier")
						' Identifier, like Delimiter and Number, gets an empty style rather than a
						' color.
						Me.Registry.Register(identifierValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle())
					End If
				End If
				Return identifierValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the Keyword classification type.
		'''</summary>
		Public ReadOnly Property Keyword() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.Keyword
			Get
				If keywordValue Is Nothing Then
					Const classificationTypeKey As String = "Keyword"
					keywordValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If keywordValue Is Nothing Then
						keywordValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "Keyword")
						' Keyword uses the same opaque blue as BuiltIn, FromArgb(255, 0, 0, 255),
						' so the two look alike unless the registry already held a different style
						' for one of them.
						Me.Registry.Register(keywordValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle(New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(CType(255, Byte), CType(0, Byte), CType(0, Byte), CType(255, Byte))), Nothing, Nothing, Nothing, ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleLineStyle.None, Nothing))
					End If
				End If
				Return keywordValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the Number classification type.
		'''</summary>
		Public ReadOnly Property Number() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.Number
			Get
				If numberValue Is Nothing Then
					Const classificationTypeKey As String = "Number"
					numberValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If numberValue Is Nothing Then
						numberValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "Number")
						' Number is registered without a color, the same as Delimiter and
						' Identifier.
						Me.Registry.Register(numberValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle())
					End If
				End If
				Return numberValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the Operator classification type.
		'''</summary>
		Public ReadOnly Property [Operator]() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.[Operator]
			Get
				If operatorValue Is Nothing Then
					Const classificationTypeKey As String = "Operator"
					operatorValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If operatorValue Is Nothing Then
						operatorValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "Operator")
						' FromArgb(255, 0, 0, 192) is a darker blue than BuiltIn and Keyword,
						' because the blue channel is 192 rather than 255.
						Me.Registry.Register(operatorValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle(New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(CType(255, Byte), CType(0, Byte), CType(0, Byte), CType(192, Byte))), Nothing, Nothing, Nothing, ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleLineStyle.None, Nothing))
					End If
				End If
				Return operatorValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the Prompt classification type.
		'''</summary>
		Public ReadOnly Property Prompt() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.Prompt
			Get
				If promptValue Is Nothing Then
					Const classificationTypeKey As String = "Prompt"
					promptValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If promptValue Is Nothing Then
						promptValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "Prompt")
						' Unlike the other styles, Prompt's yellow brush, FromArgb(255, 255, 255,
						' 0), is passed as the second constructor argument while the first is
						' Nothing.
						Me.Registry.Register(promptValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle(Nothing, New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte), CType(0, Byte))), Nothing, Nothing, ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleLineStyle.None, Nothing))
					End If
				End If
				Return promptValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the String classification type.
		'''</summary>
		Public ReadOnly Property [String]() As ActiproSoftware.Text.IClassificationType Implements IJavaScriptClassificationTypeProvider.[String]
			Get
				If stringValue Is Nothing Then
					Const classificationTypeKey As String = "String"
					stringValue = Me.Registry.GetClassificationType(classificationTypeKey)
					If stringValue Is Nothing Then
						stringValue = New ActiproSoftware.Text.Implementation.ClassificationType(classificationTypeKey, "String")
						' FromArgb(255, 128, 0, 0) gives an opaque dark red brush.
						Me.Registry.Register(stringValue, New ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation.HighlightingStyle(New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(CType(255, Byte), CType(128, Byte), CType(0, Byte), CType(0, Byte))), Nothing, Nothing, Nothing, ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.HighlightingStyleLineStyle.None, Nothing))
					End If
				End If
				Return stringValue
			End Get
		End Property
		
		'''<summary>
		''' Gets the registry where classification types are registered.
		'''</summary>
		Public ReadOnly Property Registry() As ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyleRegistry
			Get
				' Returns the registry chosen in the constructor; every getter goes through this
				' property rather than the field.
				Return Me.registryValue
			End Get
		End Property
		
		'''<summary>
		''' Registers all supplied classification types with the registry indicated by the Registry property.
		'''</summary>
		Public Function RegisterAll() As System.Collections.Generic.IEnumerable(Of ActiproSoftware.Text.IClassificationType)
			' Reading each property is what registers any type not yet in the registry. The array
			' lists all nine in a fixed order and is built anew on every call, while the types in
			' it are the cached instances.
			Return New ActiproSoftware.Text.IClassificationType() {Me.BuiltIn, Me.Comment, Me.Delimiter, Me.Identifier, Me.Keyword, Me.Number, Me.[Operator], Me.Prompt, Me.[String]}
		End Function
	End Class
End Namespace
