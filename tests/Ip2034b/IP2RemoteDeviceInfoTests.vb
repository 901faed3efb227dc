Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

''' <summary>IP2 remote BACnet devices (034): a device entry listed by the controller, read from its JSON.</summary>
Public Class IP2RemoteDeviceInfoTests

    Private Shared Function Read(json As String) As IP2BacnetRemoteDeviceInfo
        Dim info As New IP2BacnetRemoteDeviceInfo()
        ObjectJsonHelper.ReadFromJToken(info, JObject.Parse(json), True)
        Return info
    End Function

    <Fact>
    Public Sub AnIpDeviceGetsItsMacAddressFromItsAddressAndPort()
        Dim info = Read("{""name"": ""AHU-1"", ""status"": ""discovered"", ""address"": {""type"": ""Ip"", ""ip"": ""192.168.1.10"", ""port"": ""47808"", ""network"": 5}}")

        Assert.Equal("[C0,A8,01,0A,BA,C0]", info.MacAddress.Value)
        Assert.Equal(5, info.NetworkNumber.Value)
        Assert.Equal(IP2RemoteDiscoveryStatus.Discovered, info.DiscoveryStatus.Value)
    End Sub

    <Fact>
    Public Sub AnMstpDeviceKeepsItsMacAndHasNoIpAddress()
        Dim info = Read("{""status"": ""discovering"", ""address"": {""type"": ""Mstp"", ""mac-address"": ""5"", ""network"": 2}}")

        Assert.Equal("[05]", info.MacAddress.Value)
        Assert.Equal("N/A", info.IpAddress.Value)
        Assert.Equal(2, info.NetworkNumber.Value)
    End Sub

End Class
