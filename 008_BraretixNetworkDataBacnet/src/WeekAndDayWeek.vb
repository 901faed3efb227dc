''' <summary>
''' Picks a week of the month by day range; &amp;HFF means any week.
''' </summary>
Public Enum WeekAndDayWeek
    Days1To7 = 1
    Days8To14 = 2
    Days15To21 = 3
    Days22To28 = 4
    Days29To31 = 5
    Last7Days = 6
    Any = &HFF
End Enum
