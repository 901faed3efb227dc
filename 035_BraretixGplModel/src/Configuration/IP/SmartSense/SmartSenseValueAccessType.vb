Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines the access right on the value.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseValueAccessType

        <Description("Read Only")>
        Read = &H1

        <Description("Write Only")>
        Write = &H2

        ''' <summary>
        ''' ReadWrite equals Read Or Write (1 Or 2 = 3). No member has the value 0.
        ''' </summary>
        <Description("Read Write")>
        ReadWrite = &H3

    End Enum


End Namespace
