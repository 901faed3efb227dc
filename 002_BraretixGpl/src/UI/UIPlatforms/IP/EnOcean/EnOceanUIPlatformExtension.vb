' Adds EnOcean support to the IP UI platform: a "Configure..." action on EnOceanDevice blocks,
' EnOcean entries in the resource tree, and the customization handler for the dynamic property UI.
' The tree part runs only when the platform supports the "Template:EnOceanDevice" requirement. It
' registers setup callbacks for device resources and their points, then adds an "EnOcean" group
' listing EnOceanDeviceResource objects from the project's resource manager. Device nodes can be
' removed and show their points as a child group, while points cannot be added, removed or renamed
' from the tree.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI

Namespace UI.UIPlatforms.IP.EnOcean
Public Class EnOceanUIPlatformExtension
    Inherits IPUIPlatformExtension

    Public Sub New(ByVal platform As IPUIPlatform)
        MyBase.New(platform)

        ' The action is registered in the constructor, independent of the template check in
        ' CustomizeResourceTree.
        platform.RegisterObjectAction(GetType(Model.Shapes.Blocks.IP.EnOcean.EnOceanDevice), New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))


    End Sub

    Public Overrides Sub CustomizeResourceTree(treeManager As IPResourceConfigurationManager, project As ProjectManager)

        ' Workaround to prevent callback registration twice
        If (Not Me.Platform.Application.DevicePlatform.SupportsRequirement("Template:EnOceanDevice")) Then
            Return
        End If

        treeManager.RegisterDisplayableObjectSetupMethod(GetType(EnOceanDeviceResource), AddressOf SetupEnOceanDeviceObject)
        treeManager.RegisterDisplayableObjectSetupMethod(GetType(EnOceanPoint), AddressOf SetupEnOceanPointObject)


        ' Declare a resource group
        Dim resourcesGroup = New IPDisplayableResourceGroup(treeManager, "EnOcean", GetType(EnOceanDeviceResource), project.Project.ResourceManager)
        ' Attach this resource to the tree
        treeManager.DisplayableObjects.Add(resourcesGroup)
    End Sub

    Private Sub OnConfigureResource(ByVal action As ObjectActionInfo, ByVal obj As Object)

        ' The object must implement ILimitedResource, or the cast throws. If its Index is bound,
        ' that one resource is configured; if not, the configuration for its resource type is
        ' opened.
        Dim resource = CType(CType(obj, ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource)

        If (resource IsNot Nothing) Then
            Platform.ShowResourceConfiguration(New AdvancedConfigurableResource() {resource})
        Else
            Platform.ShowResourceConfiguration(CType(obj, ILimitedResource).ResourceType)
        End If

    End Sub

    Private Sub SetupEnOceanDeviceObject(ByVal displayableResource As UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource)
        ' Add any delete validation/restriction/custom method here
        displayableResource.SupportsRemove = True

        ' Add all sub-elements (PoI and VPoI)
        If (displayableResource.SupportsSubObjects) Then

            ' Add Points
            Dim resourceChildren = New DisplayablePropertyContainerCollectionGroup(Of EnOceanPoint)(displayableResource, "Points", CType(displayableResource.Resource, EnOceanDeviceResource).Points.Value)
            resourceChildren.SupportsElementAdd = False
            displayableResource.DisplayableObjects.Add(resourceChildren)

        End If

    End Sub

    Private Sub SetupEnOceanPointObject(ByVal displayableObject As Network.Win.ObjectTree.DisplayablePropertyContainerCollectionElement(Of EnOceanPoint))
        ' Add any delete validation/restriction/custom method here

        displayableObject.AllowRename = False
        displayableObject.SupportsRemove = False
    End Sub

    Public Overrides Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)

        ' Each call adds a new handler, and that handler hooks the control's EvaluateChildErrors
        ' event in its constructor.
        dynamicUIControl.UICustomizationHandlers.Add(New EnOceanDeviceDynamicUICustomizationHandler(dynamicUIControl))

    End Sub


End Class
End Namespace
