' Confirmed request for field-bus service 15 that writes one property of one object. The value is
' sent as an ASN-encoded member.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace BcpProtocol.FieldBus
<PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
<FieldBusService(15)> _
Public Class WritePropertyRequest
    Inherits FieldBusConfirmedRequest
    <BcpMember(100)> _
    Public ObjectType As ObjectType
    <BcpMember(101)> _
    Public ObjectInstance As Integer
    <BcpMember(102)> _
    Public PropertyIdentifier As PropertyIdentifier
    ''' <summary>
    ''' PropertyArrayIndex stays -1 and Priority stays 16 unless the caller sets them.
    ''' </summary>
    <BcpMember(103)> _
    Public PropertyArrayIndex As Integer = -1
    <AsnEncodedBcpMember(104, True)> _
    Public PropertyValue As Object
    <BcpMember(105)> _
    Public Priority As Integer = 16
End Class
End Namespace
