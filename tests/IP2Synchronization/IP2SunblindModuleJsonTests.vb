' Setting identifier 2 on a new light-and-sunblind module in an IP2 controller project creates
' sunblind output objects. Each object must produce write requests and carry exactly the object
' and reliability bindings.
Imports Braretix.Gpl.Model.Configuration.IP2

''' <summary>IP2 synchronization (034): a module made a sunblind module writes its sunblind objects with their bindings.</summary>
Public Class IP2SunblindModuleJsonTests

    <Fact>
    Public Sub ASunblindModulesObjectsAreWrittenWithTheirBindings()
        Dim project = IP2LightModuleJsonTests.NewIP2ControllerProject()
        Dim sunblindModule = CType(project.ResourceManager.CreateNextResource(GetType(IP2BacnetLightAndSunblindModuleResource)), IP2BacnetLightAndSunblindModuleResource)
        sunblindModule.ModuleIdentifier.Value = 2 ' Sunblind Module

        Dim objects = project.ResourceManager.GetResources(GetType(IP2BacnetSunblindOutputObjectResource), True).Cast(Of IP2BacnetSunblindOutputObjectResource)().ToList()

        Assert.NotEmpty(objects)
        Assert.All(objects, Sub(o)
                                Assert.NotEmpty(o.ProvideWriteRequests())
                                ' Ordering by name length makes the check independent of binding
                                ' order. It relies on the object binding's name being the shorter
                                ' of the two.
                                Assert.Equal({IP2BacnetSunblindOutputObjectResource.BacnetSunblindOutputObjectBindingName, IP2BacnetSunblindOutputObjectResource.BacnetSunblindOutputObjectReliabilityBindingName},
                                             o.BindingManager.GetBindings().Select(Function(b) b.Name.Value).OrderBy(Function(n) n.Length))
                            End Sub)
    End Sub

End Class
