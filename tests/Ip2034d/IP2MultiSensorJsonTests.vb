Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services.Virtuals

''' <summary>IP2 synchronization (034): a new multi sensor module's input objects are written with their bindings.</summary>
Public Class IP2MultiSensorJsonTests

    <Fact>
    Public Sub AMultiSensorModulesObjectsAreWrittenWithTheirBindings()
        Dim device As New DynamicDevice()
        device.AddService(New VirtualDeviceInformationService(device, "IP2", "1", "IP2Controller", "IP2 Controller", New Version(1, 0)))
        Dim project As New Project()
        project.SetDevicePlatform(New IP2Platform(device, Nothing))
        project.ResourceManager.CreateNextResource(GetType(IP2MultiSensorResource))

        Dim objects = project.ResourceManager.GetResources(GetType(IP2MultiSensorBacnetObjectResource), True).Cast(Of IP2MultiSensorBacnetObjectResource)().ToList()

        Assert.NotEmpty(objects)
        Assert.All(objects, Sub(o)
                                Assert.NotEmpty(o.ProvideWriteRequests())
                                Assert.Equal(2, o.BindingManager.GetBindings().Count())
                            End Sub)
    End Sub

End Class
