Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' The "Values" group of the network objects (BACnet/IP network values). It behaves like
''' IPDisplayableResourceGroup; its own type lets the tree manager pick the summary and the
''' actions of the network values.
''' </summary>
Public Class BacnetIPDisplayableNetworkValueResourceGroup
    Inherits IPDisplayableResourceGroup

    Public Sub New(parent As IDisplayableObject, displayName As String, resourceType As Type, resourceManager As ResourceManager)
        MyBase.New(parent, displayName, resourceType, resourceManager)
    End Sub

End Class
