' Supplies the change-detection rules for SmartSense object resources. It accepts any resource
' type assignable to IP2SmartSenseObjectResource. After the base rules, it adds a float comparison
' for JSON paths ending in .cov-increment, using the number of decimals read from the resource's
' CovIncrement.
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection.SmartSense

    Public Class IP2SmartSenseObjectGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            ' IsAssignableFrom also accepts types derived from IP2SmartSenseObjectResource.
            Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(resourceType)
        End Function

        ''' <summary>
        ''' The cast below assumes CanAnalyze was checked first, because a resource of another type
        ''' would make CType throw.
        ''' </summary>
        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            ' Call base method to setup the default analyzers
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' Add additional analyzers below
            Dim res = CType(resource, IP2SmartSenseObjectResource)

            ' Add custom rules here
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(res.CovIncrement)))
        End Sub

    End Class

End Namespace
