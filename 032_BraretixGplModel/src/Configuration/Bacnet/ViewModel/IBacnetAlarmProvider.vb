' Exposes an alarm view model property and whether the alarm is enabled.
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
Public Interface IBacnetAlarmProvider

    ReadOnly Property AlarmProperty As GenericProperty(Of BacnetAlarmViewModel)
    ReadOnly Property AlarmEnabled As Boolean

End Interface
End Namespace
