' Network tree query: a tree root, three length-prefixed strings (start point handle, include,
' vendor filter), a local-device flag and a depth, in decode order 0 to 8. The vendor filter and
' depth are private and have no accessor here.
Namespace Lon.AX.Protocol.v2
Public Class MessageGetNetworkTree

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public TreeRoot As Integer

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Private m_StartPointHandleSize As Integer

  ''' <summary>
  ''' The three strings start as String.Empty rather than Nothing.
  ''' </summary>
  <Decodable(2, "m_StartPointHandleSize", TransactionDataType.String)>
  Public StartPointHandle As String = String.Empty


  <Decodable(3, Nothing, TransactionDataType.Short)>
  Private m_IncludeSize As Integer

  <Decodable(4, "m_IncludeSize", TransactionDataType.String)>
  Public Include As String = String.Empty


  <Decodable(5, Nothing, TransactionDataType.Short)>
  Private m_VendorFilterSize As Integer

  <Decodable(6, "m_VendorFilterSize", TransactionDataType.String)>
  Private m_VendorFilter As String = String.Empty


  <Decodable(7, Nothing, TransactionDataType.Short)>
  Public AcceptLocalDevice As Integer
  <Decodable(8, Nothing, TransactionDataType.Short)>
  Private m_Depth As Integer = 0
End Class
End Namespace
