' Request for field-bus service 4 carrying one device action, with no success type of its own.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3

    <FieldBusServiceAttribute(4)> _
    Public Class SynchronizeDeviceRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)>
        Public Action As DeviceActionType
    End Class
End Namespace
