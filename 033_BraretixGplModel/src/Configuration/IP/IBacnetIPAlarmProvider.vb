' Exposes an alarm wrapped in a generic property and a read-only enabled flag.
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Interface IBacnetIPAlarmProvider
        ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm)

        ReadOnly Property AlarmEnabled As Boolean
    End Interface

End Namespace
