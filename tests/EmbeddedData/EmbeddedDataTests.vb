' Checks data the IP and IP2 platforms read, namely IO modules, internal sensors and default
' toolboxes, along with what IP2 resources build from it. CreateIP2Resource gives each resource
' its own fresh project, with an IP2Platform on a DynamicDevice set before CreateNextResource is
' called. The toolbox tests create platforms directly, without a project.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Network.Data

''' <summary>The data files 033 and 034 embed (IO modules, internal sensors, default toolboxes) and what the IP2 resources build from them.</summary>
Public Class EmbeddedDataTests

    ''' <summary>
    ''' The platform is set first so the new resource is created inside a project that already has
    ''' its IP2 platform.
    ''' </summary>
    Private Shared Function CreateIP2Resource(resourceType As Type) As Object
        Dim project As New Project()
        project.SetDevicePlatform(New IP2Platform(New DynamicDevice(), Nothing))
        Return project.ResourceManager.CreateNextResource(resourceType)
    End Function

    <Fact>
    Public Sub TheIOModuleManagerListsItsModulesAndAnIP2IOModuleBuildsItsWriteRequest()
        Dim ioModule = BacnetIPIOModuleManager.IOModules.First()
        ' Looking up a module by its lowercased model type and its first model number returns the
        ' very same instance.
        Assert.Same(ioModule, BacnetIPIOModuleManager.GetModuleFromModelType(ioModule.ModelType.ToLower(), ioModule.Models(0).ModelNumber))
        Assert.NotEmpty(ioModule.Outputs)
        ' A freshly created IO module resource yields exactly one write request.
        Assert.Single(DirectCast(CreateIP2Resource(GetType(IP2BacnetIOModuleResource)), IP2BacnetIOModuleResource).ProvideWriteRequests())
    End Sub

    <Fact>
    Public Sub TheIP2InternalSensorsTakeTheDefinitionOfTheDefaultModel()
        Dim sensors = DirectCast(CreateIP2Resource(GetType(IP2InternalSensorsResource)), IP2InternalSensorsResource)
        Assert.NotEmpty(sensors.Definition.Sensors)
    End Sub

    <Fact>
    Public Sub TheIPAndIP2DefaultToolboxesHoldTheirTools()
        For Each platform As Platform In {New IPPlatform(New DynamicDevice(), Nothing), New IP2Platform(New DynamicDevice(), Nothing)}
            ' Each platform's default toolbox must hold at least one element whose type comes from
            ' that platform's own assembly.
            Assert.Contains(platform.GetDefaultToolbox().Groups.SelectMany(Function(g) g.Elements), Function(e) e.Type.Assembly Is platform.GetType().Assembly)
        Next
    End Sub

    <Fact>
    Public Sub TheIP2ToolboxListsOneInternalVariableTheIP2ControlVariable()
        Dim platform As New IP2Platform(New DynamicDevice(), Nothing)
        ' As the Toolbox pane lists the platform's default toolbox, keeping the blocks the platform supports.
        Dim entries = platform.GetDefaultToolbox().Groups.SelectMany(Function(g) g.Elements).Where(Function(e) e.BaseInstance IsNot Nothing AndAlso platform.IsShapeSupported(CType(e.BaseInstance, Shapes.Shape)))
        Assert.Equal(GetType(Shapes.Blocks.IP2.IP2ControlNumericVariable), Assert.Single(entries, Function(e) e.Name = "Internal Variable").Type)
    End Sub

End Class
