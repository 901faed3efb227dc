' Event data carrying the information about one discovered M-Bus device.
Imports Braretix.Gpl.Network.Data.MBus

Namespace Model.Configuration.IP.MBus

    Public Class MBusDeviceDiscoveredEventArgs
        Inherits EventArgs

        Public Property DeviceInfo() As MBusDeviceInfo

    End Class

End Namespace
