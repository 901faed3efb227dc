' Start/end date pair for LON schedules whose two ends are LonDateInfo objects, built from dates,
' menu selections, a Bacnet range or bytes.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.Lon

    Public Class LonDateRange
        Inherits DateRange

        Public Sub New()
            ' With no arguments, both ends are today.
            Me.New(Date.Now, Date.Now)
        End Sub

        Public Sub New(ByVal startdate As Date, ByVal enddate As Date)
            MyBase.new(New LonDateInfo(startdate), New LonDateInfo(enddate))
        End Sub

        Public Sub New(ByVal startdate As LonDateInfo, ByVal enddate As LonDateInfo)
            MyBase.New(startdate, enddate)
        End Sub

        Public Sub New(ByVal value As Network.Data.Bacnet.DateRange, ByVal offset As Integer)
            ' Each end is copied into a LonDateInfo, whatever date type the range holds.
            Me.New(New LonDateInfo(value.StartDate), New LonDateInfo(value.EndDate))
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
            ' Starts as today-to-today, then ReadData replaces the range from value at offset.
            Me.New()
            ReadData(value, offset)
        End Sub

        Public Sub New(ByVal startDay As StaticDayMenu, ByVal startMonth As StaticMonthMenu, ByVal startYear As StaticYearMenu, ByVal endDay As StaticDayMenu, ByVal endMonth As StaticMonthMenu, ByVal endYear As StaticYearMenu)
            ' Arguments arrive as day, month, year but LonDateInfo takes year, month, day; both
            ' ends get StaticWeekDayMenu.Any, so they match any weekday.
            MyBase.new(New LonDateInfo(startYear, startMonth, startDay, StaticWeekDayMenu.Any), New LonDateInfo(endYear, endMonth, endDay, StaticWeekDayMenu.Any))
        End Sub

    End Class

End Namespace
