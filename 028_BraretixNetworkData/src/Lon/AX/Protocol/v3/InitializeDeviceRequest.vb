' Request for field-bus service 3 carrying a short vendor name and a model name. It declares no
' success type of its own.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3

    <FieldBusServiceAttribute(3)> _
    Public Class InitializeDeviceRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)>
        Public ShortVendorName As String

        <BcpMember(101)>
        Public ModelName As String

    End Class
End Namespace
