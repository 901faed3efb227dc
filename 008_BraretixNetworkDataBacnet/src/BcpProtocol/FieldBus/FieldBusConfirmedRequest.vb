#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The request class for all Confirmed FieldBus requests.
  ''' </summary>
  Public MustInherit Class FieldBusConfirmedRequest
    Inherits FieldBusRequest

#Region " Attributes "

    ''' <summary>
    ''' Defaults to -1 unless set. Subclasses number their own members from 100 to stay clear of
    ''' these.
    ''' </summary>
    <BcpMember(0)> Public NetworkTimeOut As Integer = -1
    <BcpMember(1)> Public NetworkNumber As Integer
    <BcpMember(2)> Public MacAddress As Byte()

#End Region

  End Class

End Namespace
