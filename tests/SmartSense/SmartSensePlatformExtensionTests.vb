Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

''' <summary>The SmartSense plug-in's model side as the IP platform takes it in (035).</summary>
Public Class SmartSensePlatformExtensionTests

    <Fact>
    Public Sub RegistrationPutsTheResourcesToolboxAndTemplateOnThePlatform()
        Dim extension As New SmartSensePlatformExtension(Nothing)

        Assert.Contains(GetType(SmartSenseModuleResource), extension.SupportedResourceTypes)
        Assert.Contains(GetType(SmartSenseModule), extension.DefaultToolboxExtensions.SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Elements).Select(Function(e) e.Type))
        Dim template As New Xml.XmlDocument()
        template.LoadXml(extension.GetDeviceTemplateExtension())
        Assert.NotNull(template.SelectSingleNode("/DeviceTemplates/DeviceTemplate/Components/SmartSenseModule"))
    End Sub

    <Fact>
    Public Sub TheTemplateFilesAreReadFromTheResourcesTheCodeNames()
        Assert.Null(SmartSenseValueTemplateManager.GetValueTemplate("none"))
        Assert.Null(SmartSenseStandardImageSetsManager.GetEnumerationDefaultImageSet("none"))
    End Sub

    <Fact>
    Public Sub IP2ApplicationExtensionRegistersTheIP2SmartSenseExtensionForTheIP2Platform()
        DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP2.SmartSense.IP2SmartSenseApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()

        Assert.Contains(GetType(Braretix.Gpl.Model.Platforms.IP2.SmartSense.IP2SmartSensePlatformExtension), Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(Braretix.Gpl.Model.Platforms.IP2.IP2Platform)))
    End Sub

    <Fact>
    Public Sub IPApplicationExtensionRegistersTheSmartSenseExtensionForTheIPPlatform()
        DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.SmartSense.SmartSenseApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()

        Assert.Contains(GetType(SmartSensePlatformExtension), Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(Braretix.Gpl.Model.Platforms.IP.IPPlatform)))
    End Sub

    <Fact>
    Public Sub IP2ModuleTellsItsAlarmLimitPortsApart()
        Dim block As New Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense.IP2SmartSenseModule()
        Dim highLimit = CType(block.InputPorts("CO2AlarmHighLimit"), Braretix.Gpl.Model.Shapes.Blocks.Port)

        Assert.True(block.IsAlarmHighLimitInputPort(highLimit))
        Assert.False(block.IsAlarmLowLimitInputPort(highLimit))
        Assert.False(block.IsAlarmDeadbandInputPort(block.EnabledInput))
    End Sub

End Class
