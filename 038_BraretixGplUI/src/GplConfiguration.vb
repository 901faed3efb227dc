''' <summary>
''' Configuration values of the UI.
''' </summary>
Public NotInheritable Class GplConfiguration

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Views a resource type can be hidden from, tested against the Mode of its
    ''' DefaultResourceModeAttribute. The bits lie above those of Model.Configuration.ResourceMode.
    ''' </summary>
    <Flags()>
    Public Enum ResourceViewMode
        None = 0
        ConfigurationSummary = 2 ^ 16
        Online = 2 ^ 17
    End Enum

End Class
