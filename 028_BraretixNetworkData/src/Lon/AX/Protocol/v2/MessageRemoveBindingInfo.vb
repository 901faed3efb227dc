Namespace Lon.AX.Protocol.v2
''' <summary>
''' One binding to remove, given by a length-prefixed source device handle and variable index, then
''' the same pair for the destination. The size fields are referenced by name in the attribute
''' strings, so renaming them means editing those strings.
''' </summary>
Public Class MessageRemoveBindingInfo

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Private m_SourceDeviceHandleLenght As Integer

  <Decodable(1, "m_SourceDeviceHandleLenght", TransactionDataType.String)>
  Public m_SourceDeviceHandle As String

  <Decodable(2, Nothing, TransactionDataType.Short)>
  Public m_SourceNvIndex As Integer

  <Decodable(3, Nothing, TransactionDataType.Short)>
  Private m_DestinationDeviceHandleLenght As Integer

  <Decodable(4, "m_DestinationDeviceHandleLenght", TransactionDataType.String)>
  Public m_DestinationDeviceHandle As String

  <Decodable(5, Nothing, TransactionDataType.Short)>
  Public m_DestinationNvIndex As Integer

End Class
End Namespace
