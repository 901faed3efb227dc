' Alarm is 0 and Event is 1. Brackets let Event, a keyword, name a member.
Namespace Configuration.Bacnet
Public Enum BacnetAlarmNotifyType
    Alarm = 0
    [Event] = 1
End Enum
End Namespace
