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

        ''' <summary>
        ''' IP2 data sources (values guessed: no file settles them). A global value is bound to a device
        ''' resource, a RAM value is not; Standard values are written as global values, EngineerLocal
        ''' ones as local values.
        ''' </summary>
        <Description("Global value")>
        GlobalValue = &H3

        <Description("RAM value")>
        RamValue = &H4

        <Description("Standard")>
        Standard = &H5

        <Description("Engineer local")>
        EngineerLocal = &H6

    End Enum

End Namespace
