''' <summary>
''' Pairs an analyzed item with its reference list for display, passing Name, Number and Description
''' through from the item and delegating the description texts to ReferenceAnalysisResultHelper. The
''' list is kept as given, so it stays the same object as the result's entry.
''' </summary>
Public Class ReferenceableInfo

    Private m_References As List(Of IReference)

    Public ReadOnly Property Item As IReferenceable

    Public ReadOnly Property Name As String
        Get
            Return Me.Item.Name
        End Get
    End Property

    Public ReadOnly Property Number As String
        Get
            Return Me.Item.Number
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return Me.Item.Description
        End Get
    End Property

    Public ReadOnly Property References As List(Of IReference)
        Get
            Return Me.m_References
        End Get
    End Property

    Public Sub New(value As IReferenceable, references As List(Of IReference))
        Me.Item = value
        Me.m_References = references
    End Sub

    ''' <summary>
    ''' Only references that share a flag with referenceType are included, joined by commas.
    ''' </summary>
    Public Function GetReferenceableDescription(referenceType As ReferenceType) As String
        Return ReferenceAnalysisResultHelper.GetReferenceableDescription(Me.References, referenceType)
    End Function

    Public Function GetReferenceTypeDescription(referenceType As ReferenceType) As String
        Return ReferenceAnalysisResultHelper.GetReferenceTypeDescription(Me.References, referenceType)
    End Function

End Class
