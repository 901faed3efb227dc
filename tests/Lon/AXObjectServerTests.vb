Imports System.Net

''' <summary>
''' 028's LON AX object server opened on the BCP stand-in's LON station (stubs/BcpServer) as 019's ObjectServerCreator opens it:
''' a device's access key names the server's end point, which GFX locks before it connects to the device.
''' </summary>
Public Class AXObjectServerTests

    <Fact>
    Public Sub TheAccessKeyOfADeviceNamesTheEndPointTheServerOpened()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port, "LonStandIn.xml")
        Try
            Dim server As New Braretix.Network.Data.Lon.AX.AXObjectServer() With {.AutoLoadNetworkTree = True}
            server.Open(New IPEndPoint(IPAddress.Loopback, port), "admin", "admin")
            Assert.Equal("127.0.0.1:" & port & "-h:22", server.LoadInitialDevice("h:22").AccessKeyValue)
            server.CloseConnection()
        Finally
            standIn.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ADeviceLoadedFromItsTemplateGivesTheCountOfItsLonMarkObjects()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port, "LonStandIn.xml")
        Try
            Dim server As New Braretix.Network.Data.Lon.AX.AXObjectServer() With {.AutoLoadNetworkTree = True}
            server.Open(New IPEndPoint(IPAddress.Loopback, port), "admin", "admin")
            Dim device = CType(server.LoadInitialDevice("h:22"), Braretix.Network.Data.Lon.AX.AXDevice)
            Assert.Equal(3, device.LonMarkObjects.Count)
            Assert.Equal(3, device.NumberOfLonMarkObjects)
            server.CloseConnection()
        Finally
            standIn.Kill()
        End Try
    End Sub

End Class
