Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Model.Enums


    ''' <summary>
    ''' Represents the different recurring type.
    ''' </summary>
    <DisplayName("RecurringType", 0, "Recurring Type")> _
    Public Enum RecurringType
        ''' <summary>
        ''' specifies the exact date 
        ''' </summary>
        <DisplayName("Date", 0, "Date")> _
        [Date] = 0

        ''' <summary>
        ''' Specifies an interval of date
        ''' </summary>
        <DisplayName("DateRange", 1, "Date Range")> _
        DateRange = 1

        ''' <summary>
        ''' Specifies week and day of month
        ''' </summary>
        <DisplayName("WeekAndDay", 2, "Week And Day")> _
        WeekAndDay = 2

        ''' <summary>
        ''' Specifies a reference to a calendar
        ''' </summary>
        <DisplayName("Reference", 3, "Reference")> _
        Reference = 3

        ''' <summary>
        ''' Every year on a month and day; every month on a day.
        ''' </summary>
        <DisplayName("Year", 4, "Year")> _
        Year = 4
        <DisplayName("Month", 5, "Month")> _
        Month = 5

        ''' <summary>
        ''' An entry whose type byte is unconfigured (&amp;HFF) in the device.
        ''' </summary>
        <DisplayName("Unconfigure", 255, "Unconfigure")> _
        Unconfigure = 255

    End Enum
End Namespace
