' Answers true in CanAnalyze for IP2BacnetLightAndSunblindModuleInputResource and types derived
' from it, and false for any other type; diffing itself is left to
' IP2ResourceGfxConfigurationAnalyzer.
Imports System.Reflection
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2LightSunblindInputGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(resourceType)
    End Function
End Class
End Namespace
