' Device list reply: a count short and a TemplateDeviceInfo collection tied to it, with ByteOffset
' 2 passed to the collection attribute as an extra argument.
Namespace Lon.AX.Protocol.v2
Public Class TemplateDevicesInfo

  Private Const ByteOffset As Integer = 2

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Private m_NumberOfDevices As Short

  <DecodableCollection(1, "m_NumberOfDevices", GetType(TemplateDeviceInfo), ByteOffset)>
  Public Devices As List(Of TemplateDeviceInfo)  'shared and local devices


  Public Sub New()
    Me.Devices = New List(Of TemplateDeviceInfo)
  End Sub


End Class
End Namespace
