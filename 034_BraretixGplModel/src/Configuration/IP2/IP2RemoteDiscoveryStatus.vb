' Names the remote discovery states; each member's Description text matches its own name.
Imports System.ComponentModel

Namespace Configuration.IP2
    Public Enum IP2RemoteDiscoveryStatus
        <Description("Unknown")>
        Unknown

        <Description("Discovering")>
        Discovering

        <Description("Discovered")>
        Discovered
    End Enum

End Namespace
