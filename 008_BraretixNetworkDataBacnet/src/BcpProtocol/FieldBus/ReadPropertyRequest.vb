' Describes a confirmed ReadProperty request with service number 12, for one property of one
' object; the reply decodes into the field-bus ReadPropertySuccessResponse.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Network.Data.Bacnet.Services.DataSharing

#End Region

Namespace BcpProtocol.FieldBus

  <SuccessObjectType(GetType(ReadPropertySuccessResponse)), FieldBusService(12), PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
  Public Class ReadPropertyRequest
    Inherits FieldBusConfirmedRequest

#Region " Attributes "

    'Request
    <BcpMember(100)> Public ObjectType As ObjectType
    <BcpMember(101)> Public ObjectInstance As Integer
    <BcpMember(102)> Public PropertyIdentifier As PropertyIdentifier
    ''' <summary>
    ''' Defaults to -1, as in the database ReadPropertyRequest, so a caller who never sets it sends
    ''' -1.
    ''' </summary>
    <BcpMember(103)> Public PropertyArrayIndex As Integer = -1

#End Region

  End Class

End Namespace
