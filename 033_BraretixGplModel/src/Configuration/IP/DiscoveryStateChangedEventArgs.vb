' Event data carrying a DiscoveryState and an integer Percentage.
Namespace Configuration.IP
    Public Class DiscoveryStateChangedEventArgs
        Inherits EventArgs

        Public Property State As DiscoveryState
        Public Property Percentage As Integer

    End Class

End Namespace
