' Restricts the inherited configuration analysis to SmartVue module resources and their subtypes;
' with no SetupDiffRules override, the inherited diff rules apply as they are.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2SmartVueModuleGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2SmartVueModuleResource).IsAssignableFrom(resourceType)
        End Function
#End Region
    End Class
End Namespace
