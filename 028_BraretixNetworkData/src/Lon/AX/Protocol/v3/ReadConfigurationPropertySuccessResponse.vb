' Reply holding an array of byte-array values and an array of response codes for those values.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class ReadConfigurationPropertySuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)> Public Value As Byte()()
        <BcpMember(101)> Public ValueResponseCode() As FieldBusResponseCode
    End Class
End Namespace
