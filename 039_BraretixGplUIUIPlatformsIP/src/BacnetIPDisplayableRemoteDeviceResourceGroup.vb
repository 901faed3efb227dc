' A resource group node for remote devices. It passes its parent, name, resource type and resource
' manager unchanged to IPDisplayableResourceGroup.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ResourceManagerExtensions
Imports Braretix.Network.Win.ObjectTree

Public Class BacnetIPDisplayableRemoteDeviceResourceGroup
    Inherits IPDisplayableResourceGroup

    Public Sub New(parent As IDisplayableObject, displayName As String, resourceType As Type, resourceManager As ResourceManager)
        MyBase.New(parent, displayName, resourceType, resourceManager)
    End Sub

End Class
