' Event data reporting a discovery state label and an integer completion percentage.
Namespace Configuration.IP
    Public Class DiscoveryProgressStateChangedEventArgs
        Inherits EventArgs

        Public Property State As String
        Public Property Percentage As Integer

    End Class

End Namespace
