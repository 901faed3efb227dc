' Template description of one network variable. It opens with its own configuration property count
' and list, then shorts for index, length, type, direction and similar values, then three size
' shorts and the value, name and raw bytes they size. The count sits at order 0 so it is decoded
' before the list at order 1.
Namespace Lon.AX.Protocol.v2
Public Class TemplateNvInfo


  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public NumberOfConfigurationProperties As Integer

  <DecodableCollection(1, "NumberOfConfigurationProperties", GetType(TemplateCpInfo))>
  Public ConfigurationProperties As List(Of TemplateCpInfo)


  <Decodable(2, Nothing, TransactionDataType.Short)>
  Public Index As Integer

  <Decodable(3, Nothing, TransactionDataType.Short)>
  Public MemberIndex As Integer

  <Decodable(4, Nothing, TransactionDataType.Short)>
  Public ObjectIndex As Integer

  <Decodable(5, Nothing, TransactionDataType.Short)>
  Public Length As Integer

  ''' <summary>
  ''' Declared as Object although decoded as a short, so callers must convert it before using it as
  ''' a number.
  ''' </summary>
  <Decodable(6, Nothing, TransactionDataType.Short)>
  Public MaxLength As Object

  <Decodable(7, Nothing, TransactionDataType.Short)>
  Public TypeIndex As Integer

  <Decodable(8, Nothing, TransactionDataType.Short)>
  Public SnvtScope As Integer

  <Decodable(9, Nothing, TransactionDataType.Short)>
  Public Selector As Integer

  <Decodable(10, Nothing, TransactionDataType.Short)>
  Public Direction As Integer

  <Decodable(11, Nothing, TransactionDataType.Short)>
  Public TemplateSize As Integer

  <Decodable(12, Nothing, TransactionDataType.Short)>
  Public IsChangeableType As Integer

  <Decodable(13, Nothing, TransactionDataType.Short)>
  Private m_ValueSize As Integer

  <Decodable(14, Nothing, TransactionDataType.Short)>
  Private m_NameSize As Integer

  <Decodable(15, Nothing, TransactionDataType.Short)>
  Private m_RawValueSize As Integer

  <Decodable(16, "m_ValueSize", TransactionDataType.String)>
  Public Value As String

  <Decodable(17, "m_NameSize", TransactionDataType.String)>
  Public Name As String

  <Decodable(18, "m_RawValueSize", TransactionDataType.Raw)>
  Public RawValue() As Byte


  ''' <summary>
  ''' Only the configuration property list needs creating here; the other members are values set by
  ''' decoding.
  ''' </summary>
  Public Sub New()
    Me.ConfigurationProperties = New List(Of TemplateCpInfo)
  End Sub


End Class
End Namespace
