''' <summary>
''' Event states from Normal at 0 to LifeSafetyAlarm at 5; enrollment entries carry one.
''' </summary>
Public Enum EventState
    Normal = 0
    Fault = 1
    OffNormal = 2
    HighLimit = 3
    LowLimit = 4
    LifeSafetyAlarm = 5
End Enum
