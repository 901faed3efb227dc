' Day and month order for SmartVue dates; DayAndMonth is 0 and MonthAndDay is 1.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum SmartVueDateFormat
        <Description("Day and Month")>
        DayAndMonth

        <Description("Month and Day")>
        MonthAndDay
    End Enum
End Namespace
