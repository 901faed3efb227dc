Imports Braretix.Network.Data.Bacnet
Imports Braretix.Plugin

''' <summary>
''' The Scheduler's server dialog (019's BACnet AX handler) in direct connection mode, against the BCP stand-in
''' (stubs/BcpServer): the settings it passes open the server and its network tree.
''' </summary>
Public Class SchedulerConnectionTests

    <Fact>
    Public Sub DirectConnectionLogsInAndLoadsTheNetworkTree()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port)
        Try
            ' As BacnetAXConnectionHandler.Connect builds them; no tunnels in direct connection mode.
            Dim settings As New Dictionary(Of String, String) From {
                {"serverendpoint", "localhost:" & port}, {"autoloadnetworktree", "True"},
                {"username", "admin"}, {"password", "admin"}, {"directconnection", "True"}}
            Using server = DirectCast(ObjectServerCreator.CreateAndOpenBacnetObjectServer(settings).Server, BacnetObjectServer)
                Assert.True(server.IsOpen)
                Assert.NotNull(server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"))
            End Using
        Finally
            standIn.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectToServerWhileConnectedClosesTheOldServerAndExitTheNewOne()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port)
        Braretix.Scheduler.SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Dim runtime = Braretix.Scheduler.SchedulerApplicationRuntimeManager.Instance
        ' The device picker each connection opens is cancelled, as by a user who picks no device.
        Dim picker As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler picker.Tick, Sub() System.Windows.Forms.Application.OpenForms.OfType(Of Braretix.Scheduler.Utils.SelectDeviceMultiple)().ToList().ForEach(Sub(f) f.Close())
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        Try
            Using form As New Braretix.Scheduler.Main()
                form.Show()
                System.Windows.Forms.Application.DoEvents()
                picker.Start()
                ' As BacnetAXConnectionHandler.Connect joins the server to the application.
                PluginStartupManager.RegisterStarterType(GetType(Braretix.Scheduler.SchedulerBacnetPluginStarter))
                Dim connect = Sub() PluginStartupManager.GetPluginStarter("bcsv3", runtime).SetConnectionContext(ObjectServerCreator.CreateAndOpenBacnetObjectServer(New Dictionary(Of String, String) From {
                    {"serverendpoint", "localhost:" & port}, {"autoloadnetworktree", "True"}, {"username", "admin"}, {"password", "admin"}, {"directconnection", "True"}}))
                connect()
                Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                Dim first = app.ObjectServer
                app.ConnectToDevice(DirectCast(first, BacnetObjectServer).Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"), False, False, False)
                ' A click on a time slot, Edit > New Event, left selected; File > Connect To Server then closes the device
                ' while the week view's timers tick, and connects anew.
                Dim dayView = app.ScheduleManager.WeekViewManager.DayView
                Dim click = Sub(y As Integer) GetType(System.Windows.Forms.Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dayView, {New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, dayView.Width \ 2, y, 0)})
                click(dayView.Height \ 3)
                Dim controls As Func(Of System.Windows.Forms.Control, IEnumerable(Of System.Windows.Forms.Control)) = Function(c) c.Controls.Cast(Of System.Windows.Forms.Control)().SelectMany(Function(x) {x}.Concat(controls(x)))
                controls(form).OfType(Of System.Windows.Forms.MenuStrip)().SelectMany(Function(s) s.Items.OfType(Of System.Windows.Forms.ToolStripMenuItem)()).SelectMany(Function(m) m.DropDownItems.OfType(Of System.Windows.Forms.ToolStripItem)()).First(Function(i) i.Text = "New Event").PerformClick()
                Dim pump = Sub()
                               Dim until = Date.Now.AddSeconds(0.5)
                               While Date.Now < until
                                   System.Windows.Forms.Application.DoEvents()
                               End While
                           End Sub
                pump()
                app.ConnectToDevice(Nothing, False, False, False)
                Assert.False(app.MainControl.Enabled)
                pump()
                connect()
                picker.Stop()
                Assert.False(first.IsOpen)
                ' File > Exit closes the window; the application then stops as after Application.Run.
                form.Close()
            End Using
            GetType(ApplicationRuntimeManager).GetMethod("StopApplication", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(runtime, Nothing)
            Assert.False(runtime.PluginStarter.ConnectionContext.Server.IsOpen)
        Finally
            Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            standIn.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub FileRemoveIsOfferedForTheDeviceConnectedToAndNotForTheOneBefore()
        ' BACnet AX, then LNS (a LON device, whose schedules are not removable), then BACnet AX again, as File > Connect To Server
        ' changes the device while the Weekly Schedule view stays.
        RunSchedulerOnBcpStandIn(
            Sub(port, form)
                Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                Dim bacnet = ObjectServerCreator.CreateAndOpenBacnetObjectServer(New Dictionary(Of String, String) From {
                    {"serverendpoint", "localhost:" & port}, {"autoloadnetworktree", "True"}, {"username", "admin"}, {"password", "admin"}, {"directconnection", "True"}})
                Dim lns = ObjectServerCreator.CreateAndOpenLnsObjectServer(New Dictionary(Of String, String) From {{"network", "StandInNetwork"}})
                Dim remove = app.ToolBarsManager.Tools(Braretix.Scheduler.UI.Enums.FileMenu.Remove.ToString()).SharedProps
                app.ConnectToDevice(DirectCast(bacnet.Server, BacnetObjectServer).Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"), False, False, False)
                Assert.True(remove.Visible)
                app.ConnectToDevice(CType(lns.Network, Braretix.Network.Data.Lon.LonNetwork).DeviceFolders("Building").DeviceFolders("Floor 1").Devices("Controller2"), False, False, False)
                Assert.False(remove.Visible)
                app.ConnectToDevice(DirectCast(bacnet.Server, BacnetObjectServer).Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"), False, False, False)
                Assert.True(remove.Visible)
                lns.Server.CloseConnection()
                bacnet.Server.CloseConnection()
            End Sub)
    End Sub

End Class
