Imports System.Windows.Forms
Imports Braretix.Network.Data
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
        Dim original As Byte() = File.ReadAllBytes(database)
        Braretix.Scheduler.SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Try
            Dim context = ObjectServerCreator.CreateAndOpenLnsObjectServer(New Dictionary(Of String, String) From {{"network", "StandInNetwork"}})
            Using form As New Braretix.Scheduler.Main()
                form.Show()
                Application.DoEvents()
                Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                Dim device = CType(context.Network, Braretix.Network.Data.Lon.LonNetwork).DeviceFolders("Building").DeviceFolders("Floor 1").Devices("Controller2")
                app.ConnectToDevice(device, False, False, False)
                Application.DoEvents()
                Dim platform = app.PlatForm
                Dim schedule = CType(platform.DataManager.Schedules(0), LonSchedule)
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule.Add(New LonTimeValue(schedule, #8:00:00 AM#, 1))
                schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule.Add(New LonTimeValue(schedule, #5:30:00 PM#, 0))
                platform.WriteDataToDevice(DataCheckResults.NothingChanged)

                platform.DataManager.Clear()
                platform.ReadDataFromDevice()
                Dim monday = platform.DataManager.Schedules(0).WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule
                Assert.Equal({"08:00 Unoccupied", "17:30 Occupied"}, monday.Cast(Of Braretix.Scheduler.Model.Data.TimeValue)().Where(Function(t) Not t.EndOfPeriod).Select(Function(t) String.Format("{0:00}:{1:00} {2}", t.Time.Hour, t.Time.Minute, t.Value)))
            End Using
            context.Server.CloseConnection()
        Finally
            Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
            File.WriteAllBytes(database, original)
        End Try
    End Sub

End Class
