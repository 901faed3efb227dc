Imports System.Text
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Queries

''' <summary>
''' Represents a query scheme used to handle the association of <see cref="ResourceUsageInfo"/> loads to other items
''' </summary>
Public Class ResourceQueryScheme
    Implements IQueryScheme

#Region " Fields "

    Private m_Key As String

#End Region

#Region " Ctors "

    Public Sub New(key As String)
        m_Key = key
    End Sub

#End Region

#Region " IQueryScheme Implementation "

    ''' <summary>
    ''' Gets the key associated with the current query scheme
    ''' </summary>
    Public ReadOnly Property Key As String Implements IQueryScheme.Key
        Get
            Return m_Key
        End Get
    End Property

    ''' <summary>
    ''' Build a unique and persistant query to identify the target object into the data source provided
    ''' </summary>
    ''' <param name="dataSource">The data source to use for identifing the target object</param>
    ''' <param name="targetObject">The target object to identify into the data source</param>
    ''' <param name="context">The context associated to the query or nothing</param>
    ''' <param name="options">The options to use for query building</param>
    ''' <returns>The persistant query</returns>
    Public Function BuildObjectQuery(dataSource As Object, targetObject As Object, context As Object, options As QueryBuildingOptions) As String Implements IQueryScheme.BuildObjectQuery
        ' Building needs an IResourceContainer, while resolving also accepts a Project.
        If TypeOf dataSource Is IResourceContainer = False Then
            Throw New InvalidOperationException(String.Format("{0} cannot build query from data source of type {1}", Me.[GetType]().FullName, dataSource.[GetType]().FullName))
        End If

        Dim resourceUsage = TryCast(targetObject, ResourceUsageInfo)
        If resourceUsage Is Nothing Then
            Throw New InvalidOperationException(String.Format("{0} cannot build query for object of type {1}", Me.[GetType]().FullName, targetObject.[GetType]().FullName))
        End If

        Dim OutputBuilder As New StringBuilder()
        Dim Writer As New QueryWriter(OutputBuilder)

        Select Case options.RepresentationMode
            Case QueryRepresentation.Identifier
                ' In identifier represenation mode, this one is unique
                Dim resourceQueryElement As New QueryIdentifierInfo(String.Format("{0}, {1}:{2}", resourceUsage.[GetType]().FullName, resourceUsage.[GetType]().Assembly.GetName().Name, resourceUsage.Index), QueryRepresentation.Identifier)
                Writer.WriteElement(resourceQueryElement)

            Case QueryRepresentation.Name
                ' In name represenation mode, although this one is not unique,
                ' we have only one choice IF we want to be capable to get back the right object on resolve
                Dim resourceElementQuery As New QueryIdentifierInfo(resourceUsage.Name, QueryRepresentation.Name)
                Writer.WriteElement(resourceElementQuery)

            Case Else
                Throw New InvalidOperationException(String.Format("Unsuported QueryPathRepresenationMode of {0}", options.RepresentationMode.ToString()))
        End Select

        Return OutputBuilder.ToString()
    End Function

    ''' <summary>
    ''' Resolves a query into an object reference
    ''' </summary>
    ''' <param name="dataSource">The datasource used to resolve the query</param>
    ''' <param name="context">The context associated to the query or nothing</param>
    ''' <param name="query">The query to resolve</param>
    ''' <returns>The resolved object reference</returns>
    Public Function ResolveObjectFromQuery(dataSource As Object, context As Object, query As String) As Object Implements IQueryScheme.ResolveObjectFromQuery
        ' A Project is accepted as a data source through its ResourceManager.UsedResources.
        Dim resourceUserHolder = TryCast(dataSource, IResourceContainer)
        If resourceUserHolder Is Nothing Then
            Dim project = TryCast(dataSource, Project)
            If project IsNot Nothing Then
                resourceUserHolder = project.ResourceManager.UsedResources
            End If
        End If

        If resourceUserHolder Is Nothing Then
            Throw New InvalidOperationException(String.Format("{0} cannot resolve query from data source of type {1}", Me.[GetType]().FullName, dataSource.[GetType]().FullName))
        End If

        'Reads the first element from the query.
        Dim reader As New QueryReader(query)
        Dim elementQuery As IQueryElementInfo = reader.ReadElement()
        If elementQuery Is Nothing Then
            Throw New InvalidQueryException(String.Format("{0} cannot resolve resource from provided query form : {1}", Me.[GetType]().FullName, query))
        End If

        ' Resolution runs before the trailing-element check. A lookup failure therefore raises
        ' ObjectNotFoundException even when the query also has extra elements.
        Dim ResourceUsage = ResolveResourceFromQueryElement(resourceUserHolder, elementQuery)

        'Make sure there is no more element in the query.
        If reader.ReadElement() IsNot Nothing Then
            Throw New InvalidQueryException(String.Format("{0} cannot resolve resource from provided query form : {1}", Me.[GetType]().FullName, query))
        End If

        Return ResourceUsage
    End Function

    ''' <summary>
    ''' Resolves a path element to find a <see cref="ResourceUsageInfo"/>
    ''' </summary>
    ''' <param name="resourceContainer">The object where the search will start</param>
    ''' <param name="QueryElement">The query element to resolve</param>
    ''' <returns>The <see cref="ResourceUsageInfo"/> resolved or Nothing</returns>
    Private Function ResolveResourceFromQueryElement(resourceContainer As IResourceContainer, queryElement As IQueryElementInfo) As ResourceUsageInfo
        Dim ResourceUsage As ResourceUsageInfo

        Select Case queryElement.Name.RepresentationMode

            Case QueryRepresentation.Identifier
                'Reads the resource type and index.
                Dim resourceType As Type = Nothing
                Dim resourceIndex As Integer
                If Not TryScanResourceTypeAndIndex(queryElement.Name.Value, resourceType, resourceIndex) Then
                    Throw New InvalidQueryException(String.Format("{0} cannot resolve resource from provided query form : {1}", Me.[GetType]().FullName, queryElement.Name.Value))
                End If

                ResourceUsage = ResolveResourceFromTypeAndIndex(resourceContainer, resourceType, resourceIndex)

            Case QueryRepresentation.Name
                ResourceUsage = ResolveResourceFromName(resourceContainer, queryElement.Name.Value)

            Case Else
                Throw New InvalidOperationException(String.Format("Unsuported QueryRepresentation of {0}", queryElement.Name.RepresentationMode.ToString()))
        End Select

        Return ResourceUsage
    End Function

    Private Function ResolveResourceFromName(resourceContainer As IResourceContainer, resourceName As String) As ResourceUsageInfo
        ' Invariant, case-insensitive comparison; the first matching resource is returned.
        Dim returnedResourceUsage As ResourceUsageInfo = resourceContainer.Resources.FirstOrDefault(Function(r) String.Equals(r.Name, resourceName, StringComparison.InvariantCultureIgnoreCase))
        If returnedResourceUsage Is Nothing Then
            Throw New ObjectNotFoundException(String.Format("Failed to resolve resource '{0}'", resourceName))
        End If

        Return returnedResourceUsage
    End Function

    Private Function TryScanResourceTypeAndIndex(query As String, ByRef resourceType As Type, ByRef resourceIndex As Integer) As Boolean
        ' The lazy Type group stops at the last ":digits" before the end, with surrounding
        ' whitespace trimmed. The index allows digits only, so there is no sign.
        Dim Match As Match = Regex.Match(query, "^\s*(?<Type>.*?)\s*:\s*(?<Index>\d+)\s*$")
        If Not Match.Success Then
            Return False
        End If

        ' Type.GetType returns Nothing for an unknown type. That case raises
        ' ObjectNotFoundException, while bad syntax gives False and leads to
        ' InvalidQueryException.
        resourceType = Type.[GetType](Match.Groups("Type").Value)
        If resourceType Is Nothing Then
            Throw New ObjectNotFoundException(String.Format("Unknown resource type of {0}", Match.Groups("Type").Value))
        End If

        ' More digits than Integer can hold raise OverflowException here.
        resourceIndex = CInt(Match.Groups("Index").Value)
        Return True
    End Function

    Private Function ResolveResourceFromTypeAndIndex(resourceContainer As IResourceContainer, resourceType As Type, resourceIndex As Integer) As ResourceUsageInfo
        If resourceType Is Nothing Then Throw New ArgumentException("Unspecified resource type", "resourceType")

        ' Needs the exact runtime type; a subclass of resourceType with the same index does
        ' not match.
        Dim returnedResourceUsage As ResourceUsageInfo = resourceContainer.Resources.FirstOrDefault(Function(r) r.[GetType]() Is resourceType AndAlso r.Index = resourceIndex)
        If returnedResourceUsage Is Nothing Then
            Throw New ObjectNotFoundException(String.Format("Failed to resolve resource of type {0} and index {1}", resourceType.FullName, resourceIndex))
        End If

        Return returnedResourceUsage
    End Function

#End Region

End Class
