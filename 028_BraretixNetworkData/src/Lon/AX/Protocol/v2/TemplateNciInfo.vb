' Template description of one NCI: ten leading shorts covering identity, type, flags, scope and
' selection, then six size shorts, then six strings sized by them, in decode order 0 to 21. Unlike
' TemplateCpInfo, it carries no raw bytes.
Namespace Lon.AX.Protocol.v2
Public Class TemplateNciInfo

  ' ----- Nci public members
  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public Index As Integer

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Public SnvtId As Integer

  <Decodable(2, Nothing, TransactionDataType.Short)>
  Public TypeIndex As Integer

  ''' <summary>
  ''' FileScope is written with its Lon.Drf path here, while TemplateCpInfo imports that namespace
  ''' instead.
  ''' </summary>
  <Decodable(3, Nothing, TransactionDataType.Short)>
  Public TypeScope As Lon.Drf.FileScope

  <Decodable(4, Nothing, TransactionDataType.Short)>
  Public Flags As Integer

  ''' <summary>
  ''' Decoded, but private with no accessor in this class, so other classes cannot read it.
  ''' </summary>
  <Decodable(5, Nothing, TransactionDataType.Short)>
  Private m_Scope As Integer

  <Decodable(6, Nothing, TransactionDataType.Short)>
  Public [Select] As Integer

  <Decodable(7, Nothing, TransactionDataType.Short)>
  Public Selector As Integer

  <Decodable(8, Nothing, TransactionDataType.Short)>
  Public MemberIndex As Integer

  <Decodable(9, Nothing, TransactionDataType.Short)>
  Public ObjectIndex As Integer

  ''' <summary>
  ''' Orders 10 to 15 hold the six string sizes. Each string at orders 16 to 21 names its own size
  ''' field, and the strings follow the same order as their sizes.
  ''' </summary>
  <Decodable(10, Nothing, TransactionDataType.Short)>
  Private m_ValueSize As Integer

  <Decodable(11, Nothing, TransactionDataType.Short)>
  Private m_NameSize As Integer

  <Decodable(12, Nothing, TransactionDataType.Short)>
  Private m_FormatNameSize As Integer

  <Decodable(13, Nothing, TransactionDataType.Short)>
  Private m_DefaultFormatNameSize As Integer

  <Decodable(14, Nothing, TransactionDataType.Short)>
  Private m_BcsNameSize As Integer

  <Decodable(15, Nothing, TransactionDataType.Short)>
  Private m_DescriptionSize As Integer

  <Decodable(16, "m_ValueSize", TransactionDataType.String)>
  Public Value As String

  <Decodable(17, "m_NameSize", TransactionDataType.String)>
  Public Name As String

  <Decodable(18, "m_FormatNameSize", TransactionDataType.String)>
  Public FormatName As String

  <Decodable(19, "m_DefaultFormatNameSize", TransactionDataType.String)>
  Public DefaultFormatName As String


  <Decodable(20, "m_BcsNameSize", TransactionDataType.String)>
  Public BcsName As String

  <Decodable(21, "m_DescriptionSize", TransactionDataType.String)>
  Public Description As String


End Class
End Namespace
