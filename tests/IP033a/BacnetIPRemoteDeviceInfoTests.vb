Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>A discovered BACnet/IP device, read from its XML, shows its address (033).</summary>
Public Class BacnetIPRemoteDeviceInfoTests

    Private Shared Function ReadDevice(xml As String) As BacnetIPRemoteDeviceInfo
        Dim device As New BacnetIPRemoteDeviceInfo()
        Dim reader As New BacnetIPRemoteDeviceInfoXmlReader() With {.ObjectToRead = device}
        reader.ReadFromXml(xml)
        Return device
    End Function

    <Fact>
    Public Sub AddressIsTheIpAddressAndPort()
        Dim device = ReadDevice("<Device><IpAddress>127.0.0.1</IpAddress><IpPort>47808</IpPort></Device>")

        Assert.Equal("127.0.0.1:47808", device.Address.Value)
    End Sub

    <Fact>
    Public Sub WithoutAnIpAddressTheOneByteMacIsShownInDecimal()
        Dim device = ReadDevice("<Device><MacAddress>[1a]</MacAddress></Device>")

        Assert.Equal("26", device.Address.Value)
    End Sub

End Class
