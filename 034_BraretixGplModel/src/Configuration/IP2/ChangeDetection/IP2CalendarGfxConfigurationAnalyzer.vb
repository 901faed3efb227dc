' Restricts the inherited configuration analysis to BACnet calendar resources and their subtypes,
' and extends its JSON diff rules: properties whose path ends in ".$value" are skipped, and the
' date-list array is compared as a keyed collection instead of by position.
Imports System
Imports System.Collections.Generic
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2CalendarGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetCalendarResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            ' Base rules go in first, so the calendar rules follow them in the Rules list.
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' date-list entries tagged "$value"
            diffAnalyzer.Rules.Add(New JsonDiffIgnoreRule(New JsonDiffRegExPath("\.\$value$")))

            ' Ignore order of calendar entries in date-list
            diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.date-list$")))
        End Sub
#End Region
    End Class
End Namespace
