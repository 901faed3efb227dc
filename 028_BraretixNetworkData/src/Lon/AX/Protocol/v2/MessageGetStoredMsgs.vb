Namespace Lon.AX.Protocol.v2
''' <summary>
''' Stored messages reply: a count short and a list of MessageExplicitMsgResponse entries named to
''' that count, each with its own code and data.
''' </summary>
Public Class MessageGetStoredMsgs

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public NumberOfMessages As Integer
  <DecodableCollection(1, "NumberOfMessages", GetType(MessageExplicitMsgResponse))>
  Public ResponseMessages As List(Of MessageExplicitMsgResponse)

  Public Sub New()
    Me.ResponseMessages = New List(Of MessageExplicitMsgResponse)
  End Sub

End Class
End Namespace
