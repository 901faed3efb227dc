Imports System.Net
Imports System.Net.Sockets
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Plugin

''' <summary>
''' The Scheduler's server dialog (019's BACnet AX handler) in direct connection mode, against the BCP stand-in
''' (stubs/BcpServer): the settings it passes open the server and its network tree.
''' </summary>
Public Class SchedulerConnectionTests

    <Fact>
    Public Sub DirectConnectionLogsInAndLoadsTheNetworkTree()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim exe As String = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "BcpServer", "bin", "Debug", "BcpServer.exe"))
        Dim standIn = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        standIn.StandardOutput.ReadLine()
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

End Class
