' Describes a confirmed ConfirmedPrivateTransfer request with service number 18. Unlike the other
' request classes, it names its own error type, so field-bus errors decode into
' ConfirmedPrivateTransferErrorResponse.
#Region " Imports "

Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The object used to send an ConfirmedPrivateTransfer request.
  ''' </summary>
  <FieldBusService(18), PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
  <FieldBusErrorObjectType(GetType(ConfirmedPrivateTransferErrorResponse)), SuccessObjectTypeAttribute((GetType(ConfirmedPrivateTransferSuccessResponse)))> _
  Public Class ConfirmedPrivateTransferRequest
    Inherits FieldBusConfirmedRequest

#Region " Attributes "

    <BcpMember(100)> Public VendorIdentifier As VendorIdentifier
    <BcpMember(101)> Public ServiceNumber As Integer
    ''' <summary>
    ''' Raw bytes, but routed through the ASN path because IsAsnEncoded is True.
    ''' </summary>
    <AsnEncodedBcpMember(102, True)> Public ServiceParameters As Byte()

#End Region

  End Class

End Namespace
