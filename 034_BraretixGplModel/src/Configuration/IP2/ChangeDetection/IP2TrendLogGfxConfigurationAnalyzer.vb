' Accepts trend log resources for graphics-configuration change detection and, after the inherited
' diff rules, adds one float comparison rule for client COV increment keys.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2TrendLogGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetTrendLogResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' The cast throws for any resource that CanAnalyze would reject; the precision for
            ' client-cov-increment is read from the resource's CovIncrement property, whose name
            ' differs from the key.
            Dim iop2TimerResource = CType(resource, IP2BacnetTrendLogResource)

            ' The pattern is anchored with $, so only keys ending in client-cov-increment get this
            ' precision.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.client-cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2TimerResource.CovIncrement)))
        End Sub
#End Region
    End Class
End Namespace
