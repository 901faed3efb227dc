' Adds the read bytes, as BcpMember 100, to the common fields.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class ReadFtpSuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)>
        Public Data As Byte()

    End Class
End Namespace
