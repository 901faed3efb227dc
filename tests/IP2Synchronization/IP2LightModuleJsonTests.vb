Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services.Virtuals
Imports Newtonsoft.Json.Linq

''' <summary>IP2 synchronization (034): a light/sunblind module's configuration as the controller is sent it.</summary>
Public Class IP2LightModuleJsonTests

    <Fact>
    Public Sub ALightModuleIsWrittenWithTheTypeChosen()
        Dim project = NewIP2ControllerProject()
        Dim lightModule = CType(project.ResourceManager.CreateNextResource(GetType(IP2BacnetLightAndSunblindModuleResource)), IP2BacnetLightAndSunblindModuleResource)
        lightModule.ModuleIdentifier.Value = 1 ' Light Module

        Dim written = JObject.Parse(TryCast(lightModule.ProvideWriteRequests()(0).Data.Body, Braretix.Network.Data.Rest.Requests.SimpleBodyCreationInfo).Data)

        Assert.Equal("LightModule", CStr(written.SelectTokens("..configured-module-type").Single()))
    End Sub

    ''' <summary>A new project on the IP2 platform of a device that reports the IP2 controller's model (IP2Controller).</summary>
    Friend Shared Function NewIP2ControllerProject() As Project
        Dim device As New DynamicDevice()
        device.AddService(New VirtualDeviceInformationService(device, "IP2", "1", "IP2Controller", "IP2 Controller", New Version(1, 0)))
        Dim project As New Project()
        project.SetDevicePlatform(New IP2Platform(device, Nothing))
        Return project
    End Function

End Class
