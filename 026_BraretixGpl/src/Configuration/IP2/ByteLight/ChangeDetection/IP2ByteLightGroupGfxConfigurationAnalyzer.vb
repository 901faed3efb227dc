' Makes change detection for byte-light group resources compare certain numeric JSON fields at the
' decimal precision declared for their source properties. CanAnalyze limits the analyzer to these
' resources. SetupDiffRules keeps the inherited rules and then appends float comparison rules for
' the COV increment and for the alarm's high limit, low limit and deadband paths.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ByteLight.ChangeDetection

    Public Class IP2ByteLightGroupGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            ' IsAssignableFrom also accepts any subclass of the group resource.
            Return GetType(IP2ByteLightGroupResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            ' The base rules are registered first, so these float rules are added after them.
            MyBase.SetupDiffRules(diffAnalyzer, resource)
            Dim byteLightGroup = CType(resource, IP2ByteLightGroupResource)

            diffAnalyzer.Rules.Add(
                New JsonDiffFloatCompareRule(
                    New JsonDiffRegExPath("\.cov-increment$"),
                    NumericPrecisionAttribute.GetNumberOfDecimals(byteLightGroup.CovIncrement)))
            ' TryCast yields Nothing when the alarm is not analog, and the ?. accesses below then
            ' pass Nothing instead of throwing.
            Dim alarm = TryCast(byteLightGroup.AlarmProperty.Value, BacnetIPAnalogAlarm)
            diffAnalyzer.Rules.Add(
                New JsonDiffFloatCompareRule(
                    New JsonDiffRegExPath("\.high-limit$"),
                    NumericPrecisionAttribute.GetNumberOfDecimals(alarm?.HighLimit)))
            diffAnalyzer.Rules.Add(
                New JsonDiffFloatCompareRule(
                    New JsonDiffRegExPath("\.low-limit$"),
                    NumericPrecisionAttribute.GetNumberOfDecimals(alarm?.LowLimit)))
            diffAnalyzer.Rules.Add(
                New JsonDiffFloatCompareRule(
                    New JsonDiffRegExPath("\.deadband$"),
                    NumericPrecisionAttribute.GetNumberOfDecimals(alarm?.DeadBand)))
        End Sub
    End Class
End Namespace
