' Checks the Default device templates for each platform. IP and IP2 projects on a DynamicDevice
' can create one of each of their own resource types. IP2 timer, BACnet schedule and analog value
' resources read and write through the device's Configuration requests. The BACnet and ShortStack
' Default templates allow at least one of every resource component their platform supports.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Newtonsoft.Json.Linq

''' <summary>The Default device templates (032 BACnet/ShortStack, 033 IP, 034 IP2): what a controller of no known model offers a project.</summary>
Public Class DefaultDeviceTemplateTests

    <Fact>
    Public Sub IPAndIP2ProjectsCreateEveryResourceOfTheirPlatform()
        For Each platform As Platform In {New IPPlatform(New DynamicDevice(), Nothing), New IP2Platform(New DynamicDevice(), Nothing)}
            Dim project As New Project()
            project.SetDevicePlatform(platform)
            ' The platform's own resources (plug-ins bring theirs with their templates); IP2 keeps internal variables out; its control numeric arrays are no IPResource, whose count IPPlatform never reads from the template.
            For Each resourceType In platform.GetAllResourceTypes().Where(Function(t) {GetType(Project).Assembly, GetType(IPPlatform).Assembly, GetType(IP2Platform).Assembly}.Contains(t.Assembly)).Except({GetType(InternalVariableResource), GetType(IP2ControlNumericArrayResource), GetType(IP2SortControlNumericArrayResource)}.Where(Function(t) TypeOf platform Is IP2Platform))
                ' A Nothing result fails the test, and the message names the platform and the
                ' resource type.
                Assert.True(project.ResourceManager.CreateNextResource(resourceType) IsNot Nothing, platform.GetType().Name & " created no " & resourceType.Name)
            Next
        Next
    End Sub

    <Fact>
    Public Sub AnIP2ResourceIsWrittenThroughTheConfigurationRequestWithItsOwnReference()
        Dim platform As New IP2Platform(New DynamicDevice(), Nothing)
        Dim project As New Project()
        project.SetDevicePlatform(platform)
        For Each resourceType In {GetType(IP2TimerResource), GetType(IP2BacnetScheduleResource), GetType(IP2BacnetAnalogValueResource)}
            Dim resource = DirectCast(project.ResourceManager.CreateNextResource(resourceType), IIP2Resource)
            ' Assert.Single fails if the resource gives no write request or more than one, and
            ' otherwise returns that request.
            Dim write = Assert.Single(resource.ProvideWriteRequests())
            ' The write goes to the URI of the platform's Configuration component Write request,
            ' the same for each of the three resource types.
            Assert.Equal(DeviceRestComponent.GetComponentRequestFromName(platform, "Configuration", "Write").Uri, write.Data.Uri)
            ' The body must be a SimpleBodyCreationInfo; its Data is parsed as JSON, and the
            ' references entry must not be empty.
            Dim body = JObject.Parse(DirectCast(write.Data.Body, Braretix.Network.Data.Rest.Requests.SimpleBodyCreationInfo).Data.ToString())
            Assert.NotEmpty(body("references"))
            ' Reads likewise go through a single request to the Configuration component's Read
            ' URI.
            Assert.Equal(DeviceRestComponent.GetComponentRequestFromName(platform, "Configuration", "Read").Uri, Assert.Single(resource.ProvideReadRequests()).Data.Uri)
        Next
    End Sub

    ''' <summary>
    ''' Supplies the theory with both stack platform types, so it runs once for each.
    ''' </summary>
    Public Shared ReadOnly Property StackPlatforms As TheoryData(Of Type)
        Get
            Return New TheoryData(Of Type) From {GetType(BacnetPlatform), GetType(ShortStackPlatform)}
        End Get
    End Property

    ''' <summary>BACnet and ShortStack platforms need a connected device: their Default template is read through its manager.</summary>
    <Theory, MemberData(NameOf(StackPlatforms))>
    Public Sub TheStackDefaultTemplateCountsEveryResourceComponentOfItsPlatform(platformType As Type)
        ' Any type other than BacnetPlatform falls to the ShortStack manager's Default template.
        Dim template = If(platformType Is GetType(BacnetPlatform), BacnetDeviceTemplateManager.Instance.GetTemplateForModelType("Default"), ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType("Default"))
        ' Candidates are concrete model types marked with both attributes, inherited ones
        ' included, leaving out types whose quantity is fixed.
        For Each resourceType In GetType(Project).Assembly.GetTypes().Where(Function(t) Not t.IsAbstract AndAlso t.IsDefined(GetType(PlatformResourceAttribute), True) AndAlso t.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) AndAlso Not t.IsDefined(GetType(FixedResourceQuantityAttribute), True))
            ' Only the first PlatformResourceAttribute found decides whether the type belongs to
            ' this platform.
            If Not DirectCast(resourceType.GetCustomAttributes(GetType(PlatformResourceAttribute), True)(0), PlatformResourceAttribute).IsSupported(platformType) Then Continue For
            Dim component = DirectCast(resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute).ComponentName
            ' A maximum of zero for the component fails the test, naming the resource type and the
            ' component.
            Assert.True(template.GetComponentMaximumQuantity(component) > 0, resourceType.Name & " has no " & component)
        Next
    End Sub

End Class
