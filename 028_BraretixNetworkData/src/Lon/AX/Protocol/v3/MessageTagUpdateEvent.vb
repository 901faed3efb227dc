' Carries a message tag update for one device, identified by handle, subnet and node, with lists
' of message codes and their data. It has no base class or service attribute, and it numbers its
' fields from 1.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    Public Class MessageTagUpdateEvent

        <BcpMember(1)> Public NetworkInterfaceName As String

        <BcpMember(2)> Public DeviceHandle As String
        <BcpMember(3)> Public DeviceSubnetId As Integer
        <BcpMember(4)> Public DeviceNodeId As Integer

        <BcpMember(5)> Public MessageCode As New List(Of Integer)

        <BcpMember(6)> Public MessageData As New List(Of Byte())

    End Class

End Namespace
