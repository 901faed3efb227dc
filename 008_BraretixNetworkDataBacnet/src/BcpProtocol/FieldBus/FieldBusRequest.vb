#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' Represents the base class for all BIP FieldBus and Database exchanged requests.
  ''' </summary>
  <ServiceClass(BcpServiceClass.DeviceMgmt),
   DatabaseErrorObjectType(GetType(Braretix.Network.Data.BcpProtocol.v3.Database.DatabaseErrorResponse)),
   FieldBusErrorObjectType(GetType(FieldBusErrorResponse)),
   SuccessObjectType(GetType(FieldBusSuccessResponse))>
  Public MustInherit Class FieldBusRequest

  End Class

End Namespace
