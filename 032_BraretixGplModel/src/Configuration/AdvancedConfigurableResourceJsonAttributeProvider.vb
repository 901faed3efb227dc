' Fixes the attribute provider's generic parameter to IJsonAttribute for JSON subclasses.
Imports Braretix.Shared.Properties

Namespace Configuration
	Public MustInherit Class AdvancedConfigurableResourceJsonAttributeProvider
		Inherits AdvancedConfigurableResourceAttributeProvider(Of IJsonAttribute)
	End Class
End Namespace
