' Marks IP2LcdScreenResource and its subclasses as analyzable, and relies on
' IP2ResourceGfxConfigurationAnalyzer for all diff behaviour.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2LcdScreenGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2LcdScreenResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
