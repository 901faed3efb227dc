' Calendar units ordered from largest to smallest, Year at zero and Second at five.
Namespace Graphics.TrendLog
Public Enum TimeMode
    Year
    Month
    Day
    Hour
    Minute
    Second
End Enum

End Namespace
