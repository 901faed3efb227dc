Namespace Lon.AX.Protocol.v2
''' <summary>
''' Job state reply: one short decoded into JobState.
''' </summary>
Public Class MessageGetJobState

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public JobState As Integer

End Class
End Namespace
