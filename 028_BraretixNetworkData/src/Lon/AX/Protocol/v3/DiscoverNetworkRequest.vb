' Request for field-bus service 18 carrying an interface name and a network handle. Its success
' type is DiscoverNetworkSuccessResponse.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    <FieldBusServiceAttribute(18)>
    <SuccessObjectType(GetType(DiscoverNetworkSuccessResponse))>
    Public Class DiscoverNetworkRequest
        Inherits FieldBusConfirmedRequest
        <BcpMember(100)>
        Public RequestedNetworkInterfaceName As String
        <BcpMember(101)>
        Public NetworkHandle As String
    End Class
End Namespace
