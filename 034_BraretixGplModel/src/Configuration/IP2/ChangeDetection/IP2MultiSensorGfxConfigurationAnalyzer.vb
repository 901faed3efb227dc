' Selects IP2MultiSensorResource and derived types for analysis, adding no rules beyond those set
' up by IP2ResourceGfxConfigurationAnalyzer.
Imports System.Reflection
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2MultiSensorGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2MultiSensorResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
