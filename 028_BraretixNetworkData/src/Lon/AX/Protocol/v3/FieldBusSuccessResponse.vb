' Fields shared by field-bus success replies, numbered 1 to 4: interface name, device handle,
' subnet id and node id. The derived replies here number their own fields from 100.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    Public Class FieldBusSuccessResponse

        <BcpMember(1)>
        Public NetworkInterfaceName As String

        <BcpMember(2)>
        Public DeviceHandle As String

        <BcpMember(3)>
        Public DeviceSubnetId As Integer

        <BcpMember(4)>
        Public DeviceNodeId As Integer

    End Class


End Namespace
