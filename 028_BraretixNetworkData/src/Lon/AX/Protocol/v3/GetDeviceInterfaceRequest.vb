' Request for field-bus service 17 with no fields of its own. Its success type is
' GetDeviceInterfaceSuccessResponse.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    <SuccessObjectType(GetType(GetDeviceInterfaceSuccessResponse))>
    <FieldBusServiceAttribute(17)>
    Public Class GetDeviceInterfaceRequest
        Inherits FieldBusConfirmedRequest
    End Class
End Namespace
