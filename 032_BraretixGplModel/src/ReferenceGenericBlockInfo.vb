' Implicit reference whose From owner is a generic block Type, read back by GenericType, and whose
' target is the owner object, described by the display name of its type.
Imports Braretix.Gpl.Model.Configuration

Public Class ReferenceGenericBlockInfo
    Inherits ImplicitReferenceInfo

    Public ReadOnly Property GenericType As Type
        Get
            Return CType(From.Owner, Type)
        End Get
    End Property

    Public Sub New(referenceable As IReferenceable, owner As Object, genericBlockType As Type)
        ' The cast throws unless owner implements IReferenceable.
        MyBase.New(referenceable, genericBlockType, CType(owner, IReferenceable))
    End Sub

    Public Overrides Function GetReferenceableDescription() As String
        Return ResourceManager.GetResourceDisplayName([To].GetType())
    End Function

    Public Overrides Function GetReferenceTypeDescription() As String
        Return $"Generic Block"
    End Function

End Class
