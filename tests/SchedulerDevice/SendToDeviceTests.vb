Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums

''' <summary>
''' The Scheduler (part 011) on the BCP stand-in's Controller1: an effective period set as the Effective Period page's Start
''' Period combos set it and a calendar entry are sent to the device by the platform and read back from it.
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

End Class
