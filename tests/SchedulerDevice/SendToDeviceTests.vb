Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums

''' <summary>
''' The Scheduler (part 011) on the BCP stand-in's Controller1: an effective period set as the Effective Period page's Start
''' Period combos set it and a calendar entry, a special event's priority and a schedule's name are sent to the device by the
''' platform and read back from it.
''' </summary>
Public Class SendToDeviceTests

    <Fact>
    Public Sub EffectivePeriodAndCalendarEntrySentToTheControllerAreReadBack()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                Dim platform = app.PlatForm
                ' Enumerated with no enum of its own (a schedule's Type after its TypeCode is set so) defaults to an Occupancy value
                Dim convert = GetType(Braretix.Scheduler.SchedulerApplication).Assembly.GetType("Braretix.Scheduler.Tool.Convert")
                Assert.Equal("Occupancy", convert.GetMethod("GetDefaultValueByType").Invoke(Nothing, New Object() {ScheduleType.Enumerated, GetType(System.Enum)}).GetType().Name)

                app.ScheduleManager.ScheduleEffectiveDateRangeManager.CalendarEntryManager.DateTimeDateRangeStart.SetDate(New Date(2026, 12, 1))
                platform.DataManager.Calendars(0).CalendarEntries.Add(New BacnetCalendarEntry(New BacnetDateInfo(New Date(2026, 12, 30))))
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)

                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                Dim start = platform.DataManager.Schedules(0).EffectivePeriod.StartDate
                Assert.Equal({1, 12, 2026 - 1900}, {start.Day, start.Month, start.Year})
                Assert.Equal(New Date(2026, 12, 30), platform.DataManager.Calendars(0).CalendarEntries.Single().Date.ToSystemDate())
            End Sub)
    End Sub

    <Fact>
    Public Sub SpecialEventPrioritySentToTheControllerIsReadBack()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                Dim platform = app.PlatForm
                Dim schedule = CType(platform.DataManager.Schedules(0), BacnetSchedule)
                schedule.TypeValue = ScheduleType.Enumerated
                Dim holiday As New BacnetSpecialEvent(schedule) With {.EventPriority = 3}
                holiday.Period = New BacnetSpecialEventPeriod(New BacnetCalendarEntry(New BacnetDateInfo(New Date(2026, 12, 25))))
                holiday.ListOfTimeValues.Add(New BacnetTimeValue(schedule, New Date(2026, 12, 25, 8, 0, 0), 1))
                schedule.SpecialDayEvents.Add(holiday)
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)

                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                Assert.Equal(3UI, platform.DataManager.Schedules(0).SpecialDayEvents.Single().EventPriority)
            End Sub)
    End Sub

    <Fact>
    Public Sub ScheduleNameWithAnAccentSentToTheControllerIsReadBackWhole()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                Dim platform = app.PlatForm
                Dim schedule = CType(platform.DataManager.Schedules(0), BacnetSchedule)
                Dim name As String = "K" & ChrW(&HFC) & "che"
                schedule.TypeValue = ScheduleType.Enumerated
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Tuesday).DaySchedule.Add(New BacnetTimeValue(schedule, #8:00:00 AM#, 1))
                schedule.Name = name
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)

                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                Assert.Equal(name, platform.DataManager.Schedules(0).Name)
            End Sub)
    End Sub

End Class
