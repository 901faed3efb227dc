Imports Braretix.Gpl.Model.Configuration.IP2

''' <summary>IP2 synchronization (034): a new multi sensor module's input objects are written with their bindings; a network policy's confirmed COV is read back from the method text it is written as.</summary>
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

    <Fact>
    Public Sub ANetworkPolicyReadsItsConfirmedCovBackFromTheMethod()
        Dim project = IP2LightModuleJsonTests.NewIP2ControllerProject()
        Dim policy = CType(project.ResourceManager.CreateNextResource(GetType(IP2BacnetNetworkPolicyResource)), IP2BacnetNetworkPolicyResource)
        policy.ConfirmedCov.Value = True
        Dim written = TryCast(policy.ProvideWriteRequests()(0).Data.Body, Braretix.Network.Data.Rest.Requests.SimpleBodyCreationInfo).Data
        Assert.Contains("""method"": ""CovConfirmed""", written)

        ' As the controller's configuration is applied to the resource.
        policy.ConfirmedCov.Value = False
        Braretix.Shared.Properties.ObjectJsonHelper.ReadFromJson(policy, written)
        Assert.True(policy.ConfirmedCov.Value)

        Braretix.Shared.Properties.ObjectJsonHelper.ReadFromJson(policy, written.Replace("""CovConfirmed""", """Cov"""))
        Assert.False(policy.ConfirmedCov.Value)
    End Sub

End Class
