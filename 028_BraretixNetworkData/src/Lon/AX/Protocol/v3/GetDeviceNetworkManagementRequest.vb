' Request for field-bus service 16 with one FromDevice flag. Its success type is
' GetDeviceNetworkManagementSuccessResponse.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    <SuccessObjectType(GetType(GetDeviceNetworkManagementSuccessResponse))>
    <FieldBusServiceAttribute(16)>
    Public Class GetDeviceNetworkManagementRequest
        Inherits FieldBusConfirmedRequest
        <BcpMember(100)>
        Public FromDevice As Boolean
    End Class
End Namespace
