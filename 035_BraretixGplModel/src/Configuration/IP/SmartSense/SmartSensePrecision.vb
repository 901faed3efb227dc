Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines the available real value decimal precision for SmartSense.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSensePrecision

        ''' <summary>
        ''' Auto is 7, outside the 0 to 4 range. It is not a decimal count, while the other values
        ''' equal their number of decimals.
        ''' </summary>
        <Description("Auto")>
        Auto = 7

        <Description("0")>
        Zero = 0

        <Description("1")>
        One = 1

        <Description("2")>
        Two = 2

        <Description("3")>
        Three = 3

        <Description("4")>
        Four = 4
        ''' <summary>
        ''' Not decimal counts either: the value is left as it is, or shown in tenths or whole
        ''' degrees Fahrenheit.
        ''' </summary>
        <Description("No action")>
        NoAction = 8
        <Description("0.1 F")>
        TenthFahrenheit = 9
        <Description("1 F")>
        WholeFahrenheit = 10

    End Enum


End Namespace
