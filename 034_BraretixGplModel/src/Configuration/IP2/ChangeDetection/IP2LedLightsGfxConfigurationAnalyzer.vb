' Routes IP2LedLightsResource, or any type derived from it, to the inherited
' IP2ResourceGfxConfigurationAnalyzer diff logic without adding rules.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2LedLightsGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2LedLightsResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
