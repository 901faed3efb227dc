' Ties a live BACnet variable to the local object it targets. On update, the variable's object
' instance is rewritten from the object's current index plus one and saved.
Imports Braretix.Gpl.Model.Configuration.Common.Variables
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPLiveVariableReferenceInfo
    Inherits ExplicitReferenceInfo

    Public ReadOnly Property Variable() As LiveBacnetVariable
      Get
        Return CType(From.Owner, LiveBacnetVariable)
      End Get
    End Property

    Public ReadOnly Property ObjectResource() As BacnetIPObjectResource
      Get
        Return CType([To], BacnetIPObjectResource)
      End Get
    End Property

    Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As BacnetIPObjectResource, ByVal info As LiveBacnetVariable)
      MyBase.New(referenceable, info, owner)
    End Sub

    Protected Overrides Sub Update()
      ' Instances are one-based here, so the object at index 4 is stored as instance 5.
      Variable.Target.Value.ObjectInstance.FastSetValue(ObjectResource.Index + 1)
      Variable.Target.Value.ObjectInstance.Save()
    End Sub
  End Class
End Namespace
