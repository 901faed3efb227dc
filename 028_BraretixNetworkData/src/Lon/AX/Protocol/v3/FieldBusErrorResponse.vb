' Error reply holding only a field-bus response code, as BcpMember 0.
Namespace Lon.AX.Protocol.v3
Public Class FieldBusErrorResponse
    <BcpProtocol.v3.BcpMember(0)> _
    Public ResponseCode As FieldBusResponseCode
End Class
End Namespace
