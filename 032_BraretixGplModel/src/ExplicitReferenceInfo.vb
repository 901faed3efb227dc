''' <summary>
''' Base for explicit references, passing its arguments to ReferenceInfo unchanged; ReferenceType
''' reports DirectExplicit when the analyzed item is itself the target and IndirectExplicit
''' otherwise.
''' </summary>
Public MustInherit Class ExplicitReferenceInfo
    Inherits ReferenceInfo

    Protected Sub New(referenceable As IReferenceable, fromObject As Object, toReferenceable As IReferenceable)
        MyBase.New(referenceable, fromObject, toReferenceable)
    End Sub

    Public Overrides ReadOnly Property ReferenceType As ReferenceType
        Get
            If Referenceable Is [To] Then
                Return ReferenceType.DirectExplicit
            Else
                Return ReferenceType.IndirectExplicit
            End If
        End Get
    End Property

End Class
