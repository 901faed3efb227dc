Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Platforms.IP2.ByteLight
Imports Braretix.Gpl.Model.Platforms.IP2.EnOcean
Imports Braretix.Gpl.Model.Platforms.IP2.MBus

''' <summary>The IP2 plug-ins' model sides (006 M-Bus, 026 ByteLight, 031 EnOcean) as the IP2 platform takes them in.</summary>
Public Class IP2PlugInRegistrationTests

    Private Shared Sub AssertHasDeviceTemplate(templateXml As String)
        Dim template As New Xml.XmlDocument()
        template.LoadXml(templateXml)
        Assert.NotNull(template.SelectSingleNode("/DeviceTemplates/DeviceTemplate"))
    End Sub

    <Fact>
    Public Sub MBusPutsItsDeviceResourceAndTemplateOnTheIP2Platform()
        Dim extension As New IP2MBusPlatformExtension(Nothing)

        Assert.Contains(GetType(IP2MBusDeviceResource), extension.SupportedResourceTypes)
        AssertHasDeviceTemplate(extension.GetDeviceTemplateExtension())
    End Sub

    <Fact>
    Public Sub ByteLightPutsItsGroupResourceAndTemplateOnTheIP2Platform()
        Dim extension As New IP2ByteLightPlatformExtension(Nothing)

        Assert.Contains(GetType(IP2ByteLightGroupResource), extension.SupportedResourceTypes)
        AssertHasDeviceTemplate(extension.GetDeviceTemplateExtension())
    End Sub

    <Fact>
    Public Sub EnOceanPutsItsDeviceResourceAndTemplateOnTheIP2Platform()
        Dim extension As New IP2EnOceanPlatformExtension(Nothing)

        Assert.Contains(GetType(IP2EnOceanDeviceResource), extension.SupportedResourceTypes)
        Assert.True(extension.CompilationMethods.ContainsKey(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.EnOcean.EnOceanDevice)))
        AssertHasDeviceTemplate(extension.GetDeviceTemplateExtension())
    End Sub

    <Fact>
    Public Sub EnOceanApplicationExtensionRegistersTheEnOceanExtensionForTheIP2Platform()
        DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP2.EnOcean.IP2EnOceanApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()

        Assert.Contains(GetType(IP2EnOceanPlatformExtension), Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(Braretix.Gpl.Model.Platforms.IP2.IP2Platform)))
    End Sub

End Class
