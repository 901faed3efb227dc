' Request for field-bus service 6 asking for a buffer length from a file index and start position.
' Its success type is ReadFtpSuccessResponse.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    <SuccessObjectType(GetType(ReadFtpSuccessResponse))>
    <FieldBusServiceAttribute(6)> _
    Public Class ReadFtpRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)>
        Public FileIndex As Integer

        <BcpMember(101)>
        Public StartPosition As Integer

        <BcpMember(102)>
        Public BufferLength As Integer
    End Class

   
End Namespace
