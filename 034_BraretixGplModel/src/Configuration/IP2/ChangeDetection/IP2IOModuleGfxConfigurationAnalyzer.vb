' Accepts IO module resources for graphics-configuration change detection and adds one rule to the
' inherited diff rules: the configured module type id compares ignoring case.
Imports System
Imports Braretix.Shared.Json

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2IOModuleGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetIOModuleResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            ' Inherited rules go in first; the case rule is appended after them.
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' The module type id is compared ignoring case.
            diffAnalyzer.Rules.Add(New JsonDiffCaseInsensitiveCompareRule(New JsonDiffRegExPath("\.configured-module-type-id$")))
        End Sub
#End Region
    End Class
End Namespace
