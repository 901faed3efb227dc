Namespace Queries

    ''' <summary>
    ''' Implements the IQueryResolver interface as a general implementation that defines 
    ''' </summary>
    Public Class GeneralQueryResolver
        Implements IQueryResolver

        ''' <summary>
        ''' Only checks that every scheme key is known to the manager; no scheme is run, so
        ''' ResolveObjectFromQuery can still throw ObjectNotFoundException.
        ''' </summary>
        Public Function CanResolveObjectFromQuery(manager As QueryManager, ByVal dataSource As Object, ByVal context As Object, ByVal query As String) As Boolean Implements IQueryResolver.CanResolveObjectFromQuery
            Dim info As ComplexQuerySchemeInfo
            Try
                info = QuerySchemeFormatingHelper.ScanComplexQueryScheme(query)
                ' If the scheme information is null or empty, there is no scheme component.
                If info.SchemeParts.Count = 0 Then Return False
                'Iterate each scheme to verify if a scheme resolver exists in this manager that recognize each scheme key
                For Each part As SimpleQuerySchemeInfo In info.SchemeParts
                    ' Look for the scheme resolver matching the scheme key. If not found, can not resolve objects from it's scheme.
                    If manager.GetQuerySchemeFromKey(part.SchemeKey) Is Nothing Then Return False
                Next
            Catch ex As Exception
                ' Any scanning or lookup error reports False instead of throwing.
                Return False
            End Try
            Return True
        End Function

        Public Function ResolveObjectFromQuery(manager As QueryManager, ByVal dataSource As Object, ByVal context As Object, ByVal query As String) As Object Implements IQueryResolver.ResolveObjectFromQuery
            Dim scheme As ComplexQuerySchemeInfo
            If String.IsNullOrEmpty(query) OrElse String.IsNullOrWhiteSpace(query) Then Throw New InvalidQueryException("Query expected")
            scheme = QuerySchemeFormatingHelper.ScanComplexQueryScheme(query)
            ' If the scheme information is null or empty, there is no scheme component.
            If scheme.SchemeParts.Count = 0 Then Throw New InvalidQueryException(String.Format("Query scheme(s) expected: {0}", query))
            ' The data source feeds the first part; each part's result becomes the input of the
            ' next.
            Dim currentResult As Object = dataSource
            ' Iterate each scheme to resolve the object related to the query using schemes
            For Each part As SimpleQuerySchemeInfo In scheme.SchemeParts
                Dim partScheme As IQueryScheme = manager.GetQuerySchemeFromKey(part.SchemeKey)
                If partScheme Is Nothing Then
                    Throw New InvalidQueryException(String.Format("Unrecongnized query scheme: {0}", part.SchemeKey))
                End If
                currentResult = partScheme.ResolveObjectFromQuery(currentResult, context, part.SchemeQuery)
                ' A Nothing from any step stops the chain; the message names the whole query, not
                ' the failing part.
                If currentResult Is Nothing Then
                    Throw New ObjectNotFoundException(String.Format("Failed to resolve object from query: {0}", query))
                End If
            Next
            Return currentResult
        End Function

    End Class

End Namespace
