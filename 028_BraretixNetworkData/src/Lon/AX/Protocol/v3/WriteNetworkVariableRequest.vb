' Defines a confirmed request that writes several network variables in one call, with each field a
' list, and a response that returns an array of response codes.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.WriteNetworkVariable), SuccessObjectType(GetType(WriteNetworkVariableSuccessResponse))> Public Class WriteNetworkVariableRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)> Public NetworkVariableIndex As New List(Of Integer)
        ''' <summary>
        ''' Value is a List of byte arrays, so each value written keeps its own length.
        ''' </summary>
        <BcpMember(101)> Public Value As New List(Of Byte())
        <BcpMember(102)> Public IsAuthenticated As New List(Of Boolean)

    End Class

    Public Class WriteNetworkVariableSuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)> Public ValueResponseCode As FieldBusResponseCode()

    End Class

End Namespace
