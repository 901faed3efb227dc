' Feeds a literal tree XML straight to BuildNetwork, with no server connection, and checks that
' each attribute lands on the matching network, folder or device property.
Imports Braretix.Network.Data.Bacnet

''' <summary>The BACnet network tree a BCP server returns, read into networks, folders and devices.</summary>
Public Class BacnetNetworkTreeTests

    <Fact>
    Public Sub NetworkTreeBecomesNetworksFoldersAndDevices()
        Dim server As New BacnetObjectServer()
        ' Attributes map as the asserts show: h to Handle, bnets to NetworkNumbers, ldid to
        ' LocalDeviceId, did to DeviceInstance, bnet to NetworkNumber, mtyp to ModelId.
        server.BuildNetwork("<Tree><Net n=""BACnet"" h=""h:10"" bnets=""1,5"" ldid=""1000"">" &
                            "<Fol n=""Floor 1"" h=""h:11""><Dev n=""AHU1"" h=""h:12"" s=""0"" did=""1001"" bnet=""5"" mac=""C0A8010ABAC0"" mtyp=""AHU"" vid=""5"" bcp=""false""/></Fol>" &
                            "<Dev n=""Gateway"" h=""h:13"" did=""1000"" bnet=""1"" mac=""01"" bcp=""true""/></Net></Tree>", True)

        Dim network = DirectCast(server.Networks("BACnet"), BacnetNetwork)
        Assert.Equal("h:10", network.Handle)
        Assert.Equal({1, 5}, network.NetworkNumbers)
        Assert.Equal(1000, network.LocalDeviceId)

        Dim gateway = DirectCast(network.Devices("Gateway"), BacnetDevice)
        Assert.True(gateway.IsBcpDevice)
        ' Gateway's did matches the network's ldid of 1000, and the test expects it to be the
        ' local device.
        Assert.True(gateway.IsLocalDevice)

        Dim folder = DirectCast(network.DeviceFolders("Floor 1"), BacnetDeviceFolder)
        Assert.Equal("h:11", folder.Handle)
        Dim ahu = DirectCast(folder.Devices("AHU1"), BacnetDevice)
        Assert.Equal({"h:12", "AHU"}, {ahu.Handle, ahu.ModelId})
        Assert.Equal({1001, 5}, {ahu.DeviceInstance, ahu.NetworkNumber})
        ' The mac text is read as hex, two digits per byte, so "C0A8010ABAC0" gives six bytes.
        Assert.Equal(New Byte() {&HC0, &HA8, 1, &HA, &HBA, &HC0}, ahu.MacAddress)
        Assert.Same(ahu, network.GetDeviceFromInstanceNumber(1001UI))
    End Sub

End Class
