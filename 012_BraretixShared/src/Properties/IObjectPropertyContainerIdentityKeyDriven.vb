Imports Braretix.Shared.Identity

Namespace Properties
	''' <summary>
	''' A property container whose identity key is made from some of its properties.
	''' </summary>
	Public Interface IObjectPropertyContainerIdentityKeyDriven
		Inherits IIdentityKeyDriven

		Function GetKeyRelatedProperties() As List(Of ObjectProperty)

	End Interface
End Namespace
