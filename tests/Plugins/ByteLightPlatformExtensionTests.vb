Imports Braretix.Gpl.Model.Configuration.IP.ByteLight
Imports Braretix.Gpl.Model.Platforms.IP.ByteLight
Imports Braretix.Network.Data.Bacnet

''' <summary>The ByteLight plug-in's model side as the IP platform takes it in (022).</summary>
Public Class ByteLightPlatformExtensionTests

    <Fact>
    Public Sub RegistrationPutsTheGroupResourceAndItsDeviceTemplateOnThePlatform()
        Dim extension As New ByteLightPlatformExtension(Nothing)

        Assert.Contains(GetType(ByteLightGroupResource), extension.SupportedResourceTypes)
        Dim template As New Xml.XmlDocument()
        template.LoadXml(extension.GetDeviceTemplateExtension())
        Assert.NotNull(template.SelectSingleNode("/DeviceTemplates/DeviceTemplate"))
    End Sub

    <Fact>
    Public Sub OnlyAnalogOutputsStrictlyBetween20000And21000AreGroups()
        Dim extension As New ByteLightPlatformExtension(Nothing)

        Assert.Equal(GetType(ByteLightGroupResource), extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogOutput, 20001)))
        Assert.Null(extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogOutput, 20000)))
        Assert.Null(extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogOutput, 21000)))
        Assert.Null(extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogValue, 20001)))
    End Sub

    <Fact>
    Public Sub ApplicationExtensionRegistersTheByteLightExtensionForTheIPPlatform()
        DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.ByteLight.ByteLightApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()

        Assert.Contains(GetType(ByteLightPlatformExtension), Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(Braretix.Gpl.Model.Platforms.IP.IPPlatform)))
    End Sub

End Class
