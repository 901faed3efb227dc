' Error reply for ConfirmedPrivateTransfer. Deriving from FieldBusErrorResponse keeps members 0 to
' 3 and lets DecodeFieldBusResponse cast it and build its exception.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Encoding

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The response returned by the device.
  ''' </summary>
  Public Class ConfirmedPrivateTransferErrorResponse
    Inherits FieldBusErrorResponse

#Region " Atributes "

    <BcpMember(4)> Public VendorIdentifier As VendorIdentifier
    <BcpMember(5)> Public ServiceNumber As Integer
    <AsnEncodedBcpMember(6, True)> Public ErrorParameters As Byte()

#End Region

  End Class

End Namespace
