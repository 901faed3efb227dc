' Parameters for one file-transfer chunk. Start position and buffer length are decoded as the
' Integer type, followed by file index, three timeouts and retry count as shorts, then the data
' bytes. The second constructor copies all of these from a FileTransfer.
Namespace Lon.AX.Protocol.v2
Public Class MessageFtpInfo


  <Decodable(0, Nothing, TransactionDataType.Integer)>
  Public StartPosition As Integer

  <Decodable(1, Nothing, TransactionDataType.Integer)>
  Public BufferLength As Integer

  <Decodable(2, Nothing, TransactionDataType.Short)>
  Public FileIndex As Integer

  <Decodable(3, Nothing, TransactionDataType.Short)>
  Public TxTimeOut As Integer

  <Decodable(4, Nothing, TransactionDataType.Short)>
  Public RxTimeOut As Integer

  <Decodable(5, Nothing, TransactionDataType.Short)>
  Public HostTimeOut As Integer

  <Decodable(6, Nothing, TransactionDataType.Short)>
  Public RetryCount As Integer

  ''' <summary>
  ''' Raw bytes with no size field named in the attribute; this is the last field in decode order.
  ''' </summary>
  <Decodable(7, Nothing, TransactionDataType.Raw)>
  Public Data As Byte()

  Public Sub New()

  End Sub

  Public Sub New(transfer As FileTransfer)
    Me.FileIndex = transfer.FileIndex
    Me.HostTimeOut = transfer.HostTimeOut
    ' The array reference is shared with the transfer, not copied.
    Me.Data = transfer.Data
    Me.BufferLength = transfer.ReadBufferLength
    Me.RetryCount = transfer.RetryCount
    Me.RxTimeOut = transfer.RxTimeOut
    Me.StartPosition = transfer.StartPosition
    Me.TxTimeOut = transfer.TxTimeOut
  End Sub

End Class
End Namespace
