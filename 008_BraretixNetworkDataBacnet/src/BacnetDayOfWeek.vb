''' <summary>
''' Days numbered from Monday at 1 to Sunday at 7; 255 means any day.
''' </summary>
Public Enum BacnetDayOfWeek
    Monday = 1
    Tuesday = 2
    Wednesday = 3
    Thursday = 4
    Friday = 5
    Saturday = 6
    Sunday = 7
    Any = 255
End Enum
