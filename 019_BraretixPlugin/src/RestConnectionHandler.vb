''' <summary>
''' Connects to a controller through its REST API.
''' </summary>
Public Class RestConnectionHandler
    Inherits EndPointConnectionHandler

    Public Sub New()
        ' Port 80 is the standard HTTP port and is only a starting value the user can change.
        Me.txtPort.Text = "80"
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return "Controller (REST)"
        End Get
    End Property

    Public Overrides ReadOnly Property StartupType As String
        Get
            ' This matches the PluginStartupType on RestPluginStarter, which PluginStartupManager
            ' compares without regard to case.
            Return "rest"
        End Get
    End Property

    Protected Overrides ReadOnly Property SettingsName As String
        Get
            Return "Rest"
        End Get
    End Property

End Class
