' Reads an EnOcean device's JSON through the reader registered for its type. The point already on
' the device must take its offset from the points array item whose key matches its name.
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.EnOcean
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

''' <summary>IP2 synchronization (031): an EnOcean device's configuration as the controller gives it back.</summary>
Public Class IP2EnOceanDeviceJsonTests

    <Fact>
    Public Sub EachPointIsReadFromTheArrayItemWithItsKey()
        Dim device As New IP2EnOceanDeviceResource(1)
        ' Gives the device the equipment profile of the "Rocker Switch" entry in the single
        ' profile group.
        device.DeviceType.Value = Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Groups.Single().Devices.Single(Function(d) d.Name = "Rocker Switch").EquipmentProfileValue
        Dim point As New IP2EnOceanPoint()
        point.Name.Value = "Switch A"
        device.Points.Value.Add(point)
        Dim readers As New ObjectReaderResolver()
        readers.RegisterObjectReader(device.GetType(), GetType(IP2EnOceanDeviceResourceJsonReader))

        ObjectJsonHelper.ReadFromJToken(device, JObject.Parse("{""key"": ""EnOcean Device 1"", ""device-type"": ""F60201"", ""points"": [{""key"": ""Switch A"", ""offset"": 7}]}"), readers)

        Assert.Equal(7, CInt(point.Offset.Value))
    End Sub

End Class
