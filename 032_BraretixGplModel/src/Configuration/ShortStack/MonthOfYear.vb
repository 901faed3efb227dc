' January is 1, so each value equals the calendar month number that DateTime.Month gives.
Namespace Configuration.ShortStack
    Public Enum MonthOfYear
        January = 1
        February
        March
        April
        May
        June
        July
        August
        September
        October
        November
        December
    End Enum
End Namespace
