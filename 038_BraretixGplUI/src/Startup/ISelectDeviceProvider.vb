' Supplies the device chosen for a given application, as an IDevice.
Imports Braretix.Network.Data

Namespace Startup
Public Interface ISelectDeviceProvider
    Function SelectDevice(ByVal application As GplApplication) As IDevice
End Interface
End Namespace
