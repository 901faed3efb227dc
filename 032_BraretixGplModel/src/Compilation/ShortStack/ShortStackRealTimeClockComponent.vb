' Clock fields by number; Year defaults to 0 and Month starts at 2.
Namespace Compilation.ShortStack
Public Enum ShortStackRealTimeClockComponent
    Year
    Month = 2
    Day = 3
    Hour = 4
    Minute = 5
    Second = 6
    DayOfWeek = 7
End Enum
End Namespace
