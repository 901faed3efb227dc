Namespace Queries
    ''' <summary>
    ''' An object that builds the query text it can be found back with.
    ''' </summary>
    Public Interface IQueryableTarget

        Function BuildQuery(ByVal options As QueryBuildingOptions) As String

    End Interface
End Namespace
