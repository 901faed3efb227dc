Imports Braretix.Network.Data.Bacnet

''' <summary>Properties of BACnet objects held in memory, as the device emulator holds them.</summary>
Public Class BacnetObjectPropertyTests

    <Fact>
    Public Sub PropertyOfTheBaseObjectIsFoundByItsIdentifier()
        Dim device As New DeviceObject(Nothing, New ObjectIdentifier(ObjectType.Device, 1))
        device.Name = "Controller"

        Assert.Equal("Controller", device.Properties.GetPropertyFromIdentifier(PropertyIdentifier.ObjectName).Value)
    End Sub

End Class
