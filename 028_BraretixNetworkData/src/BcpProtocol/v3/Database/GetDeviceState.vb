' Asks for a device's state by handle; the request's own SuccessObjectType names
' GetDeviceStateSuccessResponse, which carries the response code and the state.
Namespace BcpProtocol.v3.Database

<DatabaseService(DatabaseServiceType.GetDeviceState)> _
<SuccessObjectType(GetType(GetDeviceStateSuccessResponse))> _
Public Class GetDeviceStateRequest
    Inherits DatabaseRequest

    <BcpMember(0)> Public DeviceHandle As String
End Class

Public Class GetDeviceStateSuccessResponse

    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
    <BcpMember(1)> Public State As DatabaseDeviceState
End Class
End Namespace
