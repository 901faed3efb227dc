Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Plugin

''' <summary>
''' GFX's main window (038) connected over REST (019) to the device emulator (017, the stand-in for an IP controller)
''' takes the emulator as its device: the device gets the IP platform (033) and the window the IP UI platform (039).
''' </summary>
Public Class GfxRestConnectionTests

    <Fact>
    Public Sub TheEmulatorsIPDeviceGetsTheIPUIPlatform()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim exe = ProgramRun.Beside("BraretixEmulatorDeviceRunner.exe")
        ' The runner stays up while its standard input is open.
        Dim emulator = Process.Start(New ProcessStartInfo("mono", """" & exe & """ -m Emulator -a 127.0.0.1 -p " & port) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = Path.GetDirectoryName(exe)})
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        Try
            Using client As New WebClient()
                Dim until = DateTime.Now.AddSeconds(60)
                Do
                    Try
                        client.DownloadString("http://127.0.0.1:" & port & "/api/rest")
                        Exit Do
                    Catch ex As WebException When ex.Response Is Nothing AndAlso DateTime.Now < until
                        Threading.Thread.Sleep(500)
                    End Try
                Loop
            End Using
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            connected.SetValue(runtime, Nothing) ' only this test's window hears of the connection: earlier tests' windows would ask to save their projects
            Using handler As New RestConnectionHandler(), main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                ' A dialog the window opens instead (e.g. "Select Device" when another GFX process holds this device) is
                ' closed and named by the test rather than left to hang the run.
                Dim dialogs As New List(Of String)
                Dim guard As New Timer() With {.Interval = 3000}
                AddHandler guard.Tick, Sub()
                                           For Each dialog In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList()
                                               dialogs.Add(dialog.Text)
                                               dialog.Close()
                                           Next
                                       End Sub
                guard.Start()
                Dim server = handler.Connect(runtime)
                Application.DoEvents()
                guard.Dispose()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)

                Assert.Empty(dialogs)
                Assert.IsType(Of IPPlatform)(app.DevicePlatform)
                Assert.IsType(Of IPUIPlatform)(app.UIPlatform)
                app.ConnectToDevice(Nothing, False, False, False) ' the device is left for other GFX processes
                server.CloseConnection()
            End Using
        Finally
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            emulator.Kill()
        End Try
    End Sub

End Class
