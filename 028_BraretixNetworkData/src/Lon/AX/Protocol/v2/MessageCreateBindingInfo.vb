' One binding between a source and a destination network variable. Each side has a length-prefixed
' device handle string and a variable index. Service type, authentication, priority, three timers
' and the retry count follow as shorts, in decode order 0 to 12.
Namespace Lon.AX.Protocol.v2
Public Class MessageCreateBindingInfo

  ''' <summary>
  ''' The size fields at orders 0 and 3 are referenced by name from the handle strings at orders 1
  ''' and 4. Renaming either field means updating those attribute strings too.
  ''' </summary>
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

  <Decodable(6, Nothing, TransactionDataType.Short)>
  Public m_ServiceType As NetworkVariableLinkServiceType


  <Decodable(7, Nothing, TransactionDataType.Short)>
  Public m_Authenticated As Integer


  <Decodable(8, Nothing, TransactionDataType.Short)>
  Public m_Priority As Integer


  <Decodable(9, Nothing, TransactionDataType.Short)>
  Public m_RepeatTimer As Integer


  <Decodable(10, Nothing, TransactionDataType.Short)>
  Public m_ReceiveTimer As Integer


  <Decodable(11, Nothing, TransactionDataType.Short)>
  Public m_TransmitTimer As Integer


  <Decodable(12, Nothing, TransactionDataType.Short)>
  Public m_Retries As Integer

End Class
End Namespace
