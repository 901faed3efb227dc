' Tunes change detection for multi-sensor BACnet object resources. Once CanAnalyze accepts the
' type, SetupDiffRules appends float-compare rules after the inherited ones. The decimal count for
' each rule comes from NumericPrecisionAttribute on a specific property: the resource's
' cov-increment, or the high-limit, low-limit and deadband of its analog alarm. The comparison
' tolerance therefore follows the precision each of those properties declares.
Imports System.Reflection
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
''' <summary>
''' Multi-sensor object rules take their precision from the resource's declared properties rather
''' than fixed decimals.
''' </summary>
Public Class IP2MultiSensorObjectGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    ''' <summary>
    ''' Matches IP2MultiSensorBacnetObjectResource and its subclasses, and SetupDiffRules depends on
    ''' this check for its cast.
    ''' </summary>
    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(resourceType)
    End Function

    ''' <summary>
    ''' The alarm patterns end in high-limit, low-limit and deadband with no alarm prefix, so any
    ''' path ending in those names is compared at the alarm property's precision. When
    ''' AlarmProperty.Value is not a BacnetIPAnalogAlarm, TryCast yields Nothing, and Nothing is
    ''' what GetNumberOfDecimals receives for all three alarm rules.
    ''' </summary>
    Protected Overrides Sub SetupDiffRules(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource)
        MyBase.SetupDiffRules(diffAnalyzer, resource)

        ' The cast holds only for types accepted by CanAnalyze.
        Dim multiSensorObjectResource As IP2MultiSensorBacnetObjectResource = CType(resource, IP2MultiSensorBacnetObjectResource)

        'braretix/ipci/io-objects/multi-sensor/resource:11xx1.cov-increment
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(multiSensorObjectResource.CovIncrement)))

        'resource.alarm
        Dim bacnetIPAnalogAlarm As IP.BacnetIPAnalogAlarm = TryCast(multiSensorObjectResource.AlarmProperty.Value, IP.BacnetIPAnalogAlarm)

        'braretix/ipci/io-objects/multi-sensor/resource:11xx1.alarm.high-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.HighLimit, ObjectProperty))))

        'braretix/ipci/io-objects/multi-sensor/resource:11xx1.alarm.low-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.LowLimit, ObjectProperty))))

        'braretix/ipci/io-objects/multi-sensor/resource:11xx1.alarm.deadband
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.DeadBand, ObjectProperty))))
    End Sub
End Class
End Namespace
