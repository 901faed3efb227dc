''' <summary>
''' Immutable pair of a display name and a display version, both set once by the constructor and
''' exposed only through read-only properties.
''' </summary>
Public Class ApplicationExtensionInfo

    Private _DisplayName As String
    Private _DisplayVersion As String

    Public ReadOnly Property DisplayName As String
        Get
            Return _DisplayName
        End Get
    End Property

    Public ReadOnly Property DisplayVersion As String
        Get
            Return _DisplayVersion
        End Get
    End Property

    Public Sub New(displayName As String, displayVersion As String)
        _DisplayName = displayName
        _DisplayVersion = displayVersion
    End Sub

End Class
