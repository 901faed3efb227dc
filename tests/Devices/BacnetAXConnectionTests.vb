Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>
''' GFX (038) connects to the BCP stand-in (stubs/BcpServer) as its "BACnet AX" server type (019) does, lists the stand-in's
''' devices in its network explorer, and a BCP controller gets its BACnet platform (032), which sees it online.
''' </summary>
Public Class BacnetAXConnectionTests

    <Fact>
    Public Sub GfxConnectsListsTheDevicesAndGetsTheControllersBacnetPlatform()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim exe As String = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "BcpServer", "bin", "Debug", "BcpServer.exe"))
        Dim standIn = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        standIn.StandardOutput.ReadLine()
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim server As IObjectServer = Nothing
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear() ' GFX's own plug-in starters only, as GFX's start registers them
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        connected.SetValue(runtime, Nothing) ' no GFX main window listens in this test
        Try
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            ' As the server connection dialog does: the handler filled in by the user, then Connect.
            Using handler As New BacnetAXConnectionHandler(), explorer As New NetworkExplorer()
                CType(handler, IDirectConnectionHandler).Initialize()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                server = handler.Connect(runtime)
                explorer.RootObject = server
                explorer.LoadTreeView()
                Dim devices = explorer.GetAllEntitiesOfType(Of IDevice)(server)

                Assert.Equal({"AHU1", "Controller1", "Gateway"}, devices.Select(Function(d) d.Name).OrderBy(Function(n) n))
                Dim platform = Assert.IsType(Of BacnetPlatform)(PlatformManager.GetDevicePlatform(devices.Single(Function(d) d.Name = "Controller1"), Nothing))
                Assert.True(platform.IsDeviceCurrentlyOnline())
            End Using
        Finally
            ' Left as before the test: the registered plug-in starters, no plug-in starter connected, no connection.
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            server?.CloseConnection()
            standIn.Kill()
        End Try
    End Sub

End Class
