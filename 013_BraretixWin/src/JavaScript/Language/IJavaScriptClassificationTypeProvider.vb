Imports ActiproSoftware.Text

Namespace JavaScript.Language
   
	''' <summary>
	''' Implementers supply the IClassificationType used for each kind of token, e.g. Keyword or
	''' String, so the syntax editor can style it.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "16.1.633.0")> _
	Public Interface IJavaScriptClassificationTypeProvider
        
        ''' <summary>Gets the classification type for built-ins.</summary>
        ReadOnly Property BuiltIn() As IClassificationType
        
        ''' <summary>Gets the classification type for comments.</summary>
        ReadOnly Property Comment() As IClassificationType
        
        ''' <summary>Gets the classification type for delimiters.</summary>
        ReadOnly Property Delimiter() As IClassificationType
        
        ''' <summary>Gets the classification type for identifiers.</summary>
        ReadOnly Property Identifier() As IClassificationType
        
        ''' <summary>Gets the classification type for keywords.</summary>
        ReadOnly Property Keyword() As IClassificationType
        
        ''' <summary>Gets the classification type for numbers.</summary>
        ReadOnly Property Number() As IClassificationType
        
        ''' <summary>Gets the classification type for operators.</summary>
        ReadOnly Property [Operator]() As IClassificationType
        
        ''' <summary>Gets the classification type for prompts.</summary>
        ReadOnly Property Prompt() As IClassificationType
        
        ''' <summary>Gets the classification type for strings.</summary>
        ReadOnly Property [String]() As IClassificationType
        
	End Interface
	
End Namespace
