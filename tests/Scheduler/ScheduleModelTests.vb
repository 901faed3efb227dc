Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.UI.Enums

''' <summary>
''' The Scheduler's (part 011) calendar dates as its date editors build them, in the device's text form that the IP
''' schedule and calendar files carry.
''' </summary>
Public Class ScheduleModelTests

    <Fact>
    Public Sub ASundayPickedForADateIsWrittenInTheDeviceFormat()
        Dim sunday As New BacnetDateInfo(StaticYearMenu.Item126, StaticMonthMenu.December, StaticDayMenu.TwentySeventhDay, StaticWeekDayMenu.Sunday)
        Assert.Equal("2026-12-27-Sun", DateInfo.GetDeviceFormatDateText(sunday))
    End Sub

End Class
