' Adds IP2 byte-light group support to the application. Register pairs the IP2 model platform with
' IP2ByteLightPlatformExtension, and the IP2 UI platform with IP2ByteLightUIPlatformExtension.
' When constructed, the UI extension adds a "Configure..." action for IP2ByteLightGroup blocks. If
' the device platform supports the "Template:ByteLightGroup" requirement, the extension's
' CustomizeResourceTree adds a "Flood Network" folder holding a "Groups" list of group resources
' that can be removed. The Configure action opens the block's bound resource, or the resource type
' when nothing is bound.
Imports System.Drawing
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.ByteLight
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.ByteLight
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.ByteLight
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Win.ObjectTree
Namespace UI.UIPlatforms.IP2.ByteLight
    Public Class IP2ByteLightApplicationExtension
        Implements IApplicationExtension
#Region "Private Members"
        Private WithEvents m_Application As GplApplication
#End Region

#Region "Public Properties"
        Public ReadOnly Property Application As GplApplication
            Get
                Return m_Application
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New(application As GplApplication)
            m_Application = application
        End Sub
#End Region

#Region "Public Methods"
        Public Sub Register() Implements IApplicationExtension.Register
            ' Registration is by type on both sides; no extension instance is created here.
            Platform.RegisterPlatformExtension(GetType(IP2Platform), GetType(IP2ByteLightPlatformExtension))

            UIPlatform.RegisterPlatformExtension(GetType(IP2UIPlatform), GetType(IP2ByteLightUIPlatformExtension))
        End Sub

        ''' <summary>
        ''' Nothing is undone here; the registrations made in Register stay in place.
        ''' </summary>
        Public Sub Unregister() Implements IApplicationExtension.Unregister

        End Sub
#End Region
    End Class

    Public Class IP2ByteLightUIPlatformExtension
        Inherits IPUIPlatformExtension
#Region "Constructor"
        Public Sub New(platform As IPUIPlatform)
            MyBase.New(platform)
            ' The action is tied to the IP2ByteLightGroup type, so it appears only for those
            ' blocks.
            platform.RegisterObjectAction(GetType(IP2ByteLightGroup), New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))
        End Sub
#End Region

#Region "Protected Methods"
        Public Overrides Sub CustomizeResourceTree(treeManager As IPResourceConfigurationManager, project As ProjectManager)
            ' This is the same requirement string that IP2ByteLightGroup declares, so the tree
            ' section appears only on device platforms that can host these blocks.
            If Platform.Application.DevicePlatform.SupportsRequirement("Template:ByteLightGroup") Then
                ' Each displayable group resource gets SetupByteLightGroupObject applied, which
                ' makes it removable.
                treeManager.RegisterDisplayableObjectSetupMethod(GetType(IP2ByteLightGroupResource), AddressOf SetupByteLightGroupObject)

                Dim flow As New DisplayableObjectGroup(treeManager, "Flood Network")
                ' The "Groups" list is filled from the project's resource manager, filtered to
                ' IP2ByteLightGroupResource.
                Dim groupGroup As New IPDisplayableResourceGroup(flow, "Groups", GetType(IP2ByteLightGroupResource), project.Project.ResourceManager)
                flow.DisplayableObjects.AddRange({groupGroup})
                treeManager.DisplayableObjects.Add(flow)
            End If
        End Sub
#End Region

#Region "Private Methods"

        Private Sub OnConfigureResource(action As ObjectActionInfo, obj As Object)
            ' DirectCast throws if obj is not an ILimitedResource. An unbound block yields Nothing
            ' here rather than an error.
            Dim resource = DirectCast(DirectCast(obj, ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource)
            If resource IsNot Nothing Then
                Platform.ShowResourceConfiguration(New AdvancedConfigurableResource() {resource})
            Else
                ' With no bound resource, the configuration opens by type instead of for a
                ' specific instance.
                Platform.ShowResourceConfiguration(DirectCast(obj, ILimitedResource).ResourceType)
            End If
        End Sub

        Private Sub SetupByteLightGroupObject(displayableResource As DisplayableResource)
            displayableResource.SupportsRemove = True
        End Sub
#End Region
    End Class
End Namespace
