' Template description of one device: state, commissioning flag and address shorts, five size
' shorts, then the program ID, name, Neuron ID, path and device handle strings. Three
' count-and-list pairs follow, for configuration properties, NCIs and network variables. Each
' list's attribute names the count decoded just before it.
Namespace Lon.AX.Protocol.v2
Public Class TemplateDeviceInfo

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public State As DeviceState

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Public Commissionned As Boolean

  ''' <summary>
  ''' Decoded as a plain count; no collection attribute refers to it.
  ''' </summary>
  <Decodable(2, Nothing, TransactionDataType.Short)>
  Public NumberOfLonMarkObjects As Integer

  <Decodable(3, Nothing, TransactionDataType.Short)>
  Public SubnetId As Integer

  <Decodable(4, Nothing, TransactionDataType.Short)>
  Public NodeId As Integer

  <Decodable(5, Nothing, TransactionDataType.Short)>
  Private m_ProgramIdSize As Integer

  <Decodable(6, Nothing, TransactionDataType.Short)>
  Private m_NameSize As Integer

  <Decodable(7, Nothing, TransactionDataType.Short)>
  Private m_NeuronIdSize As Integer

  <Decodable(8, Nothing, TransactionDataType.Short)>
  Private m_PathSize As Integer

  <Decodable(9, Nothing, TransactionDataType.Short)>
  Private m_DeviceHandleSize As Integer


  <Decodable(10, "m_ProgramIdSize", TransactionDataType.String)>
  Public ProgramId As String

  <Decodable(11, "m_NameSize", TransactionDataType.String)>
  Public Name As String

  <Decodable(12, "m_NeuronIdSize", TransactionDataType.String)>
  Public NeuronId As String

  <Decodable(13, "m_PathSize", TransactionDataType.String)>
  Public Path As String

  <Decodable(14, "m_DeviceHandleSize", TransactionDataType.String)>
  Public DeviceHandle As String


  ' Device configuration properties
  <Decodable(15, Nothing, TransactionDataType.Short)>
  Public NumberOfConfigurationProperties As Integer
  ''' <summary>
  ''' Each TemplateCpInfo entry carries its own size fields, so entries can differ in length.
  ''' </summary>
  <DecodableCollection(16, "NumberOfConfigurationProperties", GetType(TemplateCpInfo))>
  Public ConfigurationProperties As List(Of TemplateCpInfo)

  ' Device NV
  <Decodable(17, Nothing, TransactionDataType.Short)>
  Public NumberOfNcis As Integer
  <DecodableCollection(18, "NumberOfNcis", GetType(TemplateNciInfo))>
  Public Ncis As List(Of TemplateNciInfo)

  ' Networks variables
  <Decodable(19, Nothing, TransactionDataType.Short)>
  Public NumberOfNetworkVariables As Integer
  <DecodableCollection(20, "NumberOfNetworkVariables", GetType(TemplateNvInfo))>
  Public NetworkVariables As List(Of TemplateNvInfo)

  ''' <summary>
  ''' Has no decode attribute, so MessageInfoDictionary never lists it among the decodable members.
  ''' </summary>
  Public LonMarkObjects As List(Of TemplateLmoInfo)

  ''' <summary>
  ''' All four lists start empty, so none of them is Nothing whatever decoding fills.
  ''' </summary>
  Public Sub New()
    Me.ConfigurationProperties = New List(Of TemplateCpInfo)
    Me.Ncis = New List(Of TemplateNciInfo)
    Me.NetworkVariables = New List(Of TemplateNvInfo)
    Me.LonMarkObjects = New List(Of TemplateLmoInfo)
  End Sub


End Class
End Namespace
