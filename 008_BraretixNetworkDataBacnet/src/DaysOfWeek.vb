''' <summary>
''' Weekdays numbered from Monday at 0, unlike BacnetDayOfWeek, which starts at 1.
''' </summary>
Public Enum DaysOfWeek
    Monday = 0
    Tuesday = 1
    Wednesday = 2
    Thursday = 3
    Friday = 4
    Saturday = 5
    Sunday = 6
End Enum
