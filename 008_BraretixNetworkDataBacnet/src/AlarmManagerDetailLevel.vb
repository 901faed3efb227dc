''' <summary>
''' Three detail levels, from the alarm list only up to exhaustive.
''' </summary>
Public Enum AlarmManagerDetailLevel
    AlarmListOnly = 0
    Basic = 1
    Exhaustive = 2
End Enum
