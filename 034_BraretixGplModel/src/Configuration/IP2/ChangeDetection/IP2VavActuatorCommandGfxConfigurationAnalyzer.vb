' Sets up change detection for VAV actuator command resources. CanAnalyze picks the type, and
' SetupDiffRules appends float-compare rules to the analyzer after the inherited ones.
' Cov-increment, default-value and the three analog alarm values take their decimal count from
' NumericPrecisionAttribute on the matching resource property. Minimum, maximum, period,
' cool-down-time and warm-up-time are fixed at 4 decimals.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
''' <summary>
''' Command resources have no signal or lookup-table fields. Their rule set is smaller and partly
''' driven by property precision.
''' </summary>
Public Class IP2VavActuatorCommandGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    ''' <summary>
    ''' Accepts IP2VavActuatorCommandResource and any derived type, as IsAssignableFrom also matches
    ''' subclasses.
    ''' </summary>
    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(resourceType)
    End Function

    ''' <summary>
    ''' Each pattern anchors on a dot plus the field name at the end of the path. For example,
    ''' \.minimum$ matches resource.minimum but not a key such as pres-minimum. Under a 4-decimal
    ''' rule, a period of 12.00001 and one of 12.0 count as equal.
    ''' </summary>
    Protected Overrides Sub SetupDiffRules(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource)
        ' The base rules are added before the command-specific ones. If AlarmProperty.Value is not
        ' a BacnetIPAnalogAlarm, the three alarm rules pass Nothing to GetNumberOfDecimals.
        MyBase.SetupDiffRules(diffAnalyzer, resource)

        ' The cast holds only for types that CanAnalyze accepts.
        Dim commandResource As IP2VavActuatorCommandResource = CType(resource, IP2VavActuatorCommandResource)

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.cov-increment
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"), NumericPrecisionAttribute.GetNumberOfDecimals(commandResource.CovIncrement)))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.minimum
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.minimum$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.maximum
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.maximum$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.default-value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.default-value$"), NumericPrecisionAttribute.GetNumberOfDecimals(commandResource.DefaultValue)))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.period
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.period$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.cool-down-time
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cool-down-time$"), 4))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.warm-up-time
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.warm-up-time$"), 4))

        'resource.alarm
        Dim bacnetIPAnalogAlarm As IP.BacnetIPAnalogAlarm = TryCast(commandResource.AlarmProperty.Value, IP.BacnetIPAnalogAlarm)

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.alarm.high-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.HighLimit, ObjectProperty))))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.alarm.low-limit
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.LowLimit, ObjectProperty))))

        'braretix/ipci/io-objects/vel-v-act-3p-cmd/resource:11xxx.alarm.deadband
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"), NumericPrecisionAttribute.GetNumberOfDecimals(CType(bacnetIPAnalogAlarm?.DeadBand, ObjectProperty))))
    End Sub
End Class
End Namespace
