' Compares stored and current configuration JSON for VAV differential-pressure resources without
' reporting changes that lie below each value's precision. CanAnalyze admits only
' IP2VavDiffPressureResource and its subclasses, and SetupDiffRules relies on that, casting the
' resource directly. The base rules go in first; then float rules keyed on path suffixes are
' appended to the analyzer's rule list. Most values compare to 4 decimals and cov-increment to 7.
' The alarm limits take their precision from the resource's own alarm properties, so the tolerance
' follows that alarm's declared precision.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
Public Class IP2VavDiffPressureGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(resourceType)
    End Function

    ''' <summary>
    ''' Every pattern is anchored with a leading escaped dot, so a whole key name must match: a path
    ''' ending in ".signal-offset" matches "\.signal-offset$" but not "\.offset$", because the
    ''' character before "offset" there is a hyphen, not a dot. The lookup-table rules match any
    ''' index, such as ".lookup-table[3].x".
    ''' </summary>
    Protected Overrides Sub SetupDiffRules(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource)
        ' The base rules are added first, so the rules below extend the inherited set rather than
        ' replacing it.
        MyBase.SetupDiffRules(diffAnalyzer, resource)

        ' CType throws InvalidCastException for any other resource type, so this method depends on
        ' receiving a resource that CanAnalyze accepted. The alarm is read with TryCast, and the
        ' null-conditional member access passes Nothing on to GetNumberOfDecimals when the alarm
        ' is not an IP.BacnetIPAnalogAlarm.
        Dim diffPressureResource As IP2VavDiffPressureResource = CType(resource, IP2VavDiffPressureResource)

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.signal-offset
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-offset$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.signal-low-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-low-limit$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.signal-high-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-high-limit$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.offset
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.offset$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.minimum
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.minimum$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.maximum
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.maximum$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.min-pres-value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.min-pres-value$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.max-pres-value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.max-pres-value$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.default-value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.default-value$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.cov-increment
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), 7))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.lookup-table[].x
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.lookup-table\[\d+\]\.x$"), 4))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.lookup-table[].y
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.lookup-table\[\d+\]\.y$"), 4))

        'resource.alarm
        Dim bacnetIPAnalogAlarm As IP.BacnetIPAnalogAlarm = TryCast(diffPressureResource.AlarmProperty.Value, IP.BacnetIPAnalogAlarm)

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.alarm.high-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.HighLimit, ObjectProperty))))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.alarm.low-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.LowLimit, ObjectProperty))))

        'braretix/ipci/io-objects/vel-v-diffpr/resource:11xxx.alarm.deadband
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.DeadBand, ObjectProperty))))
    End Sub
End Class
End Namespace
