Namespace Lon.AX.Protocol.v2
''' <summary>
''' Network variable property reply: one short decoded into PropertyValue.
''' </summary>
Public Class MessageGetNvProperty

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public PropertyValue As Integer

End Class
End Namespace
