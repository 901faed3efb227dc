' Holds the data of a successful ReadPropertyMultiple reply: the network number and MAC address
' that identify the answering device, followed by the result, which is decoded from ASN-encoded
' bytes.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.Bacnet.Services.DataSharing

#End Region

Namespace BcpProtocol.FieldBus

  Public Class ReadPropertyMultipleSuccessResponse

#Region " Atributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()
    ''' <summary>
    ''' AsnDecoder turns the result bytes straight into a ReadPropertyMultipleResult.
    ''' </summary>
    <AsnEncodedBcpMember(2, True)> Public ReadResult As ReadPropertyMultipleResult

#End Region

  End Class

End Namespace
