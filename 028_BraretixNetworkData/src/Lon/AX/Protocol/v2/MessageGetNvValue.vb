Namespace Lon.AX.Protocol.v2
''' <summary>
''' Raw network variable value: a size short and the bytes that name it, starting at decode order 1.
''' </summary>
Public Class MessageGetNvValue

  <Decodable(1, Nothing, TransactionDataType.Short)>
  Private m_RawValueSize As Integer

  <Decodable(2, "m_RawValueSize", TransactionDataType.Raw)>
  Public RawValue() As Byte

End Class
End Namespace
