' Shared base for the light and sunblind group providers; it adds nothing to the ownable-component
' provider.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Configuration.IP2.Synchronization.SmartSense
Public Class IP2SmartSenseGroupJsonAttributeProvider
    Inherits IP2SmartSenseEntityOwnableComponentJsonAttributeProvider


End Class
End Namespace
