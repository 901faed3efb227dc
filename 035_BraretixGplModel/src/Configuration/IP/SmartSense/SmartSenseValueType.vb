Imports System.ComponentModel

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Defines the different value types.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseValueType

        ''' <summary>
        ''' Numeric is implicitly 0, so it is the default value.
        ''' </summary>
        <Description("Numeric value")>
        Numeric

        <Description("Enumeration")>
        Enumeration

    End Enum

End Namespace
