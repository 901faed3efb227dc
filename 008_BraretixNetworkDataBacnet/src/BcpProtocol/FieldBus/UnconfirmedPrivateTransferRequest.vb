' Describes an unconfirmed private-transfer request with service number 4 and PDU type
' UnconfirmedRequest.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Network.Data.Bacnet.Encoding

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The object used to send an UnconfirmedPrivateTransfer request.
  ''' </summary>
  <PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.UnconfirmedRequest), FieldBusService(4)> _
  Public Class UnconfirmedPrivateTransferRequest
    Inherits FieldBusUnconfirmedRequest

#Region " Attributes "

    ''' <summary>
    ''' FieldBusUnconfirmedRequest supplies no address members, so this class declares its own,
    ''' starting at index 1 and with no network time-out.
    ''' </summary>
    <BcpMember(1)> Public NetworkNumber As Integer
    <BcpMember(2)> Public MacAddress As Byte()
    <BcpMember(3)> Public VendorIdentifier As VendorIdentifier
    <BcpMember(4)> Public ServiceNumber As Integer
    ''' <summary>
    ''' Takes the ASN path, as ConfirmedPrivateTransferRequest.ServiceParameters does.
    ''' </summary>
    <AsnEncodedBcpMember(5, True)> Public ServiceParameters As Byte()

#End Region

  End Class

End Namespace
