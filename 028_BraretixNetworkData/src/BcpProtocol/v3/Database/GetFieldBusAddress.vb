' Requests the field-bus address of a node. The reply gives the bus type, network handle and
' number, MAC bytes, device instance and model type.
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

Namespace BcpProtocol.v3.Database

<SuccessObjectType(GetType(GetFieldBusAddressSuccessResponse))> _
<DatabaseService(DatabaseServiceType.GetFieldBusAddress)> _
Public Class GetFieldBusAddressRequest
    Inherits DatabaseRequest

    <BcpMember(0)> Public NodeHandle As String

    ''' <summary>
    ''' Defaults to Bacnet, so a caller that sets only NodeHandle asks for that bus type.
    ''' </summary>
    <BcpMember(1)> Public FieldBusType As FieldBusType = FieldBusType.Bacnet

End Class

Public Class GetFieldBusAddressSuccessResponse
    Inherits DatabaseRequest

    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
    <BcpMember(1)> Public FieldBusType As FieldBusType

    <BcpMember(2)> Public NetworkHandle As String
    <BcpMember(3)> Public NetworkNumber As Integer
    <BcpMember(4)> Public MacAddress() As Byte
    <BcpMember(5)> Public DeviceInstance As Integer

    <BcpMember(6)> Public ModelType As String

End Class

End Namespace
