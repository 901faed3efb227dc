' Date range whose two ends are BacnetDateInfo objects, built from Dates, menu selections, a
' network range or raw bytes. The parameterless form spans today to today. The byte form starts
' from that range and then reads over it.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.Bacnet
    Public Class BacnetDateRange
        Inherits DateRange

        Const FileIndex As Long = 1

        Public Sub New()
            Me.New(Date.Now, Date.Now)
        End Sub

        Public Sub New(ByVal startdate As Date, ByVal enddate As Date)
            MyBase.New(New BacnetDateInfo(startdate),
                       New BacnetDateInfo(enddate))
        End Sub

        Public Sub New(ByVal startdate As BacnetDateInfo, ByVal enddate As BacnetDateInfo)
            MyBase.New(startdate, enddate)
        End Sub

        ''' <summary>
        ''' Parameters come day, month, year, but BacnetDateInfo takes year, month, day. Both ends
        ''' get StaticWeekDayMenu.Any as their weekday.
        ''' </summary>
        Public Sub New(ByVal startDay As StaticDayMenu, ByVal startMonth As StaticMonthMenu, ByVal startYear As StaticYearMenu, ByVal endDay As StaticDayMenu, ByVal endMonth As StaticMonthMenu, ByVal endYear As StaticYearMenu)
            MyBase.New(New BacnetDateInfo(startYear, startMonth, startDay, StaticWeekDayMenu.Any),
                       New BacnetDateInfo(endYear, endMonth, endDay, StaticWeekDayMenu.Any))
        End Sub

        ''' <summary>
        ''' Both network ends are cast directly, so each must convert to BacnetDateInfo or the cast
        ''' throws InvalidCastException.
        ''' </summary>
        Public Sub New(ByVal value As Network.Data.Bacnet.DateRange)
            Me.New(CType(value.StartDate, BacnetDateInfo),
                   CType(value.EndDate, BacnetDateInfo))
        End Sub

        Public Sub New(ByVal value() As Byte, ByVal offset As Integer)
            Me.New()
            ReadData(value, offset)
        End Sub

    End Class
End Namespace
