' Accepts IP2BacnetLightAndSunblindModuleResource; the input resource of the same module gets its
' own analyzer, because IsAssignableFrom only matches this type and its subclasses.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2LightSunblindModuleGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
