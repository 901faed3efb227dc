Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Shared.Json

Namespace Configuration.IP2.EnOcean.ChangeDetection
    ''' <summary>
    ''' Sets up the change-detection rules used when comparing an IP2 EnOcean device's JSON
    ''' configuration.
    ''' </summary>
    Public Class IP2EnOceanDeviceGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2EnOceanDeviceResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            Dim eoResource = DirectCast(resource, IP2EnOceanDeviceResource)

            'Max receive time is normally an integer, so no need for accuracy here.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.max-receive-time$"), 0))

            ' Points are compared as a keyed collection, so they are matched by key and not by
            ' position.
            diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.points$")))

            'Default value of an EnOcean Point is always created. The value is stored on 6 digit, we lower the compare accuracy to avoid false positive.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.points\..+\.default-value$"), 4))
            ' Offset, min range and max range use the same four-digit accuracy as the default
            ' value.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.points\..+\.offset$"), 4))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.points\..+\.min-range$"), 4))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.points\..+\.max-range$"), 4))
        End Sub
    End Class
End Namespace
