' Claims IP2BacnetLightOutputResource and its subclasses, since IsAssignableFrom also matches
' derived types, and keeps the inherited diff rules unchanged.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2LightOutputGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
