Imports System.Runtime.CompilerServices

Namespace Tools

	''' <summary>
	''' The text tools callers use as methods of a string.
	''' </summary>
	Public Module TextExtensions

		''' <summary>
		''' Extension form of <see cref="TextTools.SummarizeName"/>.
		''' </summary>
		<Extension()>
		Public Function SummarizeName(ByVal nameToSummarize As String) As String
			Return TextTools.SummarizeName(nameToSummarize)
		End Function

	End Module

End Namespace
