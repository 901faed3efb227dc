Namespace Lon.AX.Protocol.v2
''' <summary>
''' Refreshed configuration property: parent type, select value, three size shorts, then format
''' name, value text and raw bytes, each tied by name to one size field. The layout matches
''' MessageCpInfo except that order 1 holds the select value instead of an index.
''' </summary>
Public Class MessageSingleCpRefresh


  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public ParentType As ConfigurationPropertyParentType

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Public [Select] As Integer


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
