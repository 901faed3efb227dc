' Exposes the alarm parameters and enable property, along with a plain Boolean enable value and
' the alarm kind.
Namespace Configuration.Bacnet
Public Interface IBacnetAlarmParametersProvider
    ReadOnly Property AlarmParameters As BacnetAlarmParametersProperty
    ReadOnly Property AlarmEnable As BooleanProperty
    ReadOnly Property AlarmEnableValue As Boolean
    ReadOnly Property AlarmType As BacnetAlarmType
End Interface
End Namespace
