' Distinguishes schedule objects from calendar objects, valued 0 and 1.
Namespace Configuration.Common
    Public Enum ScheduleObjectType
        Schedule
        Calendar
    End Enum
End Namespace
