' Describes a confirmed ReadPropertyMultiple request with service number 14, whose whole body is
' one ASN-encoded specification.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.Bacnet.Services.DataSharing

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The object used to send a ReadPropertyMultiple request.
  ''' </summary>
  <FieldBusService(14), PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
  <SuccessObjectType(GetType(ReadPropertyMultipleSuccessResponse))>
  Public Class ReadPropertyMultipleRequest
    Inherits FieldBusConfirmedRequest

#Region " Attributes "

    ''' <summary>
    ''' Unlike ServiceParameters on AcknowledgeAlarmRequest, this field is not pre-created, so it is
    ''' Nothing until the caller assigns it.
    ''' </summary>
    <AsnEncodedBcpMember(100, True)> Public ReadSpecification As ReadPropertyMultipleSpecification

#End Region

  End Class

End Namespace
