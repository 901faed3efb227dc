' Registers six application extensions and reloads both device template managers. It then asks a
' fresh IP project and a fresh IP2 project to create one resource of each plug-in type, and treats
' Nothing from CreateNextResource as that type not being addable on that platform.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data

''' <summary>The plug-ins' device templates let their resources be added to an IP/IP2 project (002, 005, 006, 022, 026, 031).</summary>
Public Class PlugInResourceTests

    <Fact>
    Public Sub EachPlugInResourceCanBeAddedToAProjectOnItsPlatform()
        For Each extension As IApplicationExtension In {New Braretix.Gpl.UI.UIPlatforms.IP.EnOcean.EnOceanApplicationExtension(Nothing),
                                                         New Braretix.Gpl.UI.UIPlatforms.IP.MBus.MBusApplicationExtension(Nothing),
                                                         New Braretix.Gpl.UI.UIPlatforms.IP.ByteLight.ByteLightApplicationExtension(Nothing),
                                                         New Braretix.Gpl.UI.UIPlatforms.IP2.EnOcean.IP2EnOceanApplicationExtension(Nothing),
                                                         New Braretix.Gpl.UI.UIPlatforms.IP2.MBus.IP2MBusApplicationExtension(Nothing),
                                                         New Braretix.Gpl.UI.UIPlatforms.IP2.ByteLight.IP2ByteLightApplicationExtension(Nothing)}
            ' All registrations finish before the reloads below and before any project or platform
            ' is built.
            extension.Register()
        Next
        ' The templates are read again to take in the extensions' (another test may have read them first).
        IPDeviceTemplateManager.Instance.ReloadTemplates()
        IP2DeviceTemplateManager.Instance.ReloadTemplates()

        Dim ipProject As New Project()
        ' The platform is set before any resource is created. A new DynamicDevice with Nothing as
        ' the second argument is all this platform is given.
        ipProject.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
        ' IP resource types are tried only on the IP project, and IP2 types only on the IP2
        ' project below.
        For Each resourceType In {GetType(Configuration.IP.EnOcean.EnOceanDeviceResource), GetType(Configuration.IP.MBus.MBusDeviceResource), GetType(Configuration.IP.ByteLight.ByteLightGroupResource)}
            Assert.NotNull(ipProject.ResourceManager.CreateNextResource(resourceType))
        Next
        Dim ip2Project As New Project()
        ip2Project.SetDevicePlatform(New IP2Platform(New DynamicDevice(), Nothing))
        For Each resourceType In {GetType(Configuration.IP2.EnOcean.IP2EnOceanDeviceResource), GetType(Configuration.IP2.MBus.IP2MBusDeviceResource), GetType(Configuration.IP2.ByteLight.IP2ByteLightGroupResource)}
            Assert.NotNull(ip2Project.ResourceManager.CreateNextResource(resourceType))
        Next
    End Sub

End Class
