Imports Braretix.Gpl.UI.UIPlatforms.IP

Namespace IP2

    ''' <summary>
    ''' Device information dialog of an IP2 controller: the IP controller's dialog, given the IP2
    ''' platform (an IP platform) through Platform.
    ''' </summary>
    Public Class IP2DeviceInformation
        Inherits BacnetIPDeviceInformation

    End Class

End Namespace
