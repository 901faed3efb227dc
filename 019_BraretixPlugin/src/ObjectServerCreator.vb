Imports System.Net
Imports System.Net.Sockets
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.BcpProtocol

''' <summary>
''' Creates and opens the object server a set of connection settings describes. The settings are
''' named as in the startup parameters: serverendpoint ("address:port"), username, password,
''' autoloadnetworktree, tunnels ("address:port" entries separated by ";"), tunnelsusername,
''' tunnelspassword, devicehandle (the device to start on) and, for LNS, network.
''' </summary>
Partial Public NotInheritable Class ObjectServerCreator

    Private Sub New()
    End Sub

    Public Shared Function CreateAndOpenBacnetObjectServer(settings As Dictionary(Of String, String)) As ConnectionContext
        Dim server As New BacnetObjectServer()
        server.AutoLoadNetworkTree = GetBoolean(settings, "autoloadnetworktree")
        server.TunnelsEndPointInfo = GetTunnels(settings)
        server.Open(GetEndPoint(GetSetting(settings, "serverendpoint")), GetSetting(settings, "username"), GetSetting(settings, "password"))

        Dim device As IDevice = Nothing
        If Not String.IsNullOrEmpty(GetSetting(settings, "devicehandle")) Then
            device = server.LoadInitialDevice(GetSetting(settings, "devicehandle"))
        End If

        Return New ConnectionContext(server, Nothing, device)
    End Function

    Friend Shared Function GetSetting(settings As Dictionary(Of String, String), name As String) As String
        Dim value As String = Nothing
        If settings.TryGetValue(name, value) Then Return value
        Return String.Empty
    End Function

    Friend Shared Function GetBoolean(settings As Dictionary(Of String, String), name As String) As Boolean
        Dim value As Boolean
        Return Boolean.TryParse(GetSetting(settings, name), value) AndAlso value
    End Function

    ''' <summary>
    ''' Resolves "address:port"; a host name gives its first IPv4 address.
    ''' </summary>
    Friend Shared Function GetEndPoint(text As String) As IPEndPoint
        Dim separatorIndex As Integer = text.LastIndexOf(":"c)
        If separatorIndex <= 0 Then
            Throw New FormatException(String.Format("The server end point '{0}' is not in the form address:port.", text))
        End If

        Dim host As String = text.Substring(0, separatorIndex)
        Dim port As Integer = Integer.Parse(text.Substring(separatorIndex + 1))
        Dim address As IPAddress = Nothing
        If Not IPAddress.TryParse(host, address) Then
            address = Dns.GetHostAddresses(host).First(Function(a) a.AddressFamily = AddressFamily.InterNetwork)
        End If

        Return New IPEndPoint(address, port)
    End Function

    Friend Shared Function GetTunnels(settings As Dictionary(Of String, String)) As List(Of BcpTunnelEndPointInfo)
        ' No tunnels setting means a direct connection: the communication managers take any list,
        ' even an empty one, as tunneled and then send no login.
        If String.IsNullOrEmpty(GetSetting(settings, "tunnels")) Then Return Nothing
        Dim tunnels As New List(Of BcpTunnelEndPointInfo)

        For Each tunnel As String In GetSetting(settings, "tunnels").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim separatorIndex As Integer = tunnel.LastIndexOf(":"c)
            If separatorIndex > 0 Then
                tunnels.Add(New BcpTunnelEndPointInfo(tunnel.Substring(0, separatorIndex).Trim(), tunnel.Substring(separatorIndex + 1).Trim(), GetSetting(settings, "tunnelsusername"), GetSetting(settings, "tunnelspassword"), String.Empty))
            Else
                tunnels.Add(New BcpTunnelEndPointInfo(tunnel.Trim(), String.Empty, GetSetting(settings, "tunnelsusername"), GetSetting(settings, "tunnelspassword"), String.Empty))
            End If
        Next

        Return tunnels
    End Function

End Class
