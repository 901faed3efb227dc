''' <summary>
''' Alarm filter choices, from None at 0 through All at 4.
''' </summary>
Public Enum BacnetAlarmFilter
    None = 0
    ActiveUnacknowledged = 1
    InactiveUnacknowledged = 2
    ActiveAcknowledged = 3
    All = 4
End Enum
