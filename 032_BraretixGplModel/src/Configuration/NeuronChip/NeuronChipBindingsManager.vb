' Builds a fan-in table for one network variable from its hub links and writes it into a device
' file over LON file transfer. Each variable from index 14 onward owns a 161-byte record: 160
' bytes of subnet/node pairs, then a trailing count byte.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Collections

Namespace Configuration.NeuronChip
  Public Class NeuronChipBindingsManager
    Private Const MaxNumberOfBindings As Integer = 80
    Private Const StartingFanInIndex As Integer = 14
    Public Sub New(ByVal platform As Platforms.Platform)
      m_platform = platform
    End Sub

    Private m_platform As Platforms.Platform

    Public Sub SynchronizeFanInAverageBinding(ByVal nvIndex As Integer)
      If nvIndex < StartingFanInIndex Then
        Throw New ArgumentOutOfRangeException("nvIndex", String.Format(My.Resources.Model_Strings.NeuronChipBindingsManager_SynchronizeFanInAverageBinding_InvalideNvIndex, nvIndex + 1))
      End If
      ' Indices 0 through 160 give 161 bytes, and unused pair slots stay zero.
      Dim data As Byte() = New Byte(160) {}
      Dim param As Integer
      Dim nviList = CType(m_platform, NeuronChipPlatform).GetNetworkVariable(nvIndex, False).GetHubList(False)
      nviList.Sort()
      For Each link As NetworkVariableLink In nviList
        data(param) = CByte(link.SubnetId)
        data(param + 1) = CByte(link.NodeId)
        param += 2
      Next
      ' The count of pairs: three links leave param at 6, so 3 is stored.
      data(160) = CByte(param \ 2)
      Dim ft = New FileTransfer
      ft.FileIndex = &HF
      ' Records are packed back to back, so nvIndex 15 starts at byte 161.
      ft.StartPosition = (nvIndex - StartingFanInIndex) * 161
      ft.Data = data
      CType(m_platform.Device, LonDevice).WriteFtpFile(ft)
    End Sub
  End Class
End Namespace
