Namespace Lon.AX.Protocol.v3

    ''' <summary>
    ''' The action a SynchronizeDeviceRequest asks the station to take on a LON device, encoded as
    ''' its number.
    ''' </summary>
    Public Enum DeviceActionType
        Synchronize = 0
    End Enum

End Namespace
