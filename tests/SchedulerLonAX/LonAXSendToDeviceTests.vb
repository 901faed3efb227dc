' Drives the scheduler application against a LON server reached on a local port, with a callback
' that gets the port and the main form. The first test adds two Monday entries to Controller2's
' first schedule and writes them. It then closes the connection, reconnects through the same
' lambda and reads the schedule into a cleared data manager, so the entries can only come from the
' device. The second test connects once, clicks the Import From Device tool strip item and pumps
' messages for a second. It then checks that the schedule is empty and the effective range's start
' month is Any.
Imports System.Windows.Forms
Imports Braretix.Plugin
Imports Braretix.Scheduler.Model.Data.Lon
Imports Braretix.Scheduler.Model.Enums

''' <summary>
''' The Scheduler (part 011) on the BCP stand-in's LON station (stubs/BcpServer) as its LonWorks AX server type opens it: the
''' station's ShortStack controller (Controller2, commissioned and online) is a device the Scheduler takes and reads; a weekly
''' schedule edited is sent to it by LON file transfer and read back from it over a new connection, as after a restart.
''' </summary>
Public Class LonAXSendToDeviceTests

    <Fact>
    Public Sub WeeklyScheduleSentToControllerTwoIsReadBack()
        RunSchedulerOnBcpStandIn(
            Sub(port, form)
                ' Used twice, so the read-back runs over a new connection. Each call opens the
                ' server, takes Controller2 from the network named LON, connects the scheduler to
                ' it and asserts that it is online.
                Dim connect = Function()
                                  Dim opened = ObjectServerCreator.CreateAndOpenLonAXObjectServer(New Dictionary(Of String, String) From {
                                      {"serverendpoint", "127.0.0.1:" & port}, {"username", "admin"}, {"password", "admin"}, {"autoloadnetworktree", "true"}})
                                  Dim device = CType(opened.Server, Braretix.Network.Data.Lon.AX.AXObjectServer).Networks("LON").Devices("Controller2")
                                  Assert.True(Braretix.Scheduler.SchedulerApplication.Instance.IsDeviceSupported(device), "a device the Scheduler takes")
                                  Braretix.Scheduler.SchedulerApplication.Instance.ConnectToDevice(device, False, False, False)
                                  ' Pumps the message queue so work queued while connecting runs
                                  ' before the online check.
                                  Application.DoEvents()
                                  Assert.True(Braretix.Scheduler.SchedulerApplication.Instance.PlatForm.DeviceIsOnline(True), "online")
                                  Return opened
                              End Function
                Dim context = connect()
                Dim platform = Braretix.Scheduler.SchedulerApplication.Instance.PlatForm
                ' The cast assumes the first schedule the device gave is a LON schedule; it throws
                ' otherwise.
                Dim schedule = CType(platform.DataManager.Schedules(0), LonSchedule)
                ' Two entries on Monday: 08:00 with value 1 and 17:30 with value 0.
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule.Add(New LonTimeValue(schedule, #8:00:00 AM#, 1))
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule.Add(New LonTimeValue(schedule, #5:30:00 PM#, 0))
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)
                context.Server.CloseConnection()

                context = connect()
                platform = Braretix.Scheduler.SchedulerApplication.Instance.PlatForm
                ' Emptying the model first means any Monday entry found after the read was written
                ' by the device, not left over from the first connection.
                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                Dim monday = platform.DataManager.Schedules(0).WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule
                ' End-of-period entries are dropped. Each remaining entry is formatted as
                ' two-digit hour and minute plus its value, and the sequence must match in order.
                Assert.Equal({"08:00 Unoccupied", "17:30 Occupied"}, monday.Cast(Of Braretix.Scheduler.Model.Data.TimeValue)().Where(Function(t) Not t.EndOfPeriod).Select(Function(t) String.Format("{0:00}:{1:00} {2}", t.Time.Hour, t.Time.Minute, t.Value)))
                context.Server.CloseConnection()
            End Sub, "LonStandIn.xml")
    End Sub

    <Fact>
    Public Sub ImportFromDeviceOfControllerTwoWithNoScheduleYetShowsAnEmptySchedule()
        RunSchedulerOnBcpStandIn(
            Sub(port, form)
                Dim context = ObjectServerCreator.CreateAndOpenLonAXObjectServer(New Dictionary(Of String, String) From {
                    {"serverendpoint", "127.0.0.1:" & port}, {"username", "admin"}, {"password", "admin"}, {"autoloadnetworktree", "true"}})
                Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                app.ConnectToDevice(CType(context.Server, Braretix.Network.Data.Lon.AX.AXObjectServer).Networks("LON").Devices("Controller2"), False, False, False)
                Application.DoEvents()

                ' Import From Device as the menu runs it, then the effective period's redraw timer (60 ms, every third tick) has its turn.
                Dim controls As Func(Of Control, IEnumerable(Of Control)) = Function(c) c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(controls(x)))
                ' Searches every tool strip in the form's control tree; First throws if no item
                ' has this text.
                controls(form).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.OfType(Of ToolStripItem)()).First(Function(i) i.Text = "Import From Device").PerformClick()
                ' Loops for the full second even when the import finishes sooner, so timers get
                ' their ticks.
                Dim until = Date.Now.AddSeconds(1)
                While Date.Now < until
                    Application.DoEvents()
                End While
                Assert.True(app.PlatForm.DataManager.Schedules(0).IsEmpty())
                ' The effective range's start month is expected to be Any after importing a device
                ' with no schedule.
                Assert.Equal(Braretix.Scheduler.UI.Enums.StaticMonthMenu.Any, app.ScheduleManager.ScheduleEffectiveDateRangeManager.CalendarEntryManager.DateTimeDateRangeStart.Month())
                context.Server.CloseConnection()
            End Sub, "LonStandIn.xml")
    End Sub

End Class
