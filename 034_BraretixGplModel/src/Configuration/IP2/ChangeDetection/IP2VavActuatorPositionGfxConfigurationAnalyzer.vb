' Sets up change detection for VAV actuator position resources. CanAnalyze selects the type, and
' SetupDiffRules adds float-compare rules after the inherited ones. The signal, offset, limit,
' pressure, default-value and lookup-table fields use a fixed 4 decimals. Cov-increment and the
' analog alarm's high-limit, low-limit and deadband use the decimal count that
' NumericPrecisionAttribute reports for those properties.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
''' <summary>
''' Position resources use the same float rules as diff pressure. The one difference is that
''' cov-increment takes its precision from the resource's own property.
''' </summary>
Public Class IP2VavActuatorPositionGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    ''' <summary>
    ''' Accepts IP2VavActuatorPositionResource and any derived type, since IsAssignableFrom also
    ''' matches subclasses. The cast in SetupDiffRules depends on this check.
    ''' </summary>
    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(resourceType)
    End Function

    ''' <summary>
    ''' The base rules come first. Fixed fields compare to 4 decimals, so 0.12340001 equals 0.1234.
    ''' </summary>
    Protected Overrides Sub SetupDiffRules(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource)
        ' The offset pattern needs a dot directly before offset, so resource.offset matches it but
        ' resource.signal-offset does not. Signal-offset is instead covered by its own rule, added
        ' before it.
        MyBase.SetupDiffRules(diffAnalyzer, resource)

        ' CType throws if the resource is not a position resource, so this cast holds only for
        ' types that CanAnalyze accepted. The lookup-table rules match any index:
        ' lookup-table[0].x and lookup-table[15].y both compare to 4 decimals. When
        ' AlarmProperty.Value is not a BacnetIPAnalogAlarm, the alarm rules pass Nothing to
        ' GetNumberOfDecimals.
        Dim positionResource As IP2VavActuatorPositionResource = CType(resource, IP2VavActuatorPositionResource)

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.signal-offset
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-offset$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.signal-low-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-low-limit$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.signal-high-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-high-limit$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.offset
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.offset$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.minimum
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.minimum$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.maximum
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.maximum$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.min-pres-value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.min-pres-value$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.max-pres-value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.max-pres-value$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.default-value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.default-value$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.cov-increment
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(positionResource.CovIncrement)))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.lookup-table[].x
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.lookup-table\[\d+\]\.x$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.lookup-table[].y
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.lookup-table\[\d+\]\.y$"), 4))

        'resource.alarm
        Dim bacnetIPAnalogAlarm As IP.BacnetIPAnalogAlarm = TryCast(positionResource.AlarmProperty.Value, IP.BacnetIPAnalogAlarm)

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.alarm.high-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.HighLimit, ObjectProperty))))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.alarm.low-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.LowLimit, ObjectProperty))))

        'braretix/ipci/io-objects/vel-v-act-3p/resource:11xxx.alarm.deadband
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.DeadBand, ObjectProperty))))
    End Sub
End Class
End Namespace
