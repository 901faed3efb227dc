' Request for field-bus service 2 carrying an IsSynchronous flag. Its success type is
' GetDeviceStateSuccessResponse.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3

    <SuccessObjectType(GetType(GetDeviceStateSuccessResponse))>
    <FieldBusServiceAttribute(2)>
    Public Class GetDeviceStateRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)>
        Public IsSynchronous As Boolean
    End Class

End Namespace
