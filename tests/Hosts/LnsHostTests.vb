' Reads the LNS object server's sample network through its shared Instance and walks it from
' networks to device folders, nested folders and devices, then checks the management-mode event.
' Each test disposes the server in Finally, so it is released even when an assert fails.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Lns

''' <summary>The LNS object server (028) against the LNS stand-in and its sample database (stubs/LNS/LnsStandIn.xml).</summary>
Public Class LnsHostTests

    <Fact>
    Public Sub OpensTheNetworkAndListsItsFoldersAndDevices()
        Dim server As LnsObjectServer = LnsObjectServer.Instance
        Try
            ' Count loads a collection; the index alone does not.
            Assert.Equal(1, server.Networks.Count)
            ' The cast to LnsNetwork is needed to reach Name, DeviceFolders, Open and the mode
            ' event.
            Dim network As LnsNetwork = CType(server.Networks(0), LnsNetwork)
            Assert.Equal("StandInNetwork", network.Name)

            Assert.Equal(1, network.DeviceFolders.Count)
            Dim building As DeviceFolder = network.DeviceFolders(0)
            Assert.Equal("Building", building.Name)
            Assert.Equal(1, building.Devices.Count)
            Assert.Equal("Controller1", building.Devices(0).Name)
            ' A folder holds both devices and sub-folders: Controller1 sits directly in Building,
            ' while Controller2 is one folder level down.
            Assert.Equal(1, building.DeviceFolders.Count)
            Assert.Equal(1, building.DeviceFolders(0).Devices.Count)
            Assert.Equal("Controller2", building.DeviceFolders(0).Devices(0).Name)
        Finally
            server.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ReportsModeChangesToASubscriptionMadeAfterOneWhileClosed()
        Dim server As LnsObjectServer = LnsObjectServer.Instance
        Try
            Assert.Equal(1, server.Networks.Count)
            Dim network As LnsNetwork = CType(server.Networks(0), LnsNetwork)
            Dim changes As Integer = 0
            Dim handler As EventHandler = Sub(sender, e) changes += 1
            ' While closed the network has no system to start the mode change event on.
            Assert.ThrowsAny(Of Exception)(Sub() AddHandler network.ManagementModeChanged, handler)

            network.Open()
            AddHandler network.ManagementModeChanged, handler
            ' The new mode is always the other one of OnNet and OffNet, so the setter sees a real
            ' change; from any other mode it sets OnNet.
            network.ManagementMode = If(network.ManagementMode = ManagementMode.OnNet, ManagementMode.OffNet, ManagementMode.OnNet)
            ' Exactly one change is counted, because the failed subscription while the network was
            ' closed left no handler attached.
            Assert.Equal(1, changes)
        Finally
            server.Dispose()
        End Try
    End Sub

End Class
