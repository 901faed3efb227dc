' Supplies the LON-specific variants of the scheduler model types: calendar reference, dimension,
' calendar, calendar entry and daily schedule. Most constructors forward to the base type. Those
' that take a byte array and offset first build the object through another constructor, then parse
' it with ReadData. Each calendar entry constructor fills exactly one of Date, DateRange or
' WeekNDay and sets DataType to match. The daily schedule can also be built by copying a BACnet
' daily schedule's time values into LonTimeValue objects bound to the owning schedule.
Imports Braretix.Gpl.Model.Platforms.Common

Namespace Model.Data.Lon
    Public Class LonCalendarReference
        Inherits CalendarReference
        Public Sub New(ByVal value As UInt32, ByVal name As String)
            MyBase.New(value, name)
        End Sub
    End Class
    Public Class LonSchedulerDimension
        Inherits SchedulerDimension
        Public Sub New(ByVal value As DeviceTemplates.DeviceTemplate)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Only event limits are taken from the template here, and the base implementation is not
        ''' called.
        ''' </summary>
        Protected Overrides Sub LoadDeviceTemplate(value As DeviceTemplates.DeviceTemplate)
            LoadEventLimits(value)
        End Sub
    End Class

    Public Class LonCalendar
        Inherits Calendar

        ''' <summary>
        ''' Index-based setup runs before ReadData parses the bytes at offset.
        ''' </summary>
        Public Sub New(ByVal value() As Byte, ByVal offset As Integer, ByVal index As Integer)
            Me.New(index)
            ReadData(value, offset)
        End Sub

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Public Sub New(ByVal value As Braretix.Scheduler.Model.Enums.ScheduleType, ByVal index As Integer)
            Me.New(index)
        End Sub
    End Class
    Public Class LonCalendarEntry
        Inherits CalendarEntry

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As LonDateRange)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal value As LonDateInfo)
            [Date] = value
            DataType = Enums.RecurringType.Date
        End Sub

        Public Sub New(ByVal value As LonWeekAndDayInfo)
            WeekNDay = value
            DataType = Enums.RecurringType.WeekAndDay
        End Sub

        ''' <summary>
        ''' Builds a week-and-day entry from the three menu selections.
        ''' </summary>
        Public Sub New(ByVal month As UI.Enums.StaticMonthMenu, ByVal week As UI.Enums.StaticWeekMenu, ByVal weekday As UI.Enums.StaticWeekDayMenu)
            WeekNDay = New LonWeekAndDayInfo(month, week, weekday)
            DataType = Enums.RecurringType.WeekAndDay
        End Sub

        ''' <summary>
        ''' Date is checked first, then DateRange, and WeekAndDay is the fallback. A source that has
        ''' both a Date and a DateRange becomes a Date entry.
        ''' </summary>
        Public Sub New(ByVal value As Network.Data.Bacnet.CalendarEntry)
            If (value.Date IsNot Nothing) Then
                [Date] = New LonDateInfo(value.Date)
                DataType = Enums.RecurringType.Date
            ElseIf (value.DateRange IsNot Nothing) Then
                DateRange = New LonDateRange(value.DateRange, 0)
                DataType = Enums.RecurringType.DateRange
            Else
                ' The week-and-day value is rebuilt from the source's raw bytes, read from offset
                ' 0.
                WeekNDay = New LonWeekAndDayInfo(value.WeekAndDay.BinaryData, 0)
                DataType = Enums.RecurringType.WeekAndDay
            End If
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
            ReadData(value, offset)
        End Sub
    End Class

    Public Class LonDailySchedule
        Inherits DailySchedule
        Public Sub New(ByVal owner As LonSchedule, ByVal index As DayOfWeek)
            MyBase.new(owner, index)
            ' The owner is assigned again here, after the base constructor has received it.
            Schedule = owner
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Network.Data.Bacnet.DailySchedule, ByVal index As DayOfWeek)
            Me.New(owner, index)

            ' The loop variable takes the element type of the source schedule. Each element is
            ' copied into a new value bound to owner.
            For Each current In value.DaySchedule
                DaySchedule.Add(New LonTimeValue(owner, current))
            Next
        End Sub

        ''' <summary>
        ''' Day setup through the owner and index constructor comes before ReadData parses the bytes
        ''' at offset.
        ''' </summary>
        Public Sub New(ByVal owner As LonSchedule, ByVal value() As Byte, ByVal offset As Integer, ByVal index As DayOfWeek)
            Me.New(owner, index)
            ReadData(value, offset)
        End Sub

    End Class
End Namespace
