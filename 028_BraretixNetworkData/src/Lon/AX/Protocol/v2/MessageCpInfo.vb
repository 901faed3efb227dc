' Decoded configuration property: parent type and index, then three size shorts, then format name,
' value text and raw bytes. Each of the last three fields is tied by name to one of those size
' fields, and all are read in order 0 to 7.
Namespace Lon.AX.Protocol.v2
Public Class MessageCpInfo

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public ParentType As ConfigurationPropertyParentType
  <Decodable(1, Nothing, TransactionDataType.Short)>
  Public Index As Integer

  <Decodable(2, Nothing, TransactionDataType.Short)>
  Private m_FormatNameSize As Integer
  <Decodable(3, Nothing, TransactionDataType.Short)>
  Private m_ValueSize As Integer
  <Decodable(4, Nothing, TransactionDataType.Short)>
  Private m_RawValueSize As Integer

  <Decodable(5, "m_FormatNameSize", TransactionDataType.String)>
  Public FormatName As String

  <Decodable(6, "m_ValueSize", TransactionDataType.String)>
  Public Value As String

  <Decodable(7, "m_RawValueSize", TransactionDataType.Raw)>
  Public RawValue() As Byte

End Class
End Namespace
