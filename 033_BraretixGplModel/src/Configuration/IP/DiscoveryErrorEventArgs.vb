' Event data carrying a text message describing a discovery error.
Namespace Configuration.IP
    Public Class DiscoveryErrorEventArgs
        Inherits EventArgs

        Public Property Message As String

    End Class

End Namespace
