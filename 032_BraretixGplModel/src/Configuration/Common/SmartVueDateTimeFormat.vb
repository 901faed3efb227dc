' SmartVue date and time display formats valued 0 to 8; each obsolete member records in
' ObsoleteValueReplacement the Time or Date member plus the matching time or date format value.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum SmartVueDateTimeFormat
        ''' <summary>
        ''' "5|0" reads as Time = 5 with time format 0; Time12h below maps the same way to "5|1".
        ''' </summary>
        <[Obsolete]("For backward compatibility only. Use Time = 5 in conjunction with the SmartVueTimeFormat enumeration instead."), ObsoleteValueReplacement("5|0")>
        <Description("Time (24h)")>
        Time24h

        <[Obsolete]("For backward compatibility only. Use Time = 5 in conjunction with the SmartVueTimeFormat enumeration instead."), ObsoleteValueReplacement("5|1")>
        <Description("Time (12h)")>
        Time12h

        ''' <summary>
        ''' "6|0" pairs Date = 6 with SmartVueDateFormat.DayAndMonth, which is 0 in that enum.
        ''' </summary>
        <[Obsolete]("For backward compatibility only. Use Date = 6 in conjunction with the SmartVueDateFormat enumeration instead."), ObsoleteValueReplacement("6|0")>
        <Description("Day and Month")>
        DayAndMonth

        ''' <summary>
        ''' Year at 3 is not obsolete, so the current formats are Year, Time, Date, DateHoursMinutes
        ''' and text.
        ''' </summary>
        <Description("Year")>
        Year

        <[Obsolete]("For backward compatibility only. Use Date = 6 in conjunction with the SmartVueDateFormat enumeration instead."), ObsoleteValueReplacement("6|1")>
        <Description("Month and Day")>
        MonthAndDay

        <Description("Time")>
        Time

        <Description("Date")>
        [Date]

        <Description("Date, hours and minutes")>
        DateHoursMinutes
        ' Bacnet configurator names
        [text]
    End Enum
End Namespace
