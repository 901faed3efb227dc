' Describes a confirmed AtomicReadFile request with service number 6, whose reply decodes into
' AtomicReadFileSuccessResponse.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The object used to send an AtomicReadFile request.
  ''' </summary>
  <SuccessObjectTypeAttribute((GetType(AtomicReadFileSuccessResponse))), FieldBusService(6), PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
  Public Class AtomicReadFileRequest
    Inherits FieldBusConfirmedRequest

#Region " Attributes "

    ''' <summary>
    ''' Numbered from 100 so they stay clear of members 0 to 2 inherited from
    ''' FieldBusConfirmedRequest.
    ''' </summary>
    <BcpMember(100)> Public FileInstance As Integer
    <BcpMember(101)> Public StreamAccess As Boolean
    <BcpMember(102)> Public StartPosition As Integer
    <BcpMember(103)> Public Count As Integer

#End Region

  End Class

End Namespace
