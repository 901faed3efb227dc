#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' A device can send an AbortPDU to refuse a request to establish a Confirmed transaction state.
  ''' </summary>
  Public Class AbortResponse

#Region " Attributes "

    <BcpMember(0)> Public Reserved As Integer
    <BcpMember(1)> Public Server As Boolean
    <BcpMember(2)> Public OriginalInvokeId As Integer
    ''' <summary>
    ''' Only AbortReason is used, and only as text in the message of the thrown exception.
    ''' </summary>
    <BcpMember(3)> Public AbortReason As AbortReason

#End Region

  End Class

End Namespace
