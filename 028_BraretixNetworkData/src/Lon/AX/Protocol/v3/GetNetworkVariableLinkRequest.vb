' Defines a query for the links of a single network variable, chosen by index and link direction,
' and a response that returns the linked endpoints as arrays.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.GetNetworkVariableLink), SuccessObjectType(GetType(GetNetworkVariableLinkSuccessResponse))> Public Class GetNetworkVariableLinkRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)> Public NetworkVariableIndex As Int32

        <BcpMember(101)> Public LinkDirection As NetworkVariableLinkDirection

    End Class

    Public Class GetNetworkVariableLinkSuccessResponse
        Inherits FieldBusSuccessResponse

        ''' <summary>
        ''' The response arrays have no initializer, so they stay Nothing until they are assigned,
        ''' unlike the request lists elsewhere in this namespace.
        ''' </summary>
        <BcpMember(100)> Public LinkDeviceHandle As String()

        <BcpMember(101)> Public SubnetId As Integer()

        <BcpMember(102)> Public NodeId As Integer()

        <BcpMember(103)> Public NetworkVariableIndex As Integer()

    End Class

End Namespace
