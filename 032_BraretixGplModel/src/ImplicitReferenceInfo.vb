' Implicit counterpart of ExplicitReferenceInfo: its constructor passes everything to
' ReferenceInfo unchanged, and the reported kind depends on whether the analyzed item is the
' target.
Imports Braretix.Gpl.Model.Configuration

Public MustInherit Class ImplicitReferenceInfo
    Inherits ReferenceInfo

    Protected Sub New(referenceable As IReferenceable, fromObject As Object, toReferenceable As IReferenceable)
        MyBase.New(referenceable, fromObject, toReferenceable)
    End Sub
    ''' <summary>Type of references</summary>   
    Public Overrides ReadOnly Property ReferenceType As ReferenceType
        Get
            ' Reference identity, not value equality, decides between direct and indirect.
            If Me.Referenceable Is [To] Then
                Return ReferenceType.DirectImplicit
            Else
                Return ReferenceType.IndirectImplicit
            End If
        End Get
    End Property

End Class
