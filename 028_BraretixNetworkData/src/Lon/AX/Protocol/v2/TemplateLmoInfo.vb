' Holds one LonMark object template as fields that are decoded in the order of each attribute's
' first argument, from 0 up to 8. Each count field sits at the index just before the list that
' names it, so it is read before that list. The private m_NameSize plays the same part for Name.
Namespace Lon.AX.Protocol.v2
''' <summary>
''' LonMark object template: type, length-prefixed name, then counted lists of properties, NCIs and
''' NVs.
''' </summary>
Public Class TemplateLmoInfo


  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public TypeIndex As Integer


  <Decodable(1, Nothing, TransactionDataType.Short)>
  Private m_NameSize As Integer

  <Decodable(2, "m_NameSize", TransactionDataType.String)>
  Public Name As String


  <Decodable(3, Nothing, TransactionDataType.Short)>
  Public NumberOfConfigurationProperties As Integer

  <DecodableCollection(4, "NumberOfConfigurationProperties", GetType(TemplateCpInfo))>
  Public ConfigurationProperties As List(Of TemplateCpInfo)


  <Decodable(5, Nothing, TransactionDataType.Short)>
  Public NumberOfNcis As Integer

  <DecodableCollection(6, "NumberOfNcis", GetType(TemplateNciInfo))>
  Public Ncis As List(Of TemplateNciInfo)


  <Decodable(7, Nothing, TransactionDataType.Short)>
  Public NumberOfNetworkVariables As Integer

  <DecodableCollection(8, "NumberOfNetworkVariables", GetType(TemplateNvInfo))>
  Public NetworkVariables As List(Of TemplateNvInfo)

  ''' <summary>
  ''' All lists start empty rather than Nothing.
  ''' </summary>
  Public Sub New()
    ' Callers can iterate these lists without a Nothing check, even on an instance that was built
    ' but never decoded.
    Me.ConfigurationProperties = New List(Of TemplateCpInfo)
    Me.Ncis = New List(Of TemplateNciInfo)
    Me.NetworkVariables = New List(Of TemplateNvInfo)
  End Sub

End Class
End Namespace
