' Job handle reply: a length short followed by the handle string that names it.
Namespace Lon.AX.Protocol.v2
Public Class MessageGetJobHandle

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Private m_JobHandleSize As Integer

  <Decodable(1, "m_JobHandleSize", TransactionDataType.String)>
  Public JobHandle As String

End Class
End Namespace
