Imports Braretix.Scheduler.Model.Enums

''' <summary>
''' File › Remove of the Scheduler (part 011) on the BCP stand-in's Controller1: the schedule removed is the one chosen, in
''' the device file Send and Import From Device use; with no device, Remove is not offered.
''' </summary>
Public Class RemoveFromDeviceTests

    <Fact>
    Public Sub CurrentScheduleRemovedFromDeviceIsEmptyAndTheOtherStaysWhole()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                Dim platform = app.PlatForm
                For index = 0 To 1
                    Dim schedule = CType(platform.DataManager.Schedules(index), Braretix.Scheduler.Model.Data.Bacnet.BacnetSchedule)
                    schedule.TypeValue = ScheduleType.Enumerated
                    schedule.WeekSchedule.DaySchedules(DayOfWeek.Tuesday).DaySchedule.Add(New Braretix.Scheduler.Model.Data.Bacnet.BacnetTimeValue(schedule, #8:00:00 AM#, 1))
                Next
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)

                ' What Remove › Current Schedule from Device does on Yes
                platform.DeleteSchedulerBinaryObject(platform.DataManager.Schedules(0))
                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                ' The template's ten schedules, as GFX sends them by its memory map
                Assert.Equal(10, platform.DataManager.Schedules.Count)
                Assert.True(platform.DataManager.Schedules(0).IsEmpty())
                Dim other = platform.DataManager.Schedules(1)
                Assert.Equal(ScheduleType.Enumerated, other.TypeValue)
                Assert.Equal(1, other.WeekSchedule.DaySchedules(DayOfWeek.Tuesday).DaySchedule.Cast(Of Braretix.Scheduler.Model.Data.TimeValue)().Count(Function(t) Not t.EndOfPeriod))
            End Sub)
    End Sub

    <Fact>
    Public Sub RemoveIsNotOfferedAfterTheDeviceIsLeft()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                Dim remove = app.ToolBarsManager.Tools(Braretix.Scheduler.UI.Enums.FileMenu.Remove.ToString()).SharedProps
                Assert.True(remove.Visible)
                ' File › Connect To Server leaves the device first; its dialog cancelled, no device follows
                app.ConnectToDevice(Nothing, False, False, False)
                Assert.False(remove.Visible)
            End Sub)
    End Sub

End Class
