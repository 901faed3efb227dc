Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines the available SmartSense value update modes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseValueUpdateMode

        ''' <summary>
        ''' Values start at 1, so an unset field holding 0 matches no member.
        ''' </summary>
        <Description("On Change")>
        OnChange = 1

        <Description("On Set")>
        OnSet = 2

    End Enum

End Namespace
