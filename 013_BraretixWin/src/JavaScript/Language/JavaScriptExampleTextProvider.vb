' Returns a fixed JavaScript snippet through the library's example-text interface; the class has
' no state, so every read builds the same string.
Option Strict On
Option Explicit On

Namespace JavaScript.Language
	
	'''<summary>
	''' Provides example text for a language.
	'''</summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "16.1.633.0")> _
	Public Class JavaScriptExampleTextProvider
		Implements ActiproSoftware.Text.IExampleTextProvider
		
		'''<summary>
		''' Gets the example text.
		'''</summary>
		Public ReadOnly Property ExampleText() As String Implements ActiproSoftware.Text.IExampleTextProvider.ExampleText
			Get
				' Lines are joined with Environment.NewLine and indented with tabs, and the text
				' opens with a blank line and ends with two spaces. The final call traces as
				' Increment(1) = 2, then 2 * 2 = 4, which matches its inline comment.
				Return Environment.NewLine +
					"/*" + Environment.NewLine +
					vbTab + "JavaScript" + Environment.NewLine +
					"*/" + Environment.NewLine +
					Environment.NewLine +
					"function Add(x, y) {" + Environment.NewLine +
					vbTab + "return x + y;" + Environment.NewLine +
					"}" + Environment.NewLine +
					Environment.NewLine +
					"function Increment(x) {" + Environment.NewLine +
					vbTab + "return (x + 1);" + Environment.NewLine +
					"}" + Environment.NewLine +
					Environment.NewLine +
					"function IncrementAndMultiply(x, y) {" + Environment.NewLine +
					vbTab + "// This function calls another function" + Environment.NewLine +
					vbTab + "let result = Increment(x);" + Environment.NewLine +
					vbTab + "return result * y;" + Environment.NewLine +
					"}" + Environment.NewLine +
					Environment.NewLine +
					"IncrementAndMultiply(1,2); // Should yield 4" + Environment.NewLine +
					Environment.NewLine +
					"  "
			End Get
		End Property
	End Class
End Namespace
