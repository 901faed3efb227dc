' Checks the plug-ins' platform extensions and application extensions in isolation, each built
' with Nothing as its constructor argument. The first test maps each platform extension to the
' resource type it must support and parses its device template extension as XML. The second maps
' each application extension to the platform and extension types that its Register call must
' record, then reads them back from Platform.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.UI

''' <summary>The plug-ins' model sides as their platforms take them in (002, 005, 006, 007, 022, 026, 031, 035), and their
''' application extensions registering them for their platform as GFX's extension manager calls Register.</summary>
Public Class PlugInRegistrationTests

    <Fact>
    Public Sub EachPlugInPutsItsResourceAndDeviceTemplateOnItsPlatform()
        ' Keyed by instance, so each extension is created once; each value is the resource type
        ' expected in that extension's SupportedResourceTypes.
        Dim plugIns As New Dictionary(Of StackBasedPlatformExtension, Type) From {
            {New IP.EnOcean.EnOceanPlatformExtension(Nothing), GetType(Braretix.Gpl.Model.Configuration.IP.EnOcean.EnOceanDeviceResource)},
            {New IP.MBus.MbusPlatformExtension(Nothing), GetType(Braretix.Gpl.Model.Configuration.IP.MBus.MBusDeviceResource)},
            {New IP.ByteLight.ByteLightPlatformExtension(Nothing), GetType(Braretix.Gpl.Model.Configuration.IP.ByteLight.ByteLightGroupResource)},
            {New IP.SmartSense.SmartSensePlatformExtension(Nothing), GetType(Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseModuleResource)},
            {New IP2.MBus.IP2MBusPlatformExtension(Nothing), GetType(Braretix.Gpl.Model.Configuration.IP2.MBus.IP2MBusDeviceResource)},
            {New IP2.ByteLight.IP2ByteLightPlatformExtension(Nothing), GetType(Braretix.Gpl.Model.Configuration.IP2.ByteLight.IP2ByteLightGroupResource)},
            {New IP2.EnOcean.IP2EnOceanPlatformExtension(Nothing), GetType(Braretix.Gpl.Model.Configuration.IP2.EnOcean.IP2EnOceanDeviceResource)}}

        For Each entry In plugIns
            Assert.Contains(entry.Value, entry.Key.SupportedResourceTypes)
            Dim template As New Xml.XmlDocument()
            ' LoadXml throws on malformed text. The XPath needs a DeviceTemplates root that holds
            ' at least one DeviceTemplate with a Components element.
            template.LoadXml(entry.Key.GetDeviceTemplateExtension())
            Assert.NotNull(template.SelectSingleNode("/DeviceTemplates/DeviceTemplate/Components"))
        Next
        ' Only EnOcean is checked for a compilation method and only SmartSense for a toolbox
        ' block. OfType followed by Single fails if the dictionary holds no such extension or more
        ' than one.
        Assert.True(plugIns.Keys.OfType(Of IP.EnOcean.EnOceanPlatformExtension).Single().CompilationMethods.ContainsKey(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.EnOcean.EnOceanDevice)))
        ' The toolbox check flattens every toolbox, group and element down to the element types.
        Assert.Contains(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense.SmartSenseModule), plugIns.Keys.OfType(Of IP.SmartSense.SmartSensePlatformExtension).Single().DefaultToolboxExtensions.SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Elements).Select(Function(e) e.Type))
    End Sub

    <Fact>
    Public Sub EachApplicationExtensionRegistersItsPlatformExtensionForItsPlatform()
        ' Each value pairs the platform type with the extension type that Register must record for
        ' it. This list includes NLight and IP2 SmartSense, which the first test does not build.
        Dim registrations As New Dictionary(Of IApplicationExtension, (Platform As Type, Extension As Type)) From {
            {New UIPlatforms.IP.EnOcean.EnOceanApplicationExtension(Nothing), (GetType(IP.IPPlatform), GetType(IP.EnOcean.EnOceanPlatformExtension))},
            {New UIPlatforms.IP.MBus.MBusApplicationExtension(Nothing), (GetType(IP.IPPlatform), GetType(IP.MBus.MbusPlatformExtension))},
            {New UIPlatforms.IP.ByteLight.ByteLightApplicationExtension(Nothing), (GetType(IP.IPPlatform), GetType(IP.ByteLight.ByteLightPlatformExtension))},
            {New UIPlatforms.IP.SmartSense.SmartSenseApplicationExtension(Nothing), (GetType(IP.IPPlatform), GetType(IP.SmartSense.SmartSensePlatformExtension))},
            {New UIPlatforms.IP.NLight.NLightApplicationExtension(Nothing), (GetType(IP.IPPlatform), GetType(IP.NLight.NLightPlatformExtension))},
            {New UIPlatforms.IP2.EnOcean.IP2EnOceanApplicationExtension(Nothing), (GetType(IP2.IP2Platform), GetType(IP2.EnOcean.IP2EnOceanPlatformExtension))},
            {New UIPlatforms.IP2.SmartSense.IP2SmartSenseApplicationExtension(Nothing), (GetType(IP2.IP2Platform), GetType(IP2.SmartSense.IP2SmartSensePlatformExtension))}}

        For Each registration In registrations
            ' Register is called directly, as the extension manager would call it. Nothing here
            ' removes the registrations afterwards.
            registration.Key.Register()
            Assert.Contains(registration.Value.Extension, Platform.GetExtensionsForPlatformType(registration.Value.Platform))
        Next
    End Sub

End Class
