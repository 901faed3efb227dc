' Response form of an explicit message: a code plus length-prefixed raw data, with no
' request/response flag. Its decode orders jump from 0 to 2. MessageInfoDictionary only compares
' order values when sorting, so the gap leaves the field sequence unchanged.
Namespace Lon.AX.Protocol.v2
Public Class MessageExplicitMsgResponse

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public MessageCode As Integer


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
      If value IsNot Nothing Then
        m_DataSize = value.Length
      Else
        m_DataSize = 0
      End If
    End Set
  End Property

  Public Shared Function FromExplicitMessage(message As ExplicitMessage) As MessageExplicitMsgResponse
    Dim myMessage As New MessageExplicitMsgResponse
    myMessage.MessageCode = message.Code
    ' Goes through the Data property so the size field is set as well.
    myMessage.Data = message.Data
    Return myMessage
  End Function

End Class
End Namespace
