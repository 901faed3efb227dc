Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.UI.Enums

''' <summary>
''' The Scheduler's (part 011) calendar dates as its date editors build them, in the device's text form that the IP
''' schedule and calendar files carry, and the special events of an IP schedule as they are sent to the device.
''' </summary>
Public Class ScheduleModelTests

    <Fact>
    Public Sub ASundayPickedForADateIsWrittenInTheDeviceFormat()
        Dim sunday As New BacnetDateInfo(StaticYearMenu.Item126, StaticMonthMenu.December, StaticDayMenu.TwentySeventhDay, StaticWeekDayMenu.Sunday)
        Assert.Equal("2026-12-27-Sun", DateInfo.GetDeviceFormatDateText(sunday))
    End Sub

    <Fact>
    Public Sub AnIPSpecialEventIsSentWithItsOwnPriority()
        Dim holiday As New Braretix.Scheduler.Model.Data.IP.BacnetIPSpecialEvent(Nothing) With {.EventPriority = 3}
        holiday.Period = New Braretix.Scheduler.Model.Data.IP.BacnetIPSpecialEventPeriod(New Braretix.Scheduler.Model.Data.IP.BacnetIPCalendarEntry(New Braretix.Scheduler.Model.Data.IP.BacnetIPDateInfo(New Date(2027, 12, 25))))
        Dim sent = holiday.GetBacnetObjectToWrite(Braretix.Scheduler.Model.Enums.ScheduleType.Enumerated)
        Assert.Equal(3UI, sent.EventPriority)
    End Sub

End Class
