' Request form of an explicit message: a code, a request/response flag and a length-prefixed raw
' data block. FromExplicitMessage fills it from an ExplicitMessage. The Data property keeps the
' size field in step with the array.
Namespace Lon.AX.Protocol.v2
Public Class MessageExplicitMsgRequest

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public MessageCode As Integer

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Public UseRequestResponse As Boolean

  <Decodable(2, Nothing, TransactionDataType.Short)>
  Private m_DataSize As Integer

  <Decodable(3, "m_DataSize", TransactionDataType.Raw)>
  Private m_Data() As Byte


  Public Property Data As Byte()
    Get
      Return m_Data
    End Get
    Set(value As Byte())
      m_Data = value
      ' Assigning Nothing sets the size to 0, so the size field never reports a length for a
      ' missing array.
      If value IsNot Nothing Then
        m_DataSize = value.Length
      Else
        m_DataSize = 0
      End If
    End Set
  End Property

  Public Shared Function FromExplicitMessage(message As ExplicitMessage) As MessageExplicitMsgRequest
    Dim myMessage As New MessageExplicitMsgRequest
    myMessage.MessageCode = message.Code
    myMessage.Data = message.Data
    ' True only for the RequestResponse service type; every other type gives False.
    myMessage.UseRequestResponse = message.ServiceType = ExplicitMessageServiceType.RequestResponse
    Return myMessage
  End Function

End Class
End Namespace
