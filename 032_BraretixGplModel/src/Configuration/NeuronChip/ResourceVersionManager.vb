' Reads the stored version and date of a configurable resource from a device file over LON file
' transfer. Each resource kind has its own base offset, and each instance has a 12-byte record
' after it. The reply is split into a version at byte 0 and a date at byte 4.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Lon

Namespace Configuration.NeuronChip
  Public NotInheritable Class ResourceVersionManager
    Private Sub New()

    End Sub

    Public Const ResourceInfoSize As Integer = 12

    Public Shared Function GetResourceVersion(ByVal resource As ConfigurableResource, ByVal platform As Platform) As ResourceVersionInfo
      Dim pos As Integer
      ' The exact runtime type is matched, and a type that is not listed keeps offset 0.
      Select Case resource.GetType
        Case GetType(Configuration.NeuronChip.NeuronChipHardwareInput)
          pos = 12
        Case GetType(Configuration.NeuronChip.NeuronChipHardwareOutput)
          pos = 372
        Case GetType(Configuration.NeuronChip.NeuronChipPid)
          pos = 1092
        Case GetType(Configuration.NeuronChip.NeuronChipTimerResource)
          pos = 732
        Case GetType(Configuration.NeuronChip.NeuronChipWirelessInputResource)
          pos = 1932
        Case GetType(Configuration.NeuronChip.NeuronChipWirelessModuleResource)
          pos = 1572
      End Select
      ' For example, timer index 2 reads from 732 + 24 = 756.
      pos += ResourceInfoSize * (resource.Index)

      Dim ft = New FileTransfer
      ft.FileIndex = &HD
      ft.ReadBufferLength = ResourceInfoSize
      ft.StartPosition = pos
      CType(platform.Device, LonDevice).ReadFtpFile(ft)

      Dim vInfo = New ResourceVersionInfo
      vInfo.SetVersionBinary(ft.Data, 0)
      vInfo.SetDateBinary(ft.Data, 4)
      Return vInfo
    End Function

    Public Shared Sub SetResourceVersion(ByVal resource As ConfigurableResource, ByVal platform As Platform)

    End Sub
  End Class
End Namespace
