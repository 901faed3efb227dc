' Unconfirmed request for field-bus service 7 that names an object by type and instance or by
' name, with a low and high device instance. DatabaseSuccessResponse is registered as its success
' type.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database

Namespace BcpProtocol.FieldBus
<SuccessObjectType(GetType(DatabaseSuccessResponse))> _
<FieldBusService(7)> _
<PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.UnconfirmedRequest)> _
Public Class WhoHasRequest
    Inherits FieldBusUnconfirmedRequest
    <BcpMember(100)> _
    Public DeviceLowInstance As Integer = -1
    <BcpMember(101)> _
    Public DeviceHighInstance As Integer = -1
    <BcpMember(102)> _
    Public ObjectType As ObjectType
    <BcpMember(103)> _
    Public ObjectInstance As Integer
    <BcpMember(104)> _
    Public ObjectName As String
    ''' <summary>
    ''' UTF8 is used unless the caller sets another encoding.
    ''' </summary>
    <BcpMember(105)> _
    Public CharSetEncoding As AsnCharacterEncoding = AsnCharacterEncoding.UTF8

End Class
End Namespace
