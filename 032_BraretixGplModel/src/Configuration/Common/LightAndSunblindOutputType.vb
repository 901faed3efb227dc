' Light and sunblind output types numbered from 1; the implicit members run 2 to 7, so Light DALI
' is 5 and PWM continues at 8.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum LightAndSunblindOutputType
        <Description("Light 230V")>
        Light230V = 1

        <Description("Light Dimming 0-10V")>
        LightDimming0_10V

        <Description("Sunblind 230V")>
        Sunblind230V

        <Description("Sunblind 12-24V")>
        Sunblind12_24V

        <Description("Light DALI")>
        LightDALI

        <Description("Sunblind SMI 230V")>
        SunblindSMI230V

        <Description("Sunblind SMI 12-24V")>
        SunblindSMI12_24V

        <Description("Light Dimming PWM")>
        PWM = 8

        <Description("All")>
        All = 9
        ''' <summary>
        ''' Rgb has no Description attribute, unlike every other member here.
        ''' </summary>
        Rgb = 10
    End Enum
End Namespace
