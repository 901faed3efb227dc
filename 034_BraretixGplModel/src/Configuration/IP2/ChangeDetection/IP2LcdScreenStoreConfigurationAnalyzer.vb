' Accepts IP2LcdScreenResource and derived types for the store-side analysis inherited from
' IP2ResourceStoreConfigurationAnalyzer, alongside the Gfx analyzer for the same resource.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2LcdScreenStoreConfigurationAnalyzer
    Inherits IP2ResourceStoreConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2LcdScreenResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
