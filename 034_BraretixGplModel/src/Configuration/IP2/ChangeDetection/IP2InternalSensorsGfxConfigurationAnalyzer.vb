' Accepts IP2InternalSensorsResource and any subclass of it for change analysis; everything else,
' including how the diff is done, comes unchanged from IP2ResourceGfxConfigurationAnalyzer.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2InternalSensorsGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2InternalSensorsResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
