Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' 028's LON AX object server opened on the BCP stand-in's LON station (stubs/BcpServer) as 019's ObjectServerCreator opens it:
''' a device's access key names the server's end point, which GFX locks before it connects to the device.
''' </summary>
Public Class AXObjectServerTests

    <Fact>
    Public Sub TheAccessKeyOfADeviceNamesTheEndPointTheServerOpened()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim folder As String = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "BcpServer", "bin", "Debug"))
        Dim standIn = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --port {1} --station ""{2}""", Path.Combine(folder, "BcpServer.exe"), port, Path.Combine(folder, "LonStandIn.xml"))) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        standIn.StandardOutput.ReadLine()
        Try
            Dim server As New Braretix.Network.Data.Lon.AX.AXObjectServer() With {.AutoLoadNetworkTree = True}
            server.Open(New IPEndPoint(IPAddress.Loopback, port), "admin", "admin")
            Assert.Equal("127.0.0.1:" & port & "-h:22", server.LoadInitialDevice("h:22").AccessKeyValue)
            server.CloseConnection()
        Finally
            standIn.Kill()
        End Try
    End Sub

End Class
