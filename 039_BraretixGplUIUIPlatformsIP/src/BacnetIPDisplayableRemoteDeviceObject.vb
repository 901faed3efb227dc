' Shows one object of a remote device as a tree node. It adds nothing to its base except the
' "NetworkValue" block image as its icon.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes

Public Class BacnetIPDisplayableRemoteDeviceObject
    Inherits BacnetIPDisplayableRemoteObject

    Public Sub New(parent As IDisplayableObject, container As IObjectPropertyContainer)
        MyBase.New(parent, container)
    End Sub

    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage("NetworkValue")
    End Function


End Class
