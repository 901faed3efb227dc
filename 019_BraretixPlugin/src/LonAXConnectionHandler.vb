''' <summary>
''' Connects to the LonWorks network of a Niagara AX station.
''' </summary>
Public Class LonAXConnectionHandler
    Inherits EndPointConnectionHandler

    Public Sub New()
        Me.txtPort.Text = "1931"
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return "LonWorks AX"
        End Get
    End Property

    Public Overrides ReadOnly Property StartupType As String
        Get
            Return "lonax"
        End Get
    End Property

    Protected Overrides ReadOnly Property SettingsName As String
        Get
            Return "LonAX"
        End Get
    End Property

End Class
