Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' Configuration panel of a remote BACnet/IP device in the resource tree.
''' </summary>
Public Class BacnetIPRemoteDeviceConfiguration
    Inherits PropertyContainerDynamicUI
End Class
