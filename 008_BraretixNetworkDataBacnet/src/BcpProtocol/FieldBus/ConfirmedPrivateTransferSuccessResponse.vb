' Holds the decoded ConfirmedPrivateTransfer reply. ResultBlock is the one member that goes
' through ASN decoding, with Byte() as its target type.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Encoding

#End Region

Namespace BcpProtocol.FieldBus

  Public Class ConfirmedPrivateTransferSuccessResponse

#Region " Attributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()
    <BcpMember(2)> Public VendorIdentifier As VendorIdentifier
    <BcpMember(3)> Public ServiceNumber As Integer
    <AsnEncodedBcpMember(4, True)> Public ResultBlock As Byte()

#End Region

  End Class

End Namespace
