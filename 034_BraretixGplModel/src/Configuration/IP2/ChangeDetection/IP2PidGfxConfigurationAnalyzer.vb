' Accepts PID resources for graphics-configuration change detection and, after the inherited diff
' rules, adds six float comparison rules. Each rule pairs a key-suffix pattern with the decimal
' count read from the precision attribute of one resource property. Every listed numeric PID
' setting is therefore compared at the precision its property declares.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2PidGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetPidResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' The cast throws for any resource that CanAnalyze would reject.
            Dim iop2PidResource = CType(resource, IP2BacnetPidResource)

            ' The dot is part of the pattern: a key ending in .cov-increment matches, but one
            ' ending in .client-cov-increment does not, because a hyphen comes before cov.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2PidResource.CovIncrement)))

            ' The device keys and resource properties have different names: proportional-constant
            ' takes its precision from ProportionalBand, integral from IntegralTime and derivative
            ' from DerivativeTime.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.proportional-constant$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2PidResource.ProportionalBand)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.integral-constant$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2PidResource.IntegralTime)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.derivative-constant$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2PidResource.DerivativeTime)))
            ' Deadband keys take their precision from the DeadBand property.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.loop-deadband$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2PidResource.DeadBand)))

            ' Matches any key ending in .bias, at any depth.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.bias$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2PidResource.Bias)))
        End Sub
#End Region
    End Class
End Namespace
