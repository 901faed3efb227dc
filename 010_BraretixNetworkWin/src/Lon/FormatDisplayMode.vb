Namespace Lon

    ''' <summary>
    ''' Describes the type of format to display by a device template view.
    ''' </summary>
    <System.Flags()> _
    Public Enum FormatDisplayMode As Integer

        ''' <summary>
        ''' Displays network variable formats.
        ''' </summary>
        NetworkVariables = 1

        ''' <summary>
        ''' Displays configuration property formats.
        ''' </summary>
        ConfigurationProperties = 2

        ''' <summary>
        ''' Displays both format types (that is, network variables and configuration properties).
        ''' </summary>
        Both = FormatDisplayMode.NetworkVariables Or FormatDisplayMode.ConfigurationProperties

    End Enum

End Namespace
