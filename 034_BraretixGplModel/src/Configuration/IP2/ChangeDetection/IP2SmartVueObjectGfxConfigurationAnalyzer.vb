' Restricts the inherited configuration analysis to SmartVue BACnet object resources and adds
' float-compare rules for cov-increment and for the analog alarm's high-limit, low-limit and
' deadband. Each rule uses the number of decimals declared on the matching resource property, so
' the comparison works at that property's own precision.
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2SmartVueObjectGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' Any resource of another type makes this cast throw InvalidCastException.
            Dim iop2SVObjectResource = CType(resource, IP2SmartVueBacnetObjectResource)

            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(iop2SVObjectResource.CovIncrement)))

            ' TryCast yields Nothing when the alarm value is not an analog alarm. The ?. accesses
            ' below then pass Nothing to GetNumberOfDecimals, and all three limit rules are still
            ' added with the precision it returns for Nothing.
            Dim ip2Alarm As BacnetIPAnalogAlarm = TryCast(iop2SVObjectResource.AlarmProperty.Value, BacnetIPAnalogAlarm)
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(ip2Alarm?.HighLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(ip2Alarm?.LowLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"), NumericPrecisionAttribute.GetNumberOfDecimals(ip2Alarm?.DeadBand)))
        End Sub
#End Region
    End Class
End Namespace
