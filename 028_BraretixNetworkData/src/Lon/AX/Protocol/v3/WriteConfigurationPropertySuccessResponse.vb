' Adds an array of response codes for the written values to the common fields.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class WriteConfigurationPropertySuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)> Public ValueResponseCode() As FieldBusResponseCode

    End Class
End Namespace
