' Fixes the attribute provider's generic parameter to IXmlAttribute for XML subclasses.
Imports Braretix.Shared.Properties

Namespace Configuration
	Public MustInherit Class AdvancedConfigurableResourceXmlAttributeProvider
		Inherits AdvancedConfigurableResourceAttributeProvider(Of IXmlAttribute)
	End Class
End Namespace
