' Restricts the inherited configuration analysis to Modbus device resources and adds three JSON
' diff rules. The request-throttle value is compared as a float to the number of decimals declared
' for the device's Throttle, points are matched as a keyed collection, and each point's
' default-value is compared to 4 decimals.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2ModbusDeviceGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2ModbusDeviceResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' Any resource that is not a Modbus device makes this cast throw InvalidCastException.
            Dim modbusDevice As IP2ModbusDeviceResource = CType(resource, IP2ModbusDeviceResource)

            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.request-throttle$"), NumericPrecisionAttribute.GetNumberOfDecimals(modbusDevice.Throttle)))
            diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.points$")))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.points\..+\.default-value$"), 4))
        End Sub
#End Region
    End Class
End Namespace
