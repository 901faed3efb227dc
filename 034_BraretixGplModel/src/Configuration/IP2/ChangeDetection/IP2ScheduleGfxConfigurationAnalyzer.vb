' Restricts the inherited configuration analysis to BACnet schedule resources and extends its JSON
' diff rules: properties whose path ends in ".$value" are skipped, and both the special-events and
' the weekly transitions arrays are compared as keyed collections.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2ScheduleGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetScheduleResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            ' Base rules go in first, so these schedule rules follow them in the Rules list.
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' special events tagged "$value"
            diffAnalyzer.Rules.Add(New JsonDiffIgnoreRule(New JsonDiffRegExPath("\.\$value$")))

            ' Ignore order of special events
            diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.special-events$")))

            ' Ignore order of weekly transitions
            diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.transitions$")))
        End Sub
#End Region
    End Class
End Namespace
