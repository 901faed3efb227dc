' Output of an analysis: the query plus a list of found references for each queried item.
Imports NLog
Imports Braretix.Shared
Imports Braretix.Shared.Traces
Imports Braretix.Gpl.Model.Configuration

Public Class ReferenceAnalysisResult

    Property Query As ReferenceAnalysisQuery

    Property References As Dictionary(Of IReferenceable, List(Of IReference))

    ''' <summary>
    ''' Each queried item gets an empty list up front, so handlers can add to it without checks; an
    ''' item listed twice in the query ends up with one list.
    ''' </summary>
    Public Sub New(query As ReferenceAnalysisQuery)
        Me.References = New Dictionary(Of IReferenceable, List(Of IReference))
        Me.Query = query
        For Each referenceable As IReferenceable In query.Referenceables
            Me.References(referenceable) = New List(Of IReference)
        Next
    End Sub

    ''' <summary>
    ''' Example: a relation from type Pump with Index 2 to type Valve with Index 5 gives
    ''' "Pump2_Valve5".
    ''' </summary>
    Public Function GetKeyFromRelation(relation As ResourceRelationship) As String
        Return String.Format("{0}{1}_{2}{3}", relation.FromResource.GetType().Name, relation.FromResource.Index, relation.ToResource.GetType().Name, relation.ToResource.Index)
    End Function

End Class
