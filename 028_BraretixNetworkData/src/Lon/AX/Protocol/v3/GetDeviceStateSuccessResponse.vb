' Adds the device state, as BcpMember 100, to the common response fields.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class GetDeviceStateSuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)>
        Public NodeState As DeviceState

    End Class
End Namespace
