Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data

''' <summary>A new ComSensor (033) on an IP controller: its default scenes are kept in what the project saves.</summary>
Public Class IPComSensorDefaultScenesTests

    <Fact>
    Public Sub ANewComSensorKeepsItsDefaultScenesInTheProject()
        Dim project As New Project()
        project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
        Dim common = CType(project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource)), IPSmartVueSceneConfigurationResource)
        common.SetupResource()

        Dim saved = IPSmartVueSceneManager.FromXml(common.ManagerXml.Value)

        Assert.NotEmpty(saved.RootScenes(0).ChildrenScenes)
    End Sub

End Class
