' Time spans as whole seconds, taking a month as 30 days and a year as 360; each plural member
' equals the next larger singular.
Namespace Graphics.TrendLog
''' <summary>
''' Date Time Measures in seconds
''' </summary>
Public Enum DateTimeMeasure
    None = 0
    Second = 1
    Minute = 60
    ''' <summary>
    ''' Because members share values, such as Seconds and Minute both being 60, converting one to
    ''' text may give either name.
    ''' </summary>
    Seconds = 60
    Hour = 60 * 60
    Minutes = 60 * 60
    Day = 24 * 60 * 60
    Hours = 24 * 60 * 60
    Month = 30 * 24 * 60 * 60
    Days = 30 * 24 * 60 * 60
    Year = 12 * 30 * 24 * 60 * 60
    Months = 12 * 30 * 24 * 60 * 60
End Enum
End Namespace
