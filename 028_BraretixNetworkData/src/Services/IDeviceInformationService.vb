' Cached device information: name, model name and ID, host ID and software version, with refresh
' members inherited from ISupportCaching.
Imports RALNEZO.Core
Imports RALNEZO.Core.Devices

Namespace Services
    Public Interface IDeviceInformationService
        Inherits IService, ISupportCaching

        ReadOnly Property DeviceName As String

        ReadOnly Property ModelName As String

        ReadOnly Property ModelId As String

        ReadOnly Property HostId As String

        ReadOnly Property SoftwareVersion As Version

    End Interface
End Namespace
