Namespace Lon.AX.Protocol.v2
''' <summary>
''' Binding removal batch: a count short and a list of MessageRemoveBindingInfo entries named to
''' that count.
''' </summary>
Public Class MessageRemoveBinding

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public m_NumberOfBindings As Integer

  <DecodableCollection(1, "m_NumberOfBindings", GetType(MessageRemoveBindingInfo))>
  Public m_Bindings As List(Of MessageRemoveBindingInfo)

  Public Sub New()
    m_Bindings = New List(Of MessageRemoveBindingInfo)
  End Sub

End Class
End Namespace
