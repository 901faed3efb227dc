' Numbers real-time clock date and time parts; value 1 is unassigned.
Namespace Compilation.IP
    Public Enum IPRealTimeClockComponent
        Year = 0
        Month = 2
        Day = 3
        Hour = 4
        Minute = 5
        Second = 6
        DayOfWeek = 7
    End Enum
End Namespace
