' Unconfirmed private transfer message with a network number, MAC address, vendor identifier and
' service number. Its service parameters are kept as an ASN-encoded byte member.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace BcpProtocol.FieldBus

Public Class UnconfirmedPrivateTransferResponse

    <BcpMember(0)> _
    Public NetworkNumber As Integer
    <BcpMember(1)> _
    Public MacAddress As Byte()
    <BcpMember(2)> _
    Public VendorIdentifier As VendorIdentifier

    <BcpMember(3)> _
    Public ServiceNumber As Integer

    <AsnEncodedBcpMember(4, True)> _
    Public ServiceParameters As Byte()

End Class
End Namespace
