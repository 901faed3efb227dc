Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines a SmartSense Value data source type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseValueDataSourceType

        ''' <summary>
        ''' Internal is 0, the value of an unset field of this type.
        ''' </summary>
        <Description("Internal")>
        Internal = &H0

        <Description("Resource")>
        Resource = &H1

        <Description("Program")>
        Program = &H2

    End Enum

End Namespace
