Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.IP2
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>GFX's main window (038) connected over REST to the IP2 controller stand-in (stubs/IP2Rest), in-process under Xvfb.</summary>
Public Class GfxRestIP2Tests

    <Fact>
    Public Sub AnIP2ControllerReachedOverRestGetsTheIP2Platforms()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim exe As String = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "IP2Rest", "bin", "Debug", "IP2Rest.exe"))
        Dim standIn = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        standIn.StandardOutput.ReadLine()
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim server As IObjectServer = Nothing
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        connected.SetValue(runtime, Nothing) ' only the window below hears of the connection
        Dim dialogs As New List(Of String)
        Try
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            Using handler As New RestConnectionHandler(), main As New Forms.Main(), guard As New Timer() With {.Interval = 2000}
                ' A dialog the connection should not open (model type selector, device not recognized) is noted and closed.
                AddHandler guard.Tick, Sub()
                                           For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                               dialogs.Add(dialog.Text)
                                               dialog.Close()
                                           Next
                                       End Sub
                guard.Start()
                main.Show()
                Application.DoEvents()
                CType(handler, IDirectConnectionHandler).Initialize()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                ' As the server connection dialog does; the window connects to the device the connection gives.
                server = handler.Connect(runtime)
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)

                Assert.Empty(dialogs)
                Assert.IsType(Of IP2Platform)(app.DevicePlatform)
                Assert.IsType(Of IP2UIPlatform)(app.UIPlatform)
                app.ConnectToDevice(Nothing, False, False, False)
            End Using
        Finally
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            server?.CloseConnection()
            standIn.Kill()
        End Try
    End Sub

End Class
