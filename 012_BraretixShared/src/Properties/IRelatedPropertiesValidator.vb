Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic

Namespace Properties
	''' <summary>
	''' Interface for classes performing validation over a group of properties.
	''' </summary>
	Public Interface IRelatedPropertiesValidator : Inherits IValidatable

		''' <summary>
		''' Gets the properties that are validated by this object
		''' </summary>
		''' <returns>List of related properties</returns>
		Function GetRelatedProperties() As List(Of ObjectProperty)

	End Interface
End Namespace
