' Lists whether a discovery run is idle or in progress, with display descriptions.
Imports System.ComponentModel

Namespace Configuration.IP
    Public Enum DiscoveryState
        <Description("Idle")>
        Idle
        <Description("Discover in progress")>
        InProgress
    End Enum

End Namespace
