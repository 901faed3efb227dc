' Learn-mode controller: StartLearnMode and StopLearnMode bracket the mode, LearnedDataReceived is
' its event, and three read-only properties expose device ID, RSSI and equipment profile.
Namespace Configuration.Common
    Public Interface IEnOceanDeviceLearnManager
        ReadOnly Property DeviceId As String

        ReadOnly Property RSSI As Short

        ReadOnly Property EquipmentProfile As Integer

        Sub StartLearnMode()
        Sub StopLearnMode()

        Event LearnedDataReceived(sender As Object, e As EventArgs)
    End Interface

End Namespace
