Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic

Namespace Properties

	''' <summary>
	''' Interface for classes containing related properties validators.
	''' </summary>
	Public Interface IRelatedPropertiesValidatorContainer

		''' <summary>
		''' Gets the list of related properties validators.
		''' </summary>
		''' <returns>List of related properties validators</returns>
		Function GetRelatedPropertiesValidators() As List(Of IRelatedPropertiesValidator)

	End Interface
End Namespace
