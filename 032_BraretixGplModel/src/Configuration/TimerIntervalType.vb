' Second is 1, Minute 2 and Hour 3; no member is 0.
Namespace Configuration
Public Enum TimerIntervalType

    Second = 1

    Minute = 2

    Hour = 3

End Enum
End Namespace
