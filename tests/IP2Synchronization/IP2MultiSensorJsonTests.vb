Imports Braretix.Gpl.Model.Configuration.IP2

''' <summary>IP2 synchronization (034): a new multi sensor module's input objects are written with their bindings.</summary>
Public Class IP2MultiSensorJsonTests

    <Fact>
    Public Sub AMultiSensorModulesObjectsAreWrittenWithTheirBindings()
        Dim project = IP2LightModuleJsonTests.NewIP2ControllerProject()
        project.ResourceManager.CreateNextResource(GetType(IP2MultiSensorResource))

        Dim objects = project.ResourceManager.GetResources(GetType(IP2MultiSensorBacnetObjectResource), True).Cast(Of IP2MultiSensorBacnetObjectResource)().ToList()

        Assert.NotEmpty(objects)
        Assert.All(objects, Sub(o)
                                Assert.NotEmpty(o.ProvideWriteRequests())
                                Assert.Equal(2, o.BindingManager.GetBindings().Count())
                            End Sub)
    End Sub

End Class
