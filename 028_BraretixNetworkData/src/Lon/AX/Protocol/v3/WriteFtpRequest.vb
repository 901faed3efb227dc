' Request for field-bus service 7 that writes a byte array into a file index from a start
' position.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    <FieldBusServiceAttribute(7)> _
    Public Class WriteFtpRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)>
        Public FileIndex As Integer

        <BcpMember(101)>
        Public StartPosition As Integer

        <BcpMember(102)>
        Public Data As Byte()

    End Class
End Namespace
