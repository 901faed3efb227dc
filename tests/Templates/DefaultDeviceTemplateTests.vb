Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data

''' <summary>The Default device templates (032 BACnet/ShortStack, 033 IP, 034 IP2): what a controller of no known model offers a project.</summary>
Public Class DefaultDeviceTemplateTests

    <Fact>
    Public Sub IPAndIP2ProjectsCreateEveryResourceTheirPlatformHolds()
        For Each platform As Platform In {New IPPlatform(New DynamicDevice(), Nothing), New IP2Platform(New DynamicDevice(), Nothing)}
            Dim project As New Project()
            project.SetDevicePlatform(platform)
            ' The binding management resource (mode V0V2, no InactiveAllowed) must stand before the IP2 resources whose requests ask for it.
            If TypeOf platform Is IP2Platform Then project.ResourceManager.CreateNextResource(GetType(IP2BindingManagementResource))
            For Each resourceType In platform.GetAllResourceTypes().Where(Function(t) platform.GetMaximumNumberOfResource(t) < Integer.MaxValue)
                If TypeOf platform Is IP2Platform AndAlso resourceType Is GetType(InternalVariableResource) Then Continue For
                Assert.True(platform.IsResourceSupported(resourceType), platform.GetType().Name & " lacks " & resourceType.Name)
                Dim resource = project.ResourceManager.CreateNextResource(resourceType)
                Assert.True(resource IsNot Nothing, platform.GetType().Name & " created no " & resourceType.Name)
                Dim ip2Resource = TryCast(resource, IIP2Resource)
                If ip2Resource IsNot Nothing Then Assert.True(ip2Resource.ProvideWriteRequests().Count > 0, resourceType.Name & " has no write request")
            Next
        Next
    End Sub

    Public Shared ReadOnly Property StackPlatforms As TheoryData(Of Type)
        Get
            Return New TheoryData(Of Type) From {GetType(BacnetPlatform), GetType(ShortStackPlatform)}
        End Get
    End Property

    ''' <summary>BACnet and ShortStack platforms need a connected device: their Default template is checked through its manager.</summary>
    <Theory, MemberData(NameOf(StackPlatforms))>
    Public Sub TheStackDefaultTemplateHoldsEveryResourceComponentOfItsPlatform(platformType As Type)
        Dim template = If(platformType Is GetType(BacnetPlatform), BacnetDeviceTemplateManager.Instance.GetTemplateForModelType("Default"), ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType("Default"))
        For Each resourceType In GetType(Project).Assembly.GetTypes().Where(Function(t) Not t.IsAbstract AndAlso t.IsDefined(GetType(PlatformResourceAttribute), True) AndAlso t.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) AndAlso Not t.IsDefined(GetType(FixedResourceQuantityAttribute), True))
            If Not DirectCast(resourceType.GetCustomAttributes(GetType(PlatformResourceAttribute), True)(0), PlatformResourceAttribute).IsSupported(platformType) Then Continue For
            Dim component = DirectCast(resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute).ComponentName
            Assert.True(template.GetComponentMaximumQuantity(component) > 0, resourceType.Name & " has no " & component)
        Next
    End Sub

End Class
