' Exercises the nLight plug-in's model layer as the IP platform takes it in. The first test checks
' the resource types, block compilation method and device template XML that the extension offers.
' The second builds an IP project in which one channel uses the first bridge and another a
' specific bridge, and expects exactly one distinct warning. It registers the plug-in only when
' the platform does not already list it, then reloads the IP templates. The third parses channel
' XML read from the device into mode, type and gateway.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.NLight
Imports Braretix.Gpl.Network.Data.NLight

''' <summary>The nLight plug-in's model side as the IP platform takes it in (007).</summary>
Public Class NLightPlatformExtensionTests

    <Fact>
    Public Sub RegistrationPutsItsResourcesBlocksAndDeviceTemplateOnThePlatform()
        ' Nothing is passed to the constructor; the test only reads the extension's lists and
        ' template.
        Dim extension As New NLightPlatformExtension(Nothing)

        Assert.Contains(GetType(NLightDeviceResource), extension.SupportedResourceTypes)
        Assert.Contains(GetType(NLightProfileResource), extension.SupportedResourceTypes)
        Assert.Contains(GetType(NLightChannelResource), extension.SupportedResourceTypes)
        Assert.Contains(GetType(NLightRelayStateResource), extension.SupportedResourceTypes)
        ' CompilationMethods is keyed by block type, so the NLightDevice block must have an entry.
        Assert.True(extension.CompilationMethods.ContainsKey(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.NLight.NLightDevice)))
        Dim template As New Xml.XmlDocument()
        ' LoadXml throws on text that is not well-formed XML, which fails the test.
        template.LoadXml(extension.GetDeviceTemplateExtension())
        Assert.NotNull(template.SelectSingleNode("/DeviceTemplates/DeviceTemplate"))
    End Sub

    <Fact>
    Public Sub BuildingAnIPProjectWarnsOfChannelsMixingTheFirstBridgeAndSpecificBridges()
        ' As NLightApplicationExtension registers it; the IP templates are read again to take in nLight's.
        If Not Platform.GetExtensionsForPlatformType(GetType(IPPlatform)).Contains(GetType(NLightPlatformExtension)) Then
            ' The cast to IApplicationExtension calls Register as the application does when it
            ' loads the plug-in.
            DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.NLight.NLightApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()
        End If
        ' Reloading after registration lets the IP templates include nLight's, which the
        ' SupportsRequirement check below depends on.
        IPDeviceTemplateManager.Instance.ReloadTemplates()
        Dim ipPlatform As New IPPlatform(New Braretix.Network.Data.DynamicDevice(), Nothing)
        Dim project As New Project()
        project.SetDevicePlatform(ipPlatform)
        Assert.True(ipPlatform.SupportsRequirement("Template:NLightChannel"))
        ' Channel 2 (index 1) uses the first bridge, channel 1 a specific bridge.
        For Each gateway In {NLightChannelGatewayType.First, NLightChannelGatewayType.SpecificBridge}
            Dim channel = DirectCast(project.ResourceManager.CreateNextResource(GetType(NLightChannelResource), Nothing, String.Empty, True), NLightChannelResource)
            ' The created channel is added to the manager explicitly after CreateNextResource
            ' returns it.
            project.ResourceManager.AddResourceInfo(channel)
            channel.GatewayType.Value = gateway
            If gateway = NLightChannelGatewayType.First Then project.ResourceManager.ChangeResourceIndex(channel, 1)
        Next

        Dim compiler = ipPlatform.CreateCompiler()
        ' Warnings as well as errors collect in compiler.Output.Errors, which the assertion below
        ' filters by severity.
        compiler.CompileProject(project)

        ' Other tests of the run may register the plug-in once more (each registration adds its build task): one warning, however often told.
        Assert.Single(compiler.Output.Errors.Where(Function(e) e.Severity = Compilation.ErrorSeverity.Warning AndAlso e.Message.Contains("'First bridge'")).Select(Function(e) e.Message).Distinct())
    End Sub

    <Fact>
    Public Sub ChannelsReadFromTheDeviceTellModeTypeAndGatewayFromTheirValues()
        Dim doc As New Xml.XmlDocument()
        ' The three channels have no DeviceType, DeviceType FIRST with a zone and channel number,
        ' and DeviceType BRIDGE.
        doc.LoadXml("<Channels><NLightChannel><ChannelType>18</ChannelType><Label>Hall</Label></NLightChannel>" &
                    "<NLightChannel><ChannelType>3</ChannelType><DeviceType>FIRST</DeviceType><ZoneID>2</ZoneID><ChannelNumber>5</ChannelNumber></NLightChannel>" &
                    "<NLightChannel><ChannelType>1</ChannelType><DeviceType>BRIDGE</DeviceType></NLightChannel></Channels>")
        Dim channels As New NLightChannelInfoCollection()
        channels.ReadFromXmlDocument(doc)

        ' The channel without a DeviceType is expected to read as Global.
        Assert.Equal(NLightChannelMode.Global, channels(0).GetChannelMode())
        Assert.Equal(NLightChannelType.Switch, channels(0).GetChannelType())
        ' The FIRST channel is expected to read as Local, with the First gateway.
        Assert.Equal(NLightChannelMode.Local, channels(1).GetChannelMode())
        Assert.Equal(NLightChannelType.Photocell, channels(1).GetChannelType())
        Assert.Equal(NLightChannelGatewayType.First, channels(1).GetGatewayType())
        Assert.Equal(NLightChannelGatewayType.SpecificBridge, channels(2).GetGatewayType())
        ' One First and one SpecificBridge channel together are expected to be reported as
        ' ambiguous, the same mix the build test warns of.
        Assert.True(channels.ContainsFirstBridgeAmbiguity())
    End Sub

End Class
