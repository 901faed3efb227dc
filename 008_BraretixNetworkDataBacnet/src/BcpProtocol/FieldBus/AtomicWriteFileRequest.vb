' Describes a confirmed AtomicWriteFile request with service number 7, carrying the file data to
' write; its reply decodes into AtomicWriteFileSuccessResponse.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The object used to send an AtomicWriteFile request.
  ''' </summary>
  <SuccessObjectTypeAttribute((GetType(AtomicWriteFileSuccessResponse))), FieldBusService(7), PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
  Public Class AtomicWriteFileRequest
    Inherits FieldBusConfirmedRequest

#Region " Attributes "

    <BcpMember(100)> Public FileInstance As Integer
    <BcpMember(101)> Public StreamAccess As Boolean
    <BcpMember(102)> Public StartPosition As Integer
    ''' <summary>
    ''' FileData is a plain BCP byte array, not ASN-encoded, so the base encoder writes it.
    ''' </summary>
    <BcpMember(103)> Public FileData As Byte()
    <BcpMember(104)> Public Count As Integer

#End Region

  End Class

End Namespace
