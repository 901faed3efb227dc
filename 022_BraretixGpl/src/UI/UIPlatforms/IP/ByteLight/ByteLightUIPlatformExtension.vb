' Adds ByteLight behaviour to the IP user interface. Its constructor attaches a Configure...
' action to ByteLightGroup shapes, which opens the block's existing resource or starts configuring
' a new one of its resource type. When the device platform meets the ByteLightGroup template
' requirement, CustomizeResourceTree also adds a ByteLight Groups section to the resource tree,
' and each of its entries can be removed.
Imports Braretix.Gpl.UI.UIPlatforms.IP.ByteLight
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration.IP.Generic
Imports Braretix.Gpl.Model.Configuration.IP.ByteLight
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.ByteLight
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes

Namespace UI.UIPlatforms.IP.ByteLight
Public Class ByteLightUIPlatformExtension
	Inherits IPUIPlatformExtension
    Public Sub New(platform As IPUIPlatform)
		MyBase.New(platform)
		platform.RegisterObjectAction(GetType(ByteLightGroup), New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))
	End Sub

    Public Overrides Sub CustomizeResourceTree(treeManager As IPResourceConfigurationManager, project As ProjectManager)
        ' Without this requirement, neither the setup method nor the ByteLight Groups section is
        ' added to the tree.
        If MyBase.Platform.Application.DevicePlatform.SupportsRequirement("Template:ByteLightGroup") Then
            treeManager.RegisterDisplayableObjectSetupMethod(GetType(ByteLightGroupResource), AddressOf SetupByteLightGroupObject)
            treeManager.DisplayableObjects.Add(New IPDisplayableResourceGroup(treeManager, "ByteLight Groups", GetType(ByteLightGroupResource), project.Project.ResourceManager))
        End If
    End Sub

    Private Sub OnConfigureResource(action As ObjectActionInfo, obj As Object)
		' The clicked object must implement ILimitedResource; the result is Nothing when no
		' resource is bound to its index, which selects the second branch.
		Dim res As AdvancedConfigurableResource = CType(CType(obj, ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource)
		If res IsNot Nothing Then
			MyBase.Platform.ShowResourceConfiguration(New AdvancedConfigurableResource() {res})
		Else
			'The resource for this block is not created yet. The platform will find the next available ID.
			MyBase.Platform.ShowResourceConfiguration(CType(obj, ILimitedResource).ResourceType)
		End If
	End Sub

    Private Sub SetupByteLightGroupObject(displayableResource As DisplayableResource)
        ' Every ByteLight group entry set up through this method shows as removable in the tree.
        displayableResource.SupportsRemove = True
    End Sub
End Class
End Namespace
