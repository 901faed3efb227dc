' Defines the request and success response for adding network variable links as plain data classes
' whose fields carry BcpMember numbers from the BcpProtocol v3 namespace. The FieldBusService
' attribute ties the request to a service code, and SuccessObjectType names the response class.
' Unlike most requests here, it derives from FieldBusRequest, sets its PDU type to
' ConfirmedRequest through an attribute, and numbers its fields from 0 rather than 100.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.AddNetworkVariableLink), PduTypeAttribute(PduType.ConfirmedRequest), SuccessObjectType(GetType(AddNetworkVariableLinkSuccessResponse))> Public Class AddNetworkVariableLinkRequest
        Inherits FieldBusRequest

        <BcpMember(0)> Public NetworkInterfaceName As String

        ''' <summary>
        ''' Every per-link field is a List created at construction, so a new request holds empty
        ''' lists rather than Nothing and can carry several links at once.
        ''' </summary>
        <BcpMember(1)> Public SourceDeviceHandle As New List(Of String)

        <BcpMember(2)> Public SourceDeviceSubnetId As New List(Of Integer)

        <BcpMember(3)> Public SourceDeviceNodeId As New List(Of Integer)

        <BcpMember(4)> Public SourceNetworkVariableIndex As New List(Of Integer)

        <BcpMember(5)> Public DestinationDeviceHandle As New List(Of String)

        <BcpMember(6)> Public DestinationDeviceSubnetId As New List(Of Integer)

        <BcpMember(7)> Public DestinationDeviceNodeId As New List(Of Integer)

        <BcpMember(8)> Public DestinationNetworkVariableIndex As New List(Of Integer)

        <BcpMember(9)> Public ServiceType As New List(Of NetworkVariableLinkServiceType)

        <BcpMember(10)> Public Authenticated As New List(Of Boolean)

        <BcpMember(11)> Public Priority As New List(Of Boolean)

        <BcpMember(12)> Public RepeatTimer As New List(Of Integer)

        <BcpMember(13)> Public ReceiveTimer As New List(Of Integer)

        <BcpMember(14)> Public TransmitTimer As New List(Of Integer)

        <BcpMember(15)> Public Retries As New List(Of Integer)

    End Class

    Public Class AddNetworkVariableLinkSuccessResponse

        ''' <summary>
        ''' This response does not derive from FieldBusSuccessResponse, so it declares its own
        ''' interface name and numbers its fields from 100.
        ''' </summary>
        <BcpMember(100)> Public NetworkInterfaceName As String

        <BcpMember(101)> Public IsReported As Boolean
        <BcpMember(102)> Public JobHandle As String

    End Class

End Namespace
