' Claims IP2BacnetSunblindOutputResource and subclasses; the output object resource is matched by
' a separate analyzer unless it derives from this type.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2SunblindOutputGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
