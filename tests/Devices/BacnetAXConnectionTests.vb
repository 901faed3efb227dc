Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>
''' GFX (038) connects to the BCP stand-in (stubs/BcpServer) through its "BACnet AX" server type (019), lists the
''' stand-in's devices in its network explorer and takes a device's BACnet platform (032).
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
        Try
            Dim runtime = GplApplicationRuntimeManager.Instance
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            ' As the server connection dialog does: the handler filled in by the user, then Connect.
            Using handler As New BacnetAXConnectionHandler()
                CType(handler, IDirectConnectionHandler).Initialize()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                Using server = DirectCast(handler.Connect(runtime), Bacnet.BacnetObjectServer), explorer As New NetworkExplorer() With {.RootObject = server}
                    explorer.LoadTreeView()
                    Dim devices = explorer.GetAllEntitiesOfType(Of IDevice)(server)

                    Assert.Equal({"AHU1", "Controller1", "Gateway"}, devices.Select(Function(d) d.Name).OrderBy(Function(n) n))
                    Assert.IsType(Of BacnetPlatform)(PlatformManager.GetDevicePlatform(devices.Single(Function(d) d.Name = "Controller1"), Nothing))
                End Using
            End Using
        Finally
            standIn.Kill()
        End Try
    End Sub

End Class
