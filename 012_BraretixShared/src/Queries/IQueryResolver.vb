' Contracts for turning query text into an object and an object into query text, plus a way to
' reach the QueryManager. Each contract pairs a Can... test with the method that does the work,
' and each call receives the manager.
Namespace Queries
    Public Interface IQueryResolver

        ''' <summary>
        ''' Tells whether this resolver handles the query, so a caller can pick a resolver before
        ''' calling ResolveObjectFromQuery.
        ''' </summary>
        Function CanResolveObjectFromQuery(manager As QueryManager, dataSource As Object, context As Object, query As String) As Boolean
        Function ResolveObjectFromQuery(manager As QueryManager, dataSource As Object, context As Object, query As String) As Object

    End Interface

    Public Interface IQueryBuilder

        Function CanBuildObjectQuery(manager As QueryManager, dataSource As Object, targetObject As Object) As Boolean
        Function BuildObjectQuery(manager As QueryManager, dataSource As Object, targetObject As Object, options As QueryBuildingOptions) As String

    End Interface

    ''' <summary>
    ''' An object that offers the query manager its queries are built and resolved with.
    ''' </summary>
    Public Interface IQueryManagerProvider

        ReadOnly Property QueryManager As QueryManager

    End Interface
End Namespace
