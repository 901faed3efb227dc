' Builds calendar entries for the scheduler model from a single date, a date range, a
' month/week/weekday pattern, a network-layer calendar entry, or a byte buffer.
Imports System


Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Tool
Imports Braretix.Network.Data.Bacnet

Namespace Model.Data.Bacnet

    Public Class BacnetCalendarEntry
        Inherits CalendarEntry

        Public Sub New()

        End Sub

        Public Sub New(ByVal value As BacnetDateRange)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal value As BacnetDateInfo)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal month As StaticMonthMenu, ByVal week As StaticWeekMenu, ByVal weekday As StaticWeekDayMenu)
            Me.WeekNDay = New BacnetWeekAndDayInfo(month, week, weekday)
            ' DataType is set together with WeekNDay so that the entry is treated as a
            ' week-and-day recurrence.
            DataType = RecurringType.WeekAndDay
        End Sub

        ''' <summary>
        ''' Only one source field is used, checked in this order: Date, then DateRange. When both
        ''' are Nothing, WeekAndDay is rebuilt from its binary data starting at byte 0.
        ''' </summary>
        Public Sub New(ByVal value As Braretix.Network.Data.Bacnet.CalendarEntry)


            If value.Date IsNot Nothing Then
                [Date] = New BacnetDateInfo(value.Date)
            ElseIf value.DateRange IsNot Nothing Then
                ' DirectCast throws InvalidCastException at run time if either end of the range is
                ' not already a BacnetDateInfo.
                Me.DateRange = New BacnetDateRange(DirectCast(value.DateRange.StartDate, BacnetDateInfo), DirectCast(value.DateRange.EndDate, BacnetDateInfo))
            Else
                WeekNDay = new BacnetWeekAndDayInfo(value.WeekAndDay.BinaryData, 0 )
            End If
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)

            ' The entry starts as an Any/Any/Any week-and-day entry, so it has a defined type
            ' before ReadData fills it from the buffer.
            Me.New(StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any)

            ReadData(value, offset)
        End Sub
        

    End Class
End Namespace
