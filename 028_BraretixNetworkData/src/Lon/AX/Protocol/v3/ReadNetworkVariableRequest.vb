' Defines a confirmed request that reads several network variables by index in one call, and a
' response that returns raw bytes with response codes.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.ReadNetworkVariable), SuccessObjectType(GetType(ReadNetworkVariableSuccessResponse))> Public Class ReadNetworkVariableRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)> Public NetworkVariableIndex As New List(Of Integer)
        <BcpMember(101)> Public IsAuthenticated As New List(Of Boolean)

    End Class

    Public Class ReadNetworkVariableSuccessResponse
        Inherits FieldBusSuccessResponse

        ''' <summary>
        ''' Value is a jagged array in which each element is its own byte array, so values of
        ''' different lengths fit in one response.
        ''' </summary>
        <BcpMember(100)> Public Value As Byte()()
        <BcpMember(101)> Public ValueResponseCode As FieldBusResponseCode()

    End Class

End Namespace
