' Defines the request and success response for removing network variable links. They use the same
' shape as the add-link pair: the request derives from FieldBusRequest, declares its PDU type by
' attribute and numbers its fields from 0. Its fields 0 to 8 match those of the add request, and
' it has no service type, timer or retry fields.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.RemoveNetworkVariableLink), PduTypeAttribute(PduType.ConfirmedRequest), SuccessObjectType(GetType(RemoveNetworkVariableLinkSuccessResponse))> Public Class RemoveNetworkVariableLinkRequest
        Inherits FieldBusRequest

        <BcpMember(0)> Public NetworkInterfaceName As String

        <BcpMember(1)> Public SourceDeviceHandle As New List(Of String)

        <BcpMember(2)> Public SourceDeviceSubnetId As New List(Of Integer)

        <BcpMember(3)> Public SourceDeviceNodeId As New List(Of Integer)

        <BcpMember(4)> Public SourceNetworkVariableIndex As New List(Of Integer)

        <BcpMember(5)> Public DestinationDeviceHandle As New List(Of String)

        <BcpMember(6)> Public DestinationDeviceSubnetId As New List(Of Integer)

        ''' <summary>
        ''' DestinationNodeDeviceId has member number 7, the same number that
        ''' DestinationDeviceNodeId has in the add-link request.
        ''' </summary>
        <BcpMember(7)> Public DestinationNodeDeviceId As New List(Of Integer)

        <BcpMember(8)> Public DestinationNetworkVariableIndex As New List(Of Integer)

    End Class

    ''' <summary>
    ''' The response does not derive from FieldBusSuccessResponse, so it declares its own interface
    ''' name beside the job handle.
    ''' </summary>
    Public Class RemoveNetworkVariableLinkSuccessResponse

        <BcpMember(100)> Public NetworkInterfaceName As String

        <BcpMember(101)> Public IsReported As Boolean

        <BcpMember(102)> Public JobHandle As String

    End Class

End Namespace
