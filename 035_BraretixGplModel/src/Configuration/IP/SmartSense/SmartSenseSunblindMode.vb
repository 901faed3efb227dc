' Sunblind control modes: values 0 to 2 select translation alone or with 90- or 180-degree
' rotation, while ByGroup and None use the negative values -1 and -2.
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines the available SmartSense sunblind control modes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseSunblindMode

        <Description("By group")> ByGroup = -1
        <Description("Translation")> Translation = 0
        <Description("Translation & Rotation 90 deg")> TranslationRotation90 = 1
        <Description("Translation & Rotation 180 deg")> TranslationRotation180 = 2
        <Description("None")> None = -2

    End Enum


End Namespace
