Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Platforms.IP.EnOcean
Imports Braretix.Gpl.Model.Platforms.IP.MBus

''' <summary>The EnOcean (002) and M-Bus (005) plug-ins' model sides as the IP platform takes them in.</summary>
Public Class IPPlugInRegistrationTests

    <Fact>
    Public Sub EnOceanPutsItsDeviceResourceAndTemplateOnThePlatform()
        Dim extension As New EnOceanPlatformExtension(Nothing)

        Assert.Contains(GetType(EnOceanDeviceResource), extension.SupportedResourceTypes)
        Assert.True(extension.CompilationMethods.ContainsKey(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.EnOcean.EnOceanDevice)))
        Dim template As New Xml.XmlDocument()
        template.LoadXml(extension.GetDeviceTemplateExtension())
        Assert.NotNull(template.SelectSingleNode("/DeviceTemplates/DeviceTemplate"))
    End Sub

    <Fact>
    Public Sub MBusPutsItsDeviceResourceAndTemplateOnThePlatform()
        Dim extension As New MbusPlatformExtension(Nothing)

        Assert.Contains(GetType(MBusDeviceResource), extension.SupportedResourceTypes)
        Assert.True(extension.CompilationMethods.ContainsKey(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.MBus.MBusDevice)))
        Dim template As New Xml.XmlDocument()
        template.LoadXml(extension.GetDeviceTemplateExtension())
        Assert.NotNull(template.SelectSingleNode("/DeviceTemplates/DeviceTemplate"))
    End Sub

    <Fact>
    Public Sub EnOceanApplicationExtensionRegistersTheEnOceanExtensionForTheIPPlatform()
        DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.EnOcean.EnOceanApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()

        Assert.Contains(GetType(EnOceanPlatformExtension), Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(Braretix.Gpl.Model.Platforms.IP.IPPlatform)))
    End Sub

    <Fact>
    Public Sub MBusApplicationExtensionRegistersTheMBusExtensionForTheIPPlatform()
        DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.MBus.MBusApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()

        Assert.Contains(GetType(MbusPlatformExtension), Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(Braretix.Gpl.Model.Platforms.IP.IPPlatform)))
    End Sub

End Class
