Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries

Namespace Properties
	''' <summary>
	''' Provide services for working with <see cref="ObjectProperty"/> query representation.
	''' </summary>
	Public Class ObjectPropertyQueryScheme
		Implements IQueryScheme

		''' <summary>
		''' Stored as given; it identifies this scheme through IQueryScheme.Key.
		''' </summary>
		Private m_Key As String

		''' <summary>
		''' Gets the key that identifies the query scheme.
		''' </summary>
		Public ReadOnly Property Key() As String Implements IQueryScheme.Key
			Get
				Return m_Key
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of <see cref="ObjectPropertyQueryScheme"/> class.
		''' </summary>
		''' <param name="key">The key that identify the scheme.</param>
		Public Sub New(key As String)
			m_Key = key
		End Sub

		''' <summary>
		''' Builds a object query for the specified <paramref name="targetObject"/> in the current <paramref name="dataSource"/>.
		''' </summary>
		''' <param name="dataSource">The object to build query into.</param>
		''' <param name="targetObject">The object to build the query for.</param>
		''' <param name="options">The options that define how the query should be constructed.</param>
		''' <remarks>
		''' <paramref name="context"/> has no effects in this implementation, because it can be resolved from the data source.
		''' </remarks>
		Public Function BuildObjectQuery(dataSource As Object, targetObject As Object, context As Object, options As QueryBuildingOptions) As String Implements IQueryScheme.BuildObjectQuery
			Dim source As IObjectPropertyContainer = TryCast(dataSource, IObjectPropertyContainer)
			' dataSource must be an IObjectPropertyContainer. Any other type is rejected with an
			' ArgumentException that names both types.
			If TypeOf dataSource Is IObjectPropertyContainer = False Then
				Throw New ArgumentException(String.Format("{0} cannot build query from data source of type {1}", [GetType]().FullName, dataSource.[GetType]().FullName), "dataSource")
			End If

			' Only ObjectProperty targets can be turned into a query. The context argument is
			' never read.
			Dim prop As ObjectProperty = TryCast(targetObject, ObjectProperty)
			If prop Is Nothing Then
				Throw New ArgumentException(String.Format("{0} cannot build queries for object of type {1}", [GetType]().FullName, targetObject.[GetType]().FullName), "targetObject")
			End If

			' The ownership check against dataSource happens inside BuildPropertyQuery.
			Return ObjectPropertyQueryHelper.BuildPropertyQuery(source, prop, options)
		End Function

		''' <summary>
		''' Resolves an object from a query, in the specified <paramref name="dataSource"/>.
		''' </summary>
		''' <param name="dataSource">The object to resolve the query from.</param>
		''' <param name="context">The context that may be used to resolve the query.</param>
		''' <param name="query">The query to resolve the object from.</param>
		''' <exception cref="ArgumentException">If the <paramref name="dataSource"/> is incompatible for this schema.</exception>
		Public Function ResolveObjectFromQuery(dataSource As Object, context As Object, query As String) As Object Implements IQueryScheme.ResolveObjectFromQuery
			Dim source As IObjectPropertyContainer = TryCast(dataSource, IObjectPropertyContainer)
			' The context argument is never read; the path is resolved from dataSource alone.
			If TypeOf dataSource Is IObjectPropertyContainer = False Then
				Throw New ArgumentException(String.Format("{0} cannot resolve query from data source of type {1}", [GetType]().FullName, dataSource.[GetType]().FullName), "dataSource")
			End If

			' Resolution errors propagate, unlike TryResolvePropertyFromQuery, which returns
			' Nothing.
			Return ObjectPropertyQueryHelper.ResolvePropertyFromQuery(source, query)
		End Function
	End Class
End Namespace
