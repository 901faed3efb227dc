Namespace Queries
    ''' <summary>
    ''' Builds the query text of an object and finds an object back from it, for one scheme key.
    ''' </summary>
    Public Interface IQueryScheme

        ReadOnly Property Key As String

        Function BuildObjectQuery(dataSource As Object, targetObject As Object, context As Object, options As QueryBuildingOptions) As String
        Function ResolveObjectFromQuery(dataSource As Object, context As Object, query As String) As Object

    End Interface
End Namespace
