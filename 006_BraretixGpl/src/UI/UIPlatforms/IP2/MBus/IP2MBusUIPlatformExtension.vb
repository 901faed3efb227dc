Imports System.Windows.Forms

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP.MBus

Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree

Imports Braretix.Shared.Disposables
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties


Namespace UI.UIPlatforms.IP2.MBus
''' <summary>
''' UI extension for M-Bus on IP2. It routes the generic M-Bus device info and resources through the
''' IP2 helper.
''' </summary>
Public Class IP2MBusUIPlatformExtension
    Inherits MBusUIPlatformExtension

    Public Sub New(ByVal platform As IPUIPlatform)
        MyBase.New(platform)
    End Sub

    Public Overrides Sub CustomizeResourceTree(ByVal treeManager As IPResourceConfigurationManager, ByVal project As ProjectManager)
        ' A device platform without the MBusDevice template gets no M-Bus group and no discovery
        ' action in the resource tree.
        If Not (Me.Platform.Application.DevicePlatform.SupportsRequirement("Template:MBusDevice")) Then
            Return
        End If

        ' Each IP2 M-Bus device resource shown in the tree goes through the shared M-Bus device
        ' setup.
        treeManager.RegisterDisplayableObjectSetupMethod(GetType(IP2MBusDeviceResource), 
                                                         Sub(owner)
                                                             Me.SetupMBusDeviceObject(CType(owner, Common.Configuration.ObjectTree.DisplayableResource))
                                                         End Sub)

        ' Setup display group to add devices
        Dim devicesGroup As New IPDisplayableResourceGroup(treeManager, "M-Bus Devices", GetType(IP2MBusDeviceResource), project.Project.ResourceManager)
        ' The group lists the project's IP2 M-Bus device resources. Its action runs
        ' OnDiscoverDevices.
        devicesGroup.Actions.Add(New DisplayableObjectAction("DiscoverDevices",
                                                             "Discover Devices...",
                                                             GplApplication.GetApplicationImage("Zoom"),
                                                             AddressOf OnDiscoverDevices))
        treeManager.DisplayableObjects.Add(devicesGroup)
    End Sub

    ''' <summary>
    ''' Each dynamic UI control gets both handlers, so device and point editors both have IP2
    ''' behaviour.
    ''' </summary>
    Public Overrides Sub RegisterDynamicUICustomizationHandlers(dynamicUIControl As PropertyContainerDynamicUI)
        dynamicUIControl.UICustomizationHandlers.Add(New IP2MBusDeviceDynamicUICustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New IP2MBusPointDynamicUICustomizationHandler(dynamicUIControl))
    End Sub

    ''' <summary>
    ''' The cast throws InvalidCastException if info or a resource that is not IP2 arrives here.
    ''' </summary>
    Protected Overrides Sub CopyInfoToResource(deviceInfo As MBusDeviceInfo, deviceResource As MBusDeviceResource)
        '  If there are certain things we need to do that are not already 
        '  handled generically (on an existing Property or in the default
        '  code) we can add them here.
        IP2MBusDeviceHelper.CopyInfoToResource(CType(deviceInfo, IP2MBusDeviceInfo), CType(deviceResource, IP2MBusDeviceResource))
    End Sub

    ''' <summary>
    ''' The cast throws InvalidCastException if the resource is not an IP2 M-Bus device resource.
    ''' </summary>
    Protected Overrides Function GetInfoFromResource(deviceResource As MBusDeviceResource) As MBusDeviceInfo
        '  If there are certain things we need to do that are not already 
        '  handled generically (on an existing Property or in the default
        '  code) we can add them here.
        Return IP2MBusDeviceHelper.GetInfoFromResource(CType(deviceResource, IP2MBusDeviceResource))
    End Function

End Class
End Namespace
