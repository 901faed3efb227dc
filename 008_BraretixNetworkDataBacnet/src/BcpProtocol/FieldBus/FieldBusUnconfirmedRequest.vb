#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The request class for all Unconfirmed FieldBus requests.
  ''' </summary>
  Public MustInherit Class FieldBusUnconfirmedRequest
    Inherits FieldBusRequest
  End Class

End Namespace
