' These tests open an LNS object server, show the Scheduler main window and connect the
' application to Controller2, then edit the platform's first schedule in memory and send it to the
' device. Each test clears the data manager and reads the schedule back, so what it compares came
' through the device rather than from memory. The second test also writes an XML export and the
' database, reconnects, and checks that the device read and the file read give the same text built
' by Summary. Both tests copy the LnsStandIn.xml bytes before starting and write them back in
' Finally.
Imports System.Windows.Forms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Plugin
Imports Braretix.Scheduler.Model.Data.Lon
Imports Braretix.Scheduler.Model.Enums

''' <summary>
''' The Scheduler (part 011) on the LNS stand-in's network (stubs/LNS) as its LNS server type opens it: a weekly schedule of
''' Controller2 is sent to the device by the platform's file transfer and read back from it.
''' </summary>
Public Class LnsSendToDeviceTests

    <Fact>
    Public Sub WeeklyScheduleSentToControllerTwoIsReadBack()
        ' The stand-in writes files sent to a device into its database: the sample database is put back afterwards.
        Dim database As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LnsStandIn.xml")
        ' The bytes are read before the Try, so if the file cannot be read the test fails without
        ' running its Finally.
        Dim original As Byte() = File.ReadAllBytes(database)
        ' InitializeDll has to run before Main is constructed, as it does in the start tests.
        Braretix.Scheduler.SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Try
            Dim context = ObjectServerCreator.CreateAndOpenLnsObjectServer(New Dictionary(Of String, String) From {{"network", "StandInNetwork"}})
            Using form As New Braretix.Scheduler.Main()
                form.Show()
                Application.DoEvents()
                Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                Dim device = CType(context.Network, Braretix.Network.Data.Lon.LonNetwork).DeviceFolders("Building").DeviceFolders("Floor 1").Devices("Controller2")
                app.ConnectToDevice(device, False, False, False)
                ' Lets the window handle the messages the connection queued before the platform is
                ' read.
                Application.DoEvents()
                Dim platform = app.PlatForm
                Dim schedule = CType(platform.DataManager.Schedules(0), LonSchedule)
                ' By the assertion below, value 1 reads back as Unoccupied and value 0 as
                ' Occupied.
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule.Add(New LonTimeValue(schedule, #8:00:00 AM#, 1))
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule.Add(New LonTimeValue(schedule, #5:30:00 PM#, 0))
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)

                ' Without this clear, the schedule edited in memory would still be there and the
                ' read could not be checked.
                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                Dim monday = platform.DataManager.Schedules(0).WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule
                ' EndOfPeriod entries are left out, and each remaining value prints by its string
                ' form, so 8:00 with value 1 becomes "08:00 Unoccupied".
                Assert.Equal({"08:00 Unoccupied", "17:30 Occupied"}, monday.Cast(Of Braretix.Scheduler.Model.Data.TimeValue)().Where(Function(t) Not t.EndOfPeriod).Select(Function(t) String.Format("{0:00}:{1:00} {2}", t.Time.Hour, t.Time.Minute, t.Value)))
            End Using
            context.Server.CloseConnection()
        Finally
            ' The application outlives its window, so it is disposed here whether or not an
            ' assertion failed.
            Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
            File.WriteAllBytes(database, original)
        End Try
    End Sub

    <Fact>
    Public Sub ScheduleSentReadsBackWithItsOccupancyValues()
        Dim database As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LnsStandIn.xml")
        Dim original As Byte() = File.ReadAllBytes(database)
        Braretix.Scheduler.SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Try
            Using form As New Braretix.Scheduler.Main(), folder As New TempFolder()
                form.Show()
                Application.DoEvents()
                Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                ' Each call opens a fresh LNS server and connects to Controller2 again, then
                ' returns the context so the caller can close it.
                Dim connect = Function()
                                  Dim context = ObjectServerCreator.CreateAndOpenLnsObjectServer(New Dictionary(Of String, String) From {{"network", "StandInNetwork"}})
                                  app.ConnectToDevice(CType(context.Network, LonNetwork).DeviceFolders("Building").DeviceFolders("Floor 1").Devices("Controller2"), False, False, False)
                                  Application.DoEvents()
                                  Return context
                              End Function
                Dim current = connect()
                Dim platform = app.PlatForm
                Dim schedule = CType(platform.DataManager.Schedules(0), LonSchedule)
                ' Turns an integer into a value of the schedule's own enum type, so that SetValue
                ' and the time values carry typed occupancy values.
                Dim occupancy = Function(n As Integer) [Enum].ToObject(schedule.Type, n)
                schedule.SetValue(occupancy(1))
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule.Add(New LonTimeValue(schedule, #8:00:00 AM#, occupancy(0)))
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Saturday).DaySchedule.Add(New LonTimeValue(schedule, #9:30:00 AM#, occupancy(3)))
                Dim holiday As New LonSpecialEvent(schedule) With {.Period = New LonSpecialEventPeriod(New LonCalendarEntry(New LonDateInfo(#12/25/2027#)))}
                holiday.ListOfTimeValues.Add(New LonTimeValue(schedule, #10:00:00 AM#, occupancy(2)))
                schedule.SpecialDayEvents.Add(holiday)
                platform.DataManager.Calendars(0).CalendarEntries.Add(New LonCalendarEntry(New LonDateInfo(#8/1/2027#)))
                Dim export As String = Path.Combine(folder.Path, "export.xml")
                platform.WriteDataToXmlFile(export)
                ' Built from the writes above: the default 1 is Unoccupied, Monday 08:00 is 0,
                ' Saturday 09:30 is 3, the special day 10:00 is 2, and the calendar date comes
                ' last.
                Dim sent As String = "Unoccupied; 08:00 Occupied; 09:30 Standby; 2027-12-25 10:00 Bypass; 2027-08-01"
                ' The data goes to both the database and the device before the connection is
                ' closed.
                platform.WriteDataToDatabase(DataCheckResults.NothingChanged)
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)
                current.Server.CloseConnection()

                ' Connected again, as after a restart: Import From Device, then Import From File of the export.
                current = connect()
                ' The platform is taken from the application again, so the reads go through
                ' whatever platform the new connection set.
                platform = app.PlatForm
                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                Assert.Equal(sent, Summary(platform))
                platform.DataManager.Clear()
                platform.ReadDataFromXmlFile(export)
                Assert.Equal(sent, Summary(platform))
                current.Server.CloseConnection()
            End Using
        Finally
            Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
            File.WriteAllBytes(database, original)
        End Try
    End Sub

    ''' <summary>The first schedule's default (as its type names it), Monday, Saturday and special days, and the first calendar's dates.</summary>
    Private Shared Function Summary(platform As Braretix.Scheduler.PlatForms.PlatForm) As String
        Dim schedule = platform.DataManager.Schedules(0)
        Dim times = Function(values As IEnumerable) String.Join(" ", values.Cast(Of Braretix.Scheduler.Model.Data.TimeValue)().Where(Function(t) Not t.EndOfPeriod).Select(Function(t) String.Format("{0:00}:{1:00} {2}", t.Time.Hour, t.Time.Minute, t.Value)))
        ' The default is converted to Int32 and then to the schedule's enum so it prints by name,
        ' for example 1 becomes "Unoccupied". After it come Monday and Saturday, each special
        ' event as its date followed by its times, and then the first calendar's dates, all joined
        ' with "; ".
        Return String.Join("; ", {[Enum].ToObject(schedule.Type, System.Convert.ToInt32(schedule.DefaultValue)).ToString(), times(schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule), times(schedule.WeekSchedule.DaySchedules(DayOfWeek.Saturday).DaySchedule)}.
            Concat(schedule.SpecialDayEvents.Select(Function(e) e.Period.CalendarEntry.Date.ToSystemDate().ToString("yyyy-MM-dd ") & times(e.ListOfTimeValues))).
            Concat(platform.DataManager.Calendars(0).CalendarEntries.Select(Function(c) c.Date.ToSystemDate().ToString("yyyy-MM-dd"))))
    End Function

End Class
