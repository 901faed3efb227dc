''' <summary>
''' The month octet of BACnetWeekNDay (21): 1 to 12, then odd months, even months and any.
''' </summary>
Public Enum WeekAndDayMonth
    January = 1
    February = 2
    March = 3
    April = 4
    May = 5
    June = 6
    July = 7
    August = 8
    September = 9
    October = 10
    November = 11
    December = 12
    OddMonths = 13
    EvenMonths = 14
    Any = &HFF
End Enum
