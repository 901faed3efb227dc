' Months numbered 1 to 12 as on a calendar; 0 names no month.
Namespace Configuration.Bacnet
Public Enum MonthOfYear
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
End Enum
End Namespace
