' Accepts IP2BacnetSunblindOutputObjectResource and its subclasses, using the inherited analyzer's
' diff setup unchanged.
Namespace Configuration.IP2.ChangeDetection
Public Class IP2SunblindOutputObjectGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
