''' <summary>
''' Two small reference helpers. BlockReferenceInfo passes its referenceable to
''' ExplicitReferenceInfo as both the first and third constructor argument. ReferenceOwner stores
''' any owner object and exposes it only through IReferenceOwner.Owner.
''' </summary>
Public Class BlockReferenceInfo
    Inherits ExplicitReferenceInfo

    Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As Object)
        MyBase.New(referenceable, owner, referenceable)
    End Sub

End Class

Public Class ReferenceOwner
    Implements IReferenceOwner

    Private m_Owner As Object

    ''' <summary>
    ''' Declared Private with Implements, so Owner is reachable only through an IReferenceOwner
    ''' reference, not on a ReferenceOwner variable.
    ''' </summary>
    Private ReadOnly Property Owner As Object Implements IReferenceOwner.Owner
        Get
            Return m_Owner
        End Get
    End Property

    Public Sub New(owner As Object)
        Me.m_Owner = owner
    End Sub

    Public Function GetReferences(analyzer As ReferenceAnalyzer, options As ReferenceAnalysisOptions) As List(Of IReference) Implements IReferenceOwner.GetReferences
        Throw New NotImplementedException()
    End Function

    Public Function GetReferences(Of T As IReferenceable)(analyzer As ReferenceAnalyzer, options As ReferenceAnalysisOptions) As List(Of IReference) Implements IReferenceOwner.GetReferences
        Throw New NotImplementedException()
    End Function
End Class
