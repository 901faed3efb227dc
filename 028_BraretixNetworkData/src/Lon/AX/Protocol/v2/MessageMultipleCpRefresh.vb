Namespace Lon.AX.Protocol.v2
''' <summary>
''' List of MessageSingleCpRefresh entries; unlike the other collections here, it names no count
''' field.
''' </summary>
Public Class MessageMultipleCpRefresh

  <DecodableCollection(0, Nothing, GetType(MessageSingleCpRefresh))>
  Public ConfigurationProperties As List(Of MessageSingleCpRefresh)

  Public Sub New()
    Me.ConfigurationProperties = New List(Of MessageSingleCpRefresh)
  End Sub

End Class
End Namespace
