''' <summary>
''' Explicit reference that targets the analyzed item itself, so its kind is always DirectExplicit.
''' </summary>
Public Class ResourceRelationReferenceInfo
    Inherits ExplicitReferenceInfo

    Public Sub New(referenceable As IReferenceable, owner As Object)
        MyBase.New(referenceable, owner, referenceable)
    End Sub


End Class
