' Opens a LonWorks object server in one of two ways: a LON AX station reached over the network
' with a login, optional tunnels and an optional starting device, or the local LNS server with one
' of its networks. Settings are read through the shared helpers of the class's other part, so a
' missing setting reads as an empty string. The AX path returns a context with a server and
' possibly a device but no network, and the LNS path returns a server and a network but no device.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.AX
Imports Braretix.Network.Data.Lon.Lns

Partial Public NotInheritable Class ObjectServerCreator

    Public Shared Function CreateAndOpenLonAXObjectServer(settings As Dictionary(Of String, String)) As ConnectionContext
        Dim server As New AXObjectServer()
        server.AutoLoadNetworkTree = GetBoolean(settings, "autoloadnetworktree")
        server.TunnelsEndPointInfo = GetTunnels(settings)
        ' GetEndPoint throws a FormatException when "serverendpoint" has no "address:port" form,
        ' and a host name resolves to its first IPv4 address.
        server.Open(GetEndPoint(GetSetting(settings, "serverendpoint")), GetSetting(settings, "username"), GetSetting(settings, "password"))

        Dim device As IDevice = Nothing
        ' An empty or absent devicehandle leaves the device Nothing, so the context starts with no
        ' device.
        If Not String.IsNullOrEmpty(GetSetting(settings, "devicehandle")) Then
            device = server.LoadInitialDevice(GetSetting(settings, "devicehandle"))
        End If

        Return New ConnectionContext(server, Nothing, device)
    End Function

    ''' <summary>
    ''' Opens the local LNS server and the network named by the "network" setting.
    ''' </summary>
    Public Shared Function CreateAndOpenLnsObjectServer(settings As Dictionary(Of String, String)) As ConnectionContext
        Dim server As LnsObjectServer = LnsObjectServer.Instance
        server.Open()

        Dim networkName As String = GetSetting(settings, "network")
        Dim network As LonNetwork = Nothing
        ' The name comparison ignores case, and the first match is taken.
        For Each candidate As LonNetwork In server.Networks
            If String.Equals(candidate.Name, networkName, StringComparison.OrdinalIgnoreCase) Then
                network = candidate
                Exit For
            End If
        Next
        If network Is Nothing Then
            ' An absent "network" setting searches for an empty name, which normally ends here.
            Throw New ArgumentException(String.Format("The LNS network '{0}' does not exist.", networkName))
        End If
        ' The network keeps the interface and management mode its LNS database holds for it.
        CType(network, LnsNetwork).KeepExistingConnectionProperties = True
        network.Open()

        Return New ConnectionContext(server, network, Nothing)
    End Function

End Class
