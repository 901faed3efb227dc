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

    End Enum


End Namespace
