Namespace Lon.AX.Protocol.v2
''' <summary>
''' Source end of one network variable link: subnet and node IDs, a length-prefixed variable name
''' and the variable index, in decode order 0 to 4.
''' </summary>
Public Class MessageNvLink

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public SourceSubnetId As Integer

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Public SourceNodeId As Integer


  <Decodable(2, Nothing, TransactionDataType.Short)>
  Private m_SourceNvNameSize As Integer

  <Decodable(3, "m_SourceNvNameSize", TransactionDataType.String)>
  Public SourceNetworkVariable As String

  <Decodable(4, Nothing, TransactionDataType.Short)>
  Public SourceNetworkVariableIndex As Integer


End Class
End Namespace
