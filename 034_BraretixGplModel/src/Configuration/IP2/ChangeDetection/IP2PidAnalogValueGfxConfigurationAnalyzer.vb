' Accepts PID analog value resources for graphics-configuration change detection and, after the
' inherited diff rules, adds a float comparison for cov-increment keys whose decimal count is read
' from the precision attribute of the resource's CovIncrement.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2PidAnalogValueGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetPidAnalogValueResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' The cast throws for any resource that CanAnalyze would reject, so only accepted
            ' resources may be passed in.
            Dim iop2PidAvResource = CType(resource, IP2BacnetPidAnalogValueResource)

            ' The precision for cov-increment comes from the decimals declared on the resource's
            ' CovIncrement.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2PidAvResource.CovIncrement)))
        End Sub
#End Region
    End Class
End Namespace
