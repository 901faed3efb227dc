' Requests details for one node handle. The reply returns the response code first, then the node's
' type, name and path, its network name and handle, its parent handle and its local device handle,
' each at a fixed BcpMember slot.
Namespace BcpProtocol.v3.Database

<DatabaseService(DatabaseServiceType.GetNodeInfo)> _
<SuccessObjectType(GetType(GetNodeInfoSuccessResponse))> _
Public Class GetNodeInfoRequest
    Inherits DatabaseRequest

    <BcpMember(0)> Public NodeHandle As String
End Class

Public Class GetNodeInfoSuccessResponse
    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
    <BcpMember(1)> Public ObjectType As BcpObjectType
    <BcpMember(2)> Public ObjectName As String
    <BcpMember(3)> Public ObjectPath As String

    <BcpMember(4)> Public NetworkName As String
    <BcpMember(5)> Public NetworkHandle As String
    <BcpMember(6)> Public ParentHandle As String
    <BcpMember(7)> Public LocalDeviceHandle As String
End Class

End Namespace
