' SmartVue register kinds valued 0 to 10 in listed order; the first six carry display
' Descriptions.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum SmartVueRegisterType
        <Description("Value")>
        Value

        <Description("Enumeration")>
        Enumeration

        <Description("Text value")>
        [String]

        <Description("Date or time")>
        [DateTime]

        <Description("Delay")> Delay

        <Description("Enumeration validity")>
        EnumValidityBitField
        ' Bacnet configurator names
        AnalogInput
        ''' <summary>
        ''' Members from AnalogInput on have no Description; AnalogInput is 6, so this one is 7.
        ''' </summary>
        EnumerationList
        LimitCosseur
        StaticEnumeration
        Validity
    End Enum

End Namespace
