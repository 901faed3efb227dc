' Template description of one configuration property, read through the Decodable attributes. Type
' index, file scope and flags come first, then seven size shorts, then the raw value and six
' strings in the same sequence as their sizes. FileScope comes from the imported Drf namespace.
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon.AX.Protocol.v2
Public Class TemplateCpInfo

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public TypeIndex As Integer

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Public TypeScope As FileScope

  <Decodable(2, Nothing, TransactionDataType.Short)>
  Public Flags As ConfigurationPropertyFlags

  ''' <summary>
  ''' Every size at orders 3 to 9 is decoded before order 10, where the first sized field starts, so
  ''' each size is known by the time its data is reached.
  ''' </summary>
  <Decodable(3, Nothing, TransactionDataType.Short)>
  Private m_RawValueSize As Integer

  <Decodable(4, Nothing, TransactionDataType.Short)>
  Private m_ValueSize As Integer

  <Decodable(5, Nothing, TransactionDataType.Short)>
  Private m_NameSize As Integer

  <Decodable(6, Nothing, TransactionDataType.Short)>
  Private m_FormatNameSize As Integer

  <Decodable(7, Nothing, TransactionDataType.Short)>
  Private m_DefaultFormatNameSize As Integer

  <Decodable(8, Nothing, TransactionDataType.Short)>
  Private m_BcsNameSize As Integer

  <Decodable(9, Nothing, TransactionDataType.Short)>
  Private m_DescriptionSize As Integer

  <Decodable(10, "m_RawValueSize", TransactionDataType.Raw)>
  Public RawValue() As Byte

  <Decodable(11, "m_ValueSize", TransactionDataType.String)>
  Public Value As String

  <Decodable(12, "m_NameSize", TransactionDataType.String)>
  Public Name As String

  <Decodable(13, "m_FormatNameSize", TransactionDataType.String)>
  Public FormatName As String

  <Decodable(14, "m_DefaultFormatNameSize", TransactionDataType.String)>
  Public DefaultFormatName As String

  <Decodable(15, "m_BcsNameSize", TransactionDataType.String)>
  Public BcsName As String

  <Decodable(16, "m_DescriptionSize", TransactionDataType.String)>
  Public Description As String

End Class
End Namespace
