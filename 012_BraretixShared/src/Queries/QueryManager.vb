' Abstract hub that owns ordered lists of query schemes, builders and resolvers, and routes
' object-to-query and query-to-object requests to them. Subclasses supply the root data source and
' the context, which are passed to every builder and resolver call along with the manager itself.
' When no handler accepts a request, building throws InvalidQueryException and resolving throws
' ObjectNotFoundException, so neither returns Nothing.
Namespace Queries
  Public MustInherit Class QueryManager
    Private m_QuerySchemes As QuerySchemeCollection = New QuerySchemeCollection
    Private m_QueryBuilders As QueryBuilderCollection = New QueryBuilderCollection
    Private m_QueryResolvers As QueryResolverCollection = New QueryResolverCollection

    Public MustOverride ReadOnly Property RootDataSource As Object
    Public MustOverride ReadOnly Property QueryContext As Object


    Public ReadOnly Property QuerySchemes As QuerySchemeCollection
      Get
        Return m_QuerySchemes
      End Get
    End Property
    Public ReadOnly Property QueryBuilders As QueryBuilderCollection
      Get
        Return m_QueryBuilders
      End Get
    End Property
    Public ReadOnly Property QueryResolvers As QueryResolverCollection
      Get
        Return m_QueryResolvers
      End Get
    End Property

    ''' <summary>
    ''' Returns the first scheme in list order that is a T, subclasses included, or Nothing when
    ''' none is.
    ''' </summary>
    Public Function GetQueryScheme(Of T As IQueryScheme)() As T
      For Each s In m_QuerySchemes
        If (TypeOf s Is T) Then
          Return s
        End If
      Next
      Return Nothing
    End Function
    ''' <summary>
    ''' The key comparison is ordinal and case-sensitive, and the first match wins; a Nothing key
    ''' matches only a scheme whose Key is also Nothing.
    ''' </summary>
    Public Function GetQuerySchemeFromKey(key As String) As IQueryScheme
      For Each s In m_QuerySchemes
        If (String.Equals(s.Key, key)) Then
          Return s
        End If
      Next
      Return Nothing
    End Function

    Public Overridable Function BuildObjectQuery(targetObject As Object, options As QueryBuildingOptions) As String
      ' The walk runs backwards, so later-added handlers take precedence: with [A, B] both
      ' accepting, B builds the query. ResolveObjectFromQuery uses the same order.
      For index = QueryBuilders.Count - 1 To 0 Step -1
        Dim queryBuilder As IQueryBuilder = QueryBuilders(index)
        If (queryBuilder.CanBuildObjectQuery(Me, Me.RootDataSource, targetObject)) Then
          Return queryBuilder.BuildObjectQuery(Me, Me.RootDataSource, targetObject, options)
        End If
      Next
      Throw New InvalidQueryException("Failed to build object query. No applicable handler found!")
    End Function
    Public Overridable Function ResolveObjectFromQuery(query As String) As Object
      For index = Me.QueryResolvers.Count - 1 To 0 Step -1
        Dim resolver = Me.QueryResolvers(index)
        If (resolver.CanResolveObjectFromQuery(Me, Me.RootDataSource, Me.QueryContext, query)) Then
          Return resolver.ResolveObjectFromQuery(Me, Me.RootDataSource, Me.QueryContext, query)
        End If
      Next
      Throw New ObjectNotFoundException(String.Format("Failed to resolve object from query: {0}. No applicable handler found!", query))
    End Function


  End Class
End Namespace
