' Adds the discovered interface name and a job handle to the common field-bus response fields.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class DiscoverNetworkSuccessResponse
        Inherits FieldBusSuccessResponse
        <BcpMember(100)>
        Public DiscoveredNetworkInterfaceName As String
        <BcpMember(101)>
        Public JobHandle As String
    End Class
End Namespace
