' Event data carrying the information about one discovered remote device.
Namespace Configuration.IP
    Public Class DeviceDiscoveredEventArgs
        Inherits EventArgs

        Public Property DeviceInfo As BacnetIPRemoteDeviceInfo

    End Class

End Namespace
