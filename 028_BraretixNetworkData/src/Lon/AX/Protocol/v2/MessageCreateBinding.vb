' Binding batch: a count short followed by a list of MessageCreateBindingInfo entries whose
' attribute names that count field.
Namespace Lon.AX.Protocol.v2
Public Class MessageCreateBinding

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public m_NumberOfBindings As Integer


  <DecodableCollection(1, "m_NumberOfBindings", GetType(MessageCreateBindingInfo))>
  Public m_Bindings As List(Of MessageCreateBindingInfo)

  Public Sub New()
    m_Bindings = New List(Of MessageCreateBindingInfo)
  End Sub


End Class
End Namespace
