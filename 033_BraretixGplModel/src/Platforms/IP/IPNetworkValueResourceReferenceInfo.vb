' Ties a network value resource to the local object it targets. On update, its target object
' instance is set to the object's index plus one and saved.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPNetworkValueResourceReferenceInfo
    Inherits ExplicitReferenceInfo

    Public ReadOnly Property NetworkValueResourvce() As BacnetIPNetworkValueResource
      Get
        Return CType(From.Owner, BacnetIPNetworkValueResource)
      End Get
    End Property

    Public ReadOnly Property ObjectResource() As BacnetIPObjectResource
      Get
        Return CType([To], BacnetIPObjectResource)
      End Get
    End Property

    Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As BacnetIPObjectResource, ByVal info As BacnetIPNetworkValueResource)
      MyBase.New(referenceable, info, owner)
    End Sub

    Protected Overrides Sub Update()
      ' The instance is one-based, so the object at index 0 becomes instance 1, as in the
      ' live-variable reference.
      NetworkValueResourvce.Target.Value.ObjectInstance.FastSetValue(ObjectResource.Index + 1)
      NetworkValueResourvce.Target.Value.ObjectInstance.Save()
    End Sub
  End Class
End Namespace
