Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Network.Data

Namespace Configuration

  ''' <summary>
  ''' Class which manage all the application's resources. The resources used by the project are managed by the 
  ''' UsedResources member. The relationships between the used resources are registered in this class.
  ''' </summary>
  ''' <remarks></remarks>

  <Serializable()>
  Public Class ResourceManager
    Inherits SerializableObject

#Region "Custom Events"

    Public Event ResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
    Public Event ResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)
    Public Event ResourceIndexChanged(ByVal sender As Object, ByVal e As ResourceIndexChangeEventArgs)
    Public Event ResourceOwnershipChanged(ByVal sender As Object, ByVal e As ResourceOwnershipChangedEventArgs)
    Public Event RenumberResourcesStarted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RenumberResourcesFinished(ByVal sender As Object, ByVal e As ResourcesRenumberedEventArgs)

#End Region

#Region "Public Members / Properties / Custom Events"

    Public ReadOnly Property UsedResources() As ResourceUsageCollection
      Get
        Return m_UsedResources
      End Get
    End Property

    Public ReadOnly Property Project() As Project
      Get
        Return m_Project
      End Get
    End Property

    Public ReadOnly Property Relations() As ResourceRelationshipCollection
      Get
        Return m_Relations
      End Get
    End Property

    Public ReadOnly Property UnsupportedResources() As List(Of ResourceUsageInfo)
      Get
        Return m_UnsupportedResources
      End Get
    End Property

    Public ReadOnly Property Favorites As FavoriteManager
      Get
        ' The favorites field is not serialized as a field, so it is created on first use when
        ' absent.
        If m_Favorites Is Nothing Then
          m_Favorites = New FavoriteManager()
        End If

        Return m_Favorites
      End Get
    End Property

    ''' <summary>
    ''' Gets/Sets a value indicating whether the events should be raised or not. The default value is False.
    ''' </summary>
    Friend Property SuspendEvents As Boolean
      Get
        Return m_SuspendEvents
      End Get
      Set(ByVal value As Boolean)
        m_SuspendEvents = value
      End Set
    End Property


    ''' <summary>
    ''' Gets the current status of the resources renumbering process.
    ''' </summary>
    Public ReadOnly Property RenumberingResources As ResourceRenumberStatus
      Get
        Return m_RenumberingResources
      End Get
    End Property


    ''' <summary>
    ''' Gets the ResourceRenumberMonitor for this ResourceManager.
    ''' </summary>
    Public ReadOnly Property ResourceRenumberMonitor As ResourceRenumberMonitor
      Get
        Return m_ResourceRenumberMonitor
      End Get
    End Property


#End Region

#Region "Public Methods"

    Public Sub New(ByVal project As Project)
      ' Adds and removals in the collection are routed through this class, so relation cleanup and
      ' the manager's events follow them.
      m_UsedResources = New ResourceUsageCollection(Me)
      AddHandler m_UsedResources.ResourceAdded, AddressOf OnUsedResourcesResourceAdded
      AddHandler m_UsedResources.ResourceRemoved, AddressOf OnUsedResourcesResourceRemoved
      m_Project = project
      m_Relations = New ResourceRelationshipCollection()
      m_UnsupportedResources = New List(Of ResourceUsageInfo)()
    End Sub

    ''' <summary>
    ''' The NonSerialized collections are created here because deserialization does not restore
    ''' them. m_UsedResources and its handlers are set up in SetObjectData.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      m_Relations = New ResourceRelationshipCollection()
      m_UnsupportedResources = New List(Of ResourceUsageInfo)()
      ' The relations read as text are set up once the whole project is read.
      Dim deserializationContext = TryCast(context.Context, Braretix.Shared.Serialization.DeserializationStreamingContext)
      If deserializationContext IsNot Nothing Then deserializationContext.RegisterDeserializationProcessCompletedCallback(Sub(c) NotifyDeserializationProcessCompleted())
    End Sub

    ''' <summary>
    ''' Creates the next available resource of a type, for no resource user.
    ''' </summary>
    Public Function CreateNextResource(ByVal resourceType As System.Type) As ResourceUsageInfo
      Return CreateNextResource(resourceType, Nothing)
    End Function

    Public Function CreateNextResource(ByVal resourceType As System.Type, ByVal resourceUser As IResourceUser) As ResourceUsageInfo
      Return m_UsedResources.CreateNextResourceUsageInfo(resourceType, resourceUser, String.Empty, 0)
    End Function

    ''' <summary>
    ''' Automatically creates the next available resource for a given type and for a resource user.
    ''' </summary>
    ''' <param name="resourceType">Type of the resource.</param>
    ''' <param name="resourceUser">Resource user.</param>
    ''' <param name="tag">The tag of the new resource.</param>
    ''' <param name="includeInactive">A value indicating if the inactive resourecs should be taken into account.</param>
    ''' <returns>The newly created resource.</returns>
    ''' <remarks>No verification is done to know if an inactive resource should be reactivated. In the case you need reactivate inactive resources, use instead the overload including a ref parameter for the new user index.</remarks>
    Public Function CreateNextResource(ByVal resourceType As System.Type, ByVal resourceUser As IResourceUser, ByVal tag As String, ByVal includeInactive As Boolean) As ResourceUsageInfo
      Return m_UsedResources.CreateNextResourceUsageInfo(resourceType, resourceUser, tag, includeInactive, 0, 0, False)
    End Function

    ''' <summary>
    ''' Automatically creates the next available resource for a given type and for a resource user.
    ''' The new resource is automatically reactivated in case it was inactive and needed by the resource user.
    ''' </summary>
    ''' <param name="resourceType">Type of the resource.</param>
    ''' <param name="resourceUser">Resource user.</param>
    ''' <param name="tag">The tag of the new resource.</param>
    ''' <param name="includeInactive">A value indicating if the inactive resourecs should be taken into account.</param>
    ''' <param name="newIndexForUser">The new index for the resource.</param>
    ''' <returns>The newly created resource.</returns>
    Public Function CreateNextResource(ByVal resourceType As System.Type, ByVal resourceUser As IResourceUser, ByVal tag As String, ByVal includeInactive As Boolean, ByRef newIndexForUser As Integer) As ResourceUsageInfo
      Return m_UsedResources.CreateNextResourceUsageInfo(resourceType, resourceUser, tag, includeInactive, newIndexForUser, 0, False)
    End Function


    ''' <summary>
    ''' Automatically creates the next available resource for a given type and for a resource user.
    ''' </summary>
    ''' <param name="resourceType">Type of the resource.</param>
    ''' <param name="resourceUser">Resource user.</param>
    ''' <param name="tag">The tag of the new resource.</param>
    ''' <param name="includeInactive">A value indicating if the inactive resources should be taken into account.</param>
    ''' <param name="newIndexForUser">The index for the user.</param>
    ''' <param name="startIndex">The first resource index in the search.</param>
    ''' <returns>The newly created resource.</returns>
    Public Function CreateNextResource(ByVal resourceType As System.Type, ByVal resourceUser As IResourceUser, ByVal tag As String, ByVal includeInactive As Boolean, ByRef newIndexForUser As Integer, ByVal startIndex As Integer) As ResourceUsageInfo

      Return m_UsedResources.CreateNextResourceUsageInfo(resourceType, resourceUser, tag, includeInactive, newIndexForUser, startIndex, False)

    End Function

    ''' <summary>
    ''' Automatically creates the next available resource for a given type and for a resource user.
    ''' </summary>
    ''' <param name="resourceType">Type of the resource.</param>
    ''' <param name="resourceUser">Resource user.</param>
    ''' <param name="tag">The tag of the new resource.</param>
    ''' <param name="includeInactive">A value indicating if the inactive resources should be taken into account.</param>
    ''' <param name="newIndexForUser">The index for the user.</param>
    ''' <param name="startIndex">The first resource index in the search.</param>
    ''' <param name="includeConfigured">The indexes that are already in use are not included but the resource could still be seen as free.</param>
    ''' <returns>The newly created resource.</returns>
    Public Function CreateNextResource(ByVal resourceType As System.Type, ByVal resourceUser As IResourceUser, ByVal tag As String, ByVal includeInactive As Boolean, ByRef newIndexForUser As Integer, ByVal startIndex As Integer, ByVal includeConfigured As Boolean) As ResourceUsageInfo

      Return m_UsedResources.CreateNextResourceUsageInfo(resourceType, resourceUser, tag, includeInactive, newIndexForUser, startIndex, includeConfigured)

    End Function

    Public Function CreateInactiveResource(ByVal resourceType As System.Type, ByVal index As Integer) As ResourceUsageInfo

      ' The surrogate is resolved first, so support, minimum index and mode are read for the type
      ' the platform actually uses.
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, resourceType)
      If Not m_Project.DevicePlatform.IsResourceSupported(resourceType) Then
        Return Nothing
      End If

      Dim minIndex As Integer = Project.DevicePlatform.GetResourceMinimumIndex(resourceType)
      ' An index below the platform minimum is raised to that minimum, for example -1 becomes 0
      ' when the minimum is 0.
      If index < minIndex Then
        index = minIndex
      End If

      Dim info As ResourceUsageInfo = GetResourceInfo(resourceType, index, True)
      ' An existing resource at that index, active or inactive, is returned unchanged.
      If info IsNot Nothing Then
        Return info
      End If

      ' Types whose mode lacks InactiveAllowed cannot have inactive resources, so this throws
      ' ArgumentException. An unsupported type returns Nothing instead.
      If (m_Project.DevicePlatform.GetResourceMode(resourceType) And ResourceMode.InactiveAllowed) <> ResourceMode.InactiveAllowed Then Throw New ArgumentException(String.Format(My.Resources.Model_Strings.ResourceManager_CreateInactiveResource_InactiveResources, resourceType.ToString()))

      info = m_UsedResources.CreateResourceUsageInfo(resourceType, index, Nothing, String.Empty)
      info.Active = False
      Return info

    End Function

    Public Overloads Function GetFirstResourceIndex(ByVal resourceType As System.Type) As Integer

      Return m_UsedResources.GetFirstResourceIndex(resourceType, False, 0, False)

    End Function

    Public Overloads Function GetFirstResourceIndex(ByVal resourceType As System.Type, ByVal includeInactive As Boolean) As Integer

      Return m_UsedResources.GetFirstResourceIndex(resourceType, includeInactive, 0, False)

    End Function


    ''' <summary>
    ''' Gets the next resource index for a given type, at or after a given index.
    ''' </summary>
    ''' <param name="resourceType">The type of the resources.</param>
    ''' <param name="includeInactive">Indicates whether inactive resources are taken into account or not.</param>
    ''' <param name="startIndex">Search of the next resource will start at the specified value.</param>
    ''' <returns>The first free index for the specified type after the start value.</returns>
    Public Overloads Function GetFirstResourceIndex(ByVal resourceType As System.Type, ByVal includeInactive As Boolean, ByVal startIndex As Integer) As Integer

      Return m_UsedResources.GetFirstResourceIndex(resourceType, includeInactive, startIndex, False)

    End Function

    '''<summary>
    ''' Gets the next resource index for a given type, at or after a given index.
    ''' </summary>
    ''' <param name="resourceType">The type of the resources.</param>
    ''' <param name="includeInactive">Indicates whether inactive resources are taken into account or not.</param>
    ''' <param name="startIndex">Search of the next resource will start at the specified value.</param>
    ''' <param name="includeConfigured">The indexes that are already in use are not included but the resource could still be seen as free.</param>
    ''' <returns>The first free index for the specified type after the start value.</returns>
    Public Overloads Function GetFirstResourceIndex(ByVal resourceType As System.Type, ByVal includeInactive As Boolean, ByVal startIndex As Integer, ByVal includeConfigured As Boolean) As Integer
      Return m_UsedResources.GetFirstResourceIndex(resourceType, includeInactive, startIndex, includeConfigured)
    End Function

    ''' <summary>
    ''' Changes a resource index in a user friendly way.
    ''' </summary>
    ''' <param name="resource">The resource for which change of index is requested.</param>
    ''' <param name="newIndex">The new index of the resource.</param>
    ''' <remarks>The new index needs to be available.</remarks>
    Public Sub ChangeResourceIndex(ByVal resource As ResourceUsageInfo, ByVal newIndex As Integer)

      ChangeResourceIndex(resource, newIndex, True)

    End Sub

    ''' <summary>
    ''' Changes a resource index in a user friendly way.
    ''' </summary>
    ''' <param name="resource">The resource for which change of index is requested.</param>
    ''' <param name="newIndex">The new index of the resource.</param>
    ''' <param name="verifyIfAlreadyExists">Indicate is the new index is checked to find if is already used.</param>
    Public Sub ChangeResourceIndex(ByVal resource As ResourceUsageInfo, ByVal newIndex As Integer, ByVal verifyIfAlreadyExists As Boolean)

      ' The lookup includes inactive resources, so an inactive resource at newIndex also blocks
      ' the change. Re-applying a resource's own index is allowed.
      Dim existingResource As ResourceUsageInfo = GetResourceInfo(resource.GetType(), newIndex)
      If verifyIfAlreadyExists AndAlso existingResource IsNot Nothing AndAlso existingResource IsNot resource Then
        Throw New ArgumentException(My.Resources.Model_Strings.ResourceManager_ChangeResourceIndex_IndexAlreadyUsed)
      End If
      Dim previousIndex As Integer = resource.Index
      ' The change is reported as a removal, an index change, then an addition, so listeners drop
      ' the entry under the old index and re-add it under the new one. This calls
      ' OnResourceRemoved directly rather than the collection handler, so relations and favorites
      ' are kept.
      OnResourceRemoved(New ResourceEventArgs(resource, ResourceEventContext.ResourceIndex))

      resource.ChangeIndex(newIndex)
      If Not SuspendEvents Then
        RaiseEvent ResourceIndexChanged(Me, New ResourceIndexChangeEventArgs(resource, previousIndex, newIndex))
      End If

      OnResourceAdded(New ResourceEventArgs(resource, ResourceEventContext.ResourceIndex))

    End Sub

    ''' <summary>
    ''' Test if a resource index is used.
    ''' </summary>
    ''' <param name="resourceType">Type of the resource.</param>
    ''' <param name="index">Index to test.</param>
    ''' <returns>True if the specified index is used for the resource of the type specified.</returns>
    Public Function IsResourceIndexUsed(ByVal resourceType As System.Type, ByVal index As Integer) As Boolean
      Return m_UsedResources.IsResourceIndexUsed(resourceType, index)
    End Function

    ''' <summary>
    ''' Test if a resource index is used.
    ''' </summary>
    ''' <param name="resourceType">Type of the resource.</param>
    ''' <param name="index">Index to test.</param>
    ''' <param name="includeInactive">A value indicating if the inactive resource must be included in the test.</param>
    ''' <returns>True if the specified index is used for the resource of the type specified.</returns>
    Public Function IsResourceIndexUsed(ByVal resourceType As System.Type, ByVal index As Integer, ByVal includeInactive As Boolean) As Boolean
      Return m_UsedResources.IsResourceIndexUsed(resourceType, index, includeInactive)
    End Function

    Public Function AcquireResourceIndex(ByVal resourceType As System.Type, ByVal index As Integer, ByVal resourceUser As IResourceUser) As Boolean
      ' Without a platform there are no modes or ranges to apply, so the resource is created
      ' directly.
      If m_Project.DevicePlatform Is Nothing Then
        Return m_UsedResources.CreateResourceUsageInfo(resourceType, index, resourceUser, String.Empty) IsNot Nothing
      End If

      ' Support is checked on the type as passed; the surrogate is resolved only afterwards.
      If Not m_Project.DevicePlatform.IsResourceSupported(resourceType) Then
        Return False
      End If

      resourceType = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, resourceType)
      Dim mode As ResourceMode = m_Project.DevicePlatform.GetResourceMode(resourceType)
      Dim resourceIndex As Integer = index
      Dim resourceMinIndex As Integer = m_Project.DevicePlatform.GetResourceMinimumIndex(resourceType)

      ' A SingleIndex resource can be acquired only at the platform minimum index.
      If index <> resourceMinIndex AndAlso (mode And ResourceMode.SingleIndex) = ResourceMode.SingleIndex Then
        Return False
      End If

      ' Both modes collapse the request onto the minimum index. The user entry below still records
      ' the index the caller asked for.
      If (mode And ResourceMode.SingleResource) = ResourceMode.SingleResource OrElse (mode And ResourceMode.SingleIndex) = ResourceMode.SingleIndex Then
        resourceIndex = resourceMinIndex
      End If

      Dim platformDefinedIndexes As Boolean = (mode And ResourceMode.PlatformDefinedIndexes) = ResourceMode.PlatformDefinedIndexes
      Dim resourceInfo As ResourceUsageInfo = m_UsedResources.GetResourceInfo(resourceType, resourceIndex, True)

      If Not platformDefinedIndexes AndAlso resourceInfo Is Nothing Then
        Return m_UsedResources.CreateResourceUsageInfo(resourceType, resourceIndex, resourceUser, String.Empty) IsNot Nothing
      End If

      ' With platform-defined indexes, only resources that already exist can be acquired. Nothing
      ' new is created.
      If platformDefinedIndexes AndAlso resourceInfo Is Nothing Then
        Return False
      End If

      ' The exclusivity check is skipped for an inactive resource whose mode allows inactive
      ' resources, so such a resource can be taken over.
      If (mode And ResourceMode.InactiveAllowed) = 0 OrElse resourceInfo.Active Then
        If (mode And ResourceMode.SharingAllowed) = 0 Then
          If resourceInfo.ResourceUsers.Count > 0 AndAlso Not resourceInfo.ResourceUsers.Contains(resourceUser) Then
            Return False
          End If
        End If
      End If

      ' A user that already holds the resource gets True without a second entry. Adding a user
      ' reactivates an inactive resource.
      If resourceUser IsNot Nothing AndAlso Not resourceInfo.ResourceUsers.Contains(resourceUser) Then
        resourceInfo.ResourceUsers.Add(New ResourceUserInfo(resourceUser, index))
        If Not resourceInfo.Active Then
          resourceInfo.Active = True
        End If
      End If

      Return True
    End Function

    Public Function ReaquireFirstResourceIndex(ByVal resourceType As System.Type, ByRef currentUserIndex As Integer, ByVal currentResourceIndex As Integer, ByVal resourceUser As IResourceUser) As ResourceUsageInfo

      resourceType = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, resourceType)

      ' The resource is read before the release, because releasing can take it out of the
      ' collection.
      Dim currentResource As ResourceUsageInfo = GetResourceInfo(resourceType, currentResourceIndex)

      ReleaseResourceIndex(resourceType, currentResourceIndex, resourceUser)

      Dim minIndex As Integer = m_Project.DevicePlatform.GetResourceMinimumIndex(resourceType)

      Dim index As Integer
      ' A SingleResource type always goes back to its minimum index. Other types go to the first
      ' free index.
      If (Project.DevicePlatform.GetResourceMode(resourceType) And ResourceMode.SingleResource) = ResourceMode.SingleResource Then
        index = minIndex
      Else
        index = GetFirstResourceIndex(resourceType)
      End If
      Dim info As ResourceUsageInfo = GetResourceInfo(resourceType, index)
      If info Is Nothing Then
        ' If no resource exists at the new index, the released resource object is moved there and
        ' re-added rather than a new one being created.
        currentResource.ChangeIndex(index)
        AddResourceInfo(currentResource)
        info = currentResource
      End If
      index = info.ResourceUsers.GetFirstResourceIndex()

      If resourceUser IsNot Nothing Then
        info.ResourceUsers.Add(New ResourceUserInfo(resourceUser, index))
      End If

      If resourceUser IsNot Nothing AndAlso Not info.Active Then
        info.Active = True
      End If

      currentUserIndex = index

      Return info

    End Function

    Public Sub ReleaseResourceIndex(ByVal resourceType As System.Type, ByVal index As Integer, ByVal resourceUser As IResourceUser)

      m_UsedResources.ReleaseResource(resourceType, index, resourceUser)

    End Sub

    Public Sub ReleaseAllResources(ByVal resourceUser As IResourceUser)

      ' Nothing is released while the project is being deserialized.
      If Project.InDeserializationProcess Then
        Return
      End If

      ' The loop runs backward because releasing can remove the resource from the collection.
      For index As Integer = m_UsedResources.Count - 1 To 0 Step -1
        Dim resource As ResourceUsageInfo = m_UsedResources(index)
        If Not resource.ResourceUsers.Contains(resourceUser) Then
          Continue For
        End If
        m_UsedResources.ReleaseResource(resource.GetType(), resource.Index, resourceUser)
        ' A resource that became inactive after the release loses its favorites.
        If Not resource.Active Then
          Favorites.RemoveAllTheFavorites(resource)
        End If
      Next

    End Sub

    Public Function GetResourceInfo(ByVal resourceType As System.Type, ByVal index As Integer) As ResourceUsageInfo
      Return UsedResources.GetResourceInfo(resourceType, index, True)
    End Function

    Public Function GetResourceInfo(ByVal resourceType As System.Type, ByVal index As Integer, ByVal includeInactive As Boolean) As ResourceUsageInfo
      Return UsedResources.GetResourceInfo(resourceType, index, includeInactive)
    End Function

    Public Overloads Function GetResources(Of T)() As List(Of T)
      Return Me.GetResources(Of T)(False)
    End Function

    ''' <summary>
    ''' Gets the resources verifying the criteria/query.
    ''' </summary>
    ''' <typeparam name="T">Type of component</typeparam>
    ''' <param name="includeInactiveResources">Indicates if the inactive resources are included.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetResources(Of T)(ByVal includeInactiveResources As Boolean) As List(Of T)

      Dim type As System.Type = GetType(T)
      ' The surrogate is resolved so that asking for a base type also finds the platform's
      ' substitute type.
      type = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, type)

      Dim outputList As New List(Of T)()
      For Each info As ResourceUsageInfo In UsedResources
        If type.IsAssignableFrom(info.GetType()) Then
          If info.Active OrElse includeInactiveResources Then
            outputList.Add(CType(CObj(info), T))
          End If
        End If
      Next

      ' List.Sort is not stable, so resources with equal indexes come back in no guaranteed order.
      outputList.Sort(Function(resource1, resource2) OnSortResourcesByIndex(resource1, resource2))
      Return outputList

    End Function

    ''' <summary>
    ''' Gets the resources for a given type
    ''' </summary>
    ''' <param name="resourceType">Type of resource.</param>
    ''' <returns>List of resource usage info for the resources found.</returns>
    Public Overloads Function GetResources(ByVal resourceType As System.Type) As List(Of ResourceUsageInfo)

      Return GetResources(resourceType, False)

    End Function

    ''' <summary>
    ''' Gets the resources for a given type.
    ''' </summary>
    ''' <param name="resourceType">Type of the resource</param>
    ''' <param name="includeInactiveResources">True for including inactive resources</param>
    ''' <returns>List of resource usage info for the resources found.</returns>
    Public Overloads Function GetResources(ByVal resourceType As System.Type, ByVal includeInactiveResources As Boolean) As List(Of ResourceUsageInfo)

      resourceType = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, resourceType)

      Dim outputList As New List(Of ResourceUsageInfo)()

      For Each info As ResourceUsageInfo In UsedResources
        If resourceType.IsAssignableFrom(info.GetType()) Then
          If info.Active OrElse includeInactiveResources Then
            outputList.Add(info)
          End If
        End If
      Next

      outputList.Sort(AddressOf OnSortResourcesByIndex)
      Return outputList

    End Function

    Public Overloads Function GetResources(ByVal resourceType As System.Type, ByVal includeInactiveResources As Boolean, ByVal searchInUnsupportedResources As Boolean) As List(Of ResourceUsageInfo)

      ' Used resources are matched by the resolved type, while unsupported resources are matched
      ' by the type as passed.
      Dim type As System.Type = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, resourceType)
      Dim outputList As New List(Of ResourceUsageInfo)()

      For Each info As ResourceUsageInfo In UsedResources
        If type.IsAssignableFrom(info.GetType()) Then
          If info.Active OrElse includeInactiveResources Then
            outputList.Add(info)
          End If
        End If
      Next

      If searchInUnsupportedResources Then
        For Each info As ResourceUsageInfo In UnsupportedResources
          If resourceType.IsAssignableFrom(info.GetType()) Then
            outputList.Add(info)
          End If
        Next
      End If

      outputList.Sort(AddressOf OnSortResourcesByIndex)
      Return outputList

    End Function

    ''' <summary>
    ''' Gets the resources verifying the criteria/query.
    ''' </summary>
    ''' <param name="predicate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetResources(ByVal predicate As Func(Of ResourceUsageInfo, Boolean)) As List(Of ResourceUsageInfo)
      Return Me.GetResources(predicate, False)
    End Function

    ''' <summary>
    ''' Gets the resources verifying the criteria/query.
    ''' </summary>
    ''' <param name="predicate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetResources(ByVal predicate As Func(Of ResourceUsageInfo, Boolean), ByVal includeInactiveResources As Boolean) As List(Of ResourceUsageInfo)
      Dim outputList As New List(Of ResourceUsageInfo)()

      For Each info As ResourceUsageInfo In Me.GetResources(Of ResourceUsageInfo)(includeInactiveResources)
        ' A null predicate keeps every resource.
        If (predicate Is Nothing) OrElse (predicate(info)) Then
          outputList.Add(info)
        End If
      Next

      Return outputList

    End Function

    Private Function OnSortResourcesByIndex(ByVal resource1 As Object, ByVal resource2 As Object) As Integer

      Dim index1 As Integer = DirectCast(resource1, ResourceUsageInfo).Index
      Dim index2 As Integer = DirectCast(resource2, ResourceUsageInfo).Index

      If index1 < index2 Then
        Return -1
      ElseIf index1 > index2 Then
        Return 1
      Else
        Return 0
      End If

    End Function

    Public Function HasResourceAvailable(ByVal resourceType As System.Type) As Integer
      Return GetAvailableResourceIndexes(resourceType).Count > 0
    End Function

    Public Function GetAvailableResourceIndexes(ByVal resourceType As System.Type) As List(Of Integer)
      Return Project.DevicePlatform.GetAvailableResourceIndexes(Project, resourceType)
    End Function

    Public Function GetNextAvailableUnusedResourceIndex(ByVal resourceType As System.Type) As Integer
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, resourceType)

      Dim indexes As List(Of Integer) = GetAvailableResourceIndexes(resourceType)
      For Each index As Integer In indexes
        Dim info As ResourceUsageInfo = GetResourceInfo(resourceType, index)
        If info.ResourceUsers.Count = 0 Then
          Return info.Index
        End If
      Next
      ' -1 means every available index already has users.
      Return -1
    End Function

    Public Function MaxNumberOfResourcesReached(ByVal resourceType As System.Type) As Boolean
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_Project.DevicePlatform, resourceType)
      ' Inactive resources count toward the platform maximum.
      Dim numberOfResources As Integer = GetResources(resourceType, True).Count
      Dim maxNumberOfResources As Integer = Project.DevicePlatform.GetMaximumNumberOfResource(resourceType)
      Return numberOfResources >= maxNumberOfResources
    End Function

    ''' <summary>
    ''' Adds a resource info.
    ''' </summary>
    ''' <param name="info">Resource usage info to add.</param>
    Public Sub AddResourceInfo(ByVal info As ResourceUsageInfo)

      AddResourceInfo(info, False)

    End Sub

    Public Sub AddResourceInfo(ByVal info As ResourceUsageInfo, ByVal reaquireResourceIndexes As Boolean)

      If reaquireResourceIndexes Then
        ' The info is moved to the first free index before it is added.
        info.ChangeIndex(GetFirstResourceIndex(info.GetType(), False))
        m_UsedResources.Add(info)
      Else
        ' A resource already at the same type and index is replaced by the new info. The new info
        ' takes over its users, and Active is recomputed from the merged user count.
        Dim existingResource As ResourceUsageInfo = GetResourceInfo(info.GetType(), info.Index, True)
        If existingResource IsNot Nothing Then
          info.ResourceUsers.AddRange(existingResource.ResourceUsers)
          info.Active = (info.ResourceUsers.Count > 0)
          m_UsedResources.Remove(existingResource)
        End If
        m_UsedResources.Add(info)
      End If

    End Sub

#End Region

#Region "Private Methods"

    Protected Sub OnResourceAdded(ByVal e As ResourceEventArgs)
      If Not SuspendEvents Then
        RaiseEvent ResourceAdded(Me, e)
      End If
    End Sub

    Protected Sub OnResourceRemoved(ByVal e As ResourceEventArgs)
      ' While unsupported resources are being moved aside, every removed resource is collected
      ' once into UnsupportedResources instead of being lost.
      If m_AddRemovedResourcesToUnsupported AndAlso Not UnsupportedResources.Contains(e.Resource) Then
        UnsupportedResources.Add(e.Resource)
      End If

      If Not SuspendEvents Then
        RaiseEvent ResourceRemoved(Me, e)
      End If
    End Sub

    Private Sub OnUsedResourcesResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
      OnResourceAdded(e)
    End Sub

    Private Sub OnUsedResourcesResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)

      Dim relations As List(Of ResourceRelationship) = GetAllRelations(e.Resource)
      ' The relations are read before RemoveRelations below, so ownership can still be followed
      ' while it is cascaded.
      For Each relation As ResourceRelationship In relations
        'The relations are removed below; owned resources need to be deleted or reset.
        If (relation.FromResource Is e.Resource) AndAlso relation.IsOwnershipRelation() Then

          ' An owned resource of a Dynamic type is deleted together with its owner. Any other
          ' owned resource stays but remains active only while it still has users.
          If (m_Project.DevicePlatform.GetResourceMode((relation.ToResource.GetType())) And ResourceMode.Dynamic) = ResourceMode.Dynamic Then
            RemoveResourceFavorites(relation.ToResource)
            relation.ToResource.Delete()
          Else

            relation.ToResource.Active = (relation.ToResource.ResourceUsers.Count > 0)
            If Not relation.ToResource.Active Then
              RemoveResourceFavorites(relation.ToResource)
            End If

          End If

        ElseIf (relation.ToResource Is e.Resource) AndAlso relation.Type = ResourceRelationshipType.MutualOwnership Then

          If (m_Project.DevicePlatform.GetResourceMode(relation.FromResource.GetType()) And ResourceMode.Dynamic) = ResourceMode.Dynamic Then
            RemoveResourceFavorites(relation.FromResource)
            relation.FromResource.Delete()
          Else
            relation.FromResource.Active = (relation.FromResource.ResourceUsers.Count > 0)
            If Not relation.FromResource.Active Then
              RemoveResourceFavorites(relation.FromResource)
            End If
          End If

        End If
      Next

      m_Relations.RemoveRelations(e.Resource)
      RemoveResourceFavorites(e.Resource)


      ' Remove Data Binding
      ' When a resource is removed, the property binding associated must be disposed.
      Dim component = TryCast(e.Resource, IObjectPropertyContainer)
      If component IsNot Nothing Then
        ' Object to Component
        ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(component, True)

        ' Object to ViewModel
        Dim viewModel As Braretix.Gpl.Model.Configuration.Common.ViewModel.ComponentViewModel = Nothing
        If Me.Project.ViewModelManager.ViewModels.TryGetValue(e.Resource, viewModel) Then
          ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(viewModel, True)
          viewModel.Dispose()
        End If
      End If


      ' The event is raised last, so listeners see the resource with its relations, favorites and
      ' bindings already gone.
      OnResourceRemoved(e)

    End Sub

    Public Sub ChangeDevicePlatform(ByVal newPlatform As Platform)

      Dim resources As New List(Of ResourceUsageInfo)()
      ' The loop runs over a copy so the collection can change while each resource is converted.
      resources.AddRange(UsedResources)

      For Each info As ResourceUsageInfo In resources
        info.ChangeDevicePlatform(newPlatform)
      Next

    End Sub

    Friend Sub NotifyMeasurementSystemChanged(ByVal newSystem As MeasurementSystem)
      For Each info As ResourceUsageInfo In UsedResources
        info.NotifyMeasurementSystemChanged(newSystem)
      Next
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)

      ' Relations are not serialized as objects. Each one is written as text under REL0..REL{n-1},
      ' with REL_COUNT holding n.
      info.AddValue("REL_COUNT", m_Relations.Count)
      For index As Integer = 0 To m_Relations.Count - 1
        info.AddValue("REL" & index.ToString(), m_Relations(index).GetTextToSerialize())
      Next

      ' Favorites are written explicitly because the field is marked NonSerialized.
      info.AddValue("Favorites", m_Favorites)
    End Sub

    Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
      MyBase.SetObjectData(info)

      If m_UsedResources Is Nothing Then
        m_UsedResources = New ResourceUsageCollection(Me)
      End If
      ' Event handlers are not serialized, so they are attached again on every deserialization.
      AddHandler m_UsedResources.ResourceAdded, AddressOf OnUsedResourcesResourceAdded
      AddHandler m_UsedResources.ResourceRemoved, AddressOf OnUsedResourcesResourceRemoved

      Dim count As Integer = Nothing
      ' Without REL_COUNT no relation text is kept and no relations are rebuilt.
      If SerializationTools.TryGetElementInSerializationInfo(info, "REL_COUNT", count) Then
        ' Relations are kept as text until NotifyDeserializationProcessCompleted, which resolves
        ' them against the restored resources.
        m_TemporaryRelationsText = New List(Of String)()

        For i As Integer = 0 To count - 1
          m_TemporaryRelationsText.Add(info.GetString("REL" & i.ToString()))
        Next
      End If

      ' If Favorites is absent, the field stays Nothing and the Favorites property creates an
      ' empty manager.
      SerializationTools.TryGetElementInSerializationInfo(info, "Favorites", m_Favorites)

    End Sub

    ''' <summary>
    ''' Must be called when after the deserialization process of the project.
    ''' Need to cleanup some resources.
    ''' </summary>
    Public Sub NotifyDeserializationProcessCompleted()

      ' Remove the duplicated resources
      UsedResources.RemoveDuplicates()

      ' Duplicates are removed first, so relations resolve against the instances that remain in
      ' the collection.
      SetupDeserializedRelations()

    End Sub

    Private Sub SetupDeserializedRelations()

      ' Creates relations from text
      If m_TemporaryRelationsText IsNot Nothing Then
        For Each itemText As String In m_TemporaryRelationsText
          Dim relation As ResourceRelationship = ResourceRelationship.FromSerializedText(itemText, m_UsedResources)
          ' Relations whose endpoints no longer resolve to a used resource are dropped without an
          ' error.
          If relation IsNot Nothing AndAlso relation.FromResource IsNot Nothing AndAlso relation.ToResource IsNot Nothing Then
            m_Relations.Add(relation)
          End If
        Next
      End If

      ' Setup sub-relations
      For Each resource As ResourceUsageInfo In UsedResources
        resource.SetupDeserializedSubResourceRelations()
      Next

    End Sub

    Friend Sub NotifyResourceActiveChanged(ByVal resource As ResourceUsageInfo)
      ' A change of Active is reported as an addition or removal with the ResourceActive context,
      ' and only for resources still in the collection. The relation cascade does not run for it.
      If UsedResources.Contains(resource) Then
        If resource.Active Then
          OnResourceAdded(New ResourceEventArgs(resource, ResourceEventContext.ResourceActive))
        Else
          OnResourceRemoved(New ResourceEventArgs(resource, ResourceEventContext.ResourceActive))
        End If
      End If
    End Sub

    Public Function InsertRelationBefore(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo, ByVal type As ResourceRelationshipType, ByVal relationToInsertBefore As ResourceRelationship) As ResourceRelationship

      If fromResource Is Nothing Then
        Throw New ArgumentNullException("fromResource is null!")
      End If

      If toResource Is Nothing Then
        Throw New ArgumentNullException("toResource is null!")
      End If

      If relationToInsertBefore Is Nothing Then
        Throw New ArgumentNullException("relationToInsertBefore is null!")
      End If

      ' The anchor relation must already be in the collection, and the new relation is placed just
      ' ahead of it.
      Dim relationPosition As Integer = m_Relations.IndexOf(relationToInsertBefore)
      If (relationPosition < 0) Then
        Throw New ArgumentException("relationToInsertBefore not found!")
      End If

      ' Nothing is returned when either resource is not in UsedResources.
      If Not (UsedResources.Contains(fromResource) AndAlso UsedResources.Contains(toResource)) Then
        Return Nothing
      End If

      Dim relation As ResourceRelationship = m_Relations.GetRelation(fromResource, toResource)

      ' An existing relation between the pair is returned as is, whatever its type.
      If (Not relation Is Nothing) Then
        Return relation
      End If

      If (m_Relations.IsRelationAllowed(fromResource, toResource, type) = False) Then
        Throw New RelationshipException(String.Format("Impossible to create a relation between the resource {0} and {1}.", String.Concat(fromResource.[GetType]().[Name], ":", fromResource.Index), String.Concat(toResource.[GetType]().[Name], ":", toResource.Index)))
      End If

      relation = New ResourceRelationship(fromResource, toResource, type)
      ' An owned resource takes on its owner's Active state as soon as the relation is created.
      If (relation.IsOwnershipRelation()) Then
        relation.ToResource.Active = fromResource.Active
      End If
      m_Relations.Insert(relationPosition, relation)

      Return relation

    End Function

    Public Function AddRelation(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo, ByVal type As ResourceRelationshipType) As ResourceRelationship

      If fromResource Is Nothing Then
        Throw New ArgumentNullException("fromResource is null!")
      End If

      If toResource Is Nothing Then
        Throw New ArgumentNullException("toResource is null!")
      End If

      If Not (UsedResources.Contains(fromResource) AndAlso UsedResources.Contains(toResource)) Then
        Return Nothing
      End If
      Dim relation As ResourceRelationship = m_Relations.GetRelation(fromResource, toResource)

      If (Not relation Is Nothing) Then
        Return relation
      End If

      If (m_Relations.IsRelationAllowed(fromResource, toResource, type) = False) Then
        Throw New RelationshipException(String.Format("Impossible to create a relation between the resource {0} and {1}.", String.Concat(fromResource.[GetType]().[Name], ":", fromResource.Index), String.Concat(toResource.[GetType]().[Name], ":", toResource.Index)))
      End If

      relation = New ResourceRelationship(fromResource, toResource, type)
      If (relation.IsOwnershipRelation()) Then
        relation.ToResource.Active = fromResource.Active
      End If
      m_Relations.Add(relation)

      Return relation

    End Function

    Public Sub RemoveRelation(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo)

      m_Relations.RemoveRelation(fromResource, toResource)

    End Sub

    Public Function GetAllRelations(ByVal resource As ResourceUsageInfo) As List(Of ResourceRelationship)

      Return m_Relations.GetAllRelations(resource)

    End Function

    Public Function GetRelationsAsSource(ByVal fromResource As ResourceUsageInfo) As List(Of ResourceRelationship)

      Return m_Relations.GetRelationsAsSource(fromResource)

    End Function

    Public Function GetRelationsAsSource(ByVal fromResource As ResourceUsageInfo, ByVal toResourceType As System.Type) As List(Of ResourceRelationship)

      Return m_Relations.GetRelationsAsSource(fromResource, toResourceType)

    End Function

    Public Function GetRelationsAsTarget(ByVal toResource As ResourceUsageInfo) As List(Of ResourceRelationship)

      Return m_Relations.GetRelationsAsTarget(toResource)

    End Function

    Public Function GetRelationsAsTarget(ByVal toResource As ResourceUsageInfo, ByVal fromResourceType As System.Type) As List(Of ResourceRelationship)

      Return m_Relations.GetRelationsAsTarget(toResource, fromResourceType)

    End Function

    Public Function GetRelation(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo) As ResourceRelationship

      Return m_Relations.GetRelation(fromResource, toResource)

    End Function

    Public Function RelationExists(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo) As Boolean

      Return (GetRelation(fromResource, toResource) IsNot Nothing)

    End Function

    Public Sub RemoveUnsupportedResources(ByVal supportedPlatform As Platform, ByVal removeOutOfRangeResources As Boolean)

      Dim resourcesToRemove As New List(Of ResourceUsageInfo)()
      For Each info As ResourceUsageInfo In m_UsedResources
        ' The mode comes from the current project platform, while support and index range come
        ' from supportedPlatform.
        Dim mode As ResourceMode = m_Project.DevicePlatform.GetResourceMode(info.GetType())
        Dim minIndex As Integer = supportedPlatform.GetResourceMinimumIndex(info.GetType())
        Dim maxIndex As Integer = supportedPlatform.GetResourceMaximumIndex(info.GetType())

        ' A resource is removed when supportedPlatform does not support its type; or, when
        ' requested, when it is unused and outside supportedPlatform's range; or when it has no
        ' users, is the target of no relation, and its mode does not allow inactive resources.
        If Not supportedPlatform.IsResourceSupported(info.GetType()) Then
          resourcesToRemove.Add(info)
        ElseIf removeOutOfRangeResources AndAlso info.ResourceUsers.Count = 0 AndAlso (info.Index < minIndex OrElse info.Index > maxIndex) Then
          resourcesToRemove.Add(info)
        ElseIf info.ResourceUsers.Count = 0 AndAlso info.GetRelationsAsTarget().Count = 0 AndAlso (mode And ResourceMode.InactiveAllowed) = 0 Then
          resourcesToRemove.Add(info)
        End If
      Next

      ' Resources are collected first and removed afterwards, so the collection is never changed
      ' while it is enumerated. Events are suspended, and the removed resources and their
      ' favorites are moved aside rather than discarded.
      SuspendEvents = True
      m_AddRemovedResourcesToUnsupported = True
      Try

        For Each info As ResourceUsageInfo In resourcesToRemove
          m_UsedResources.Remove(info)
        Next
      Catch ex As Exception
        ' Failures are logged and not rethrown. The resources removed before the failure stay
        ' removed.
        ErrorManager.LogError(ex)
      Finally
        ' Both flags are reset in every case, so later removals behave normally again.
        m_AddRemovedResourcesToUnsupported = False
        SuspendEvents = False
      End Try

    End Sub

    Public Shared Function GetResourceDisplayName(ByVal resourceType As Type) As String

      ' DisplayName takes precedence over Description, and inherited attributes are considered.
      ' Without either, the type name is used.
      If _ResourceTypeAttributesCache.IsDefined(resourceType, GetType(DisplayNameAttribute), True) Then
        Return DirectCast(_ResourceTypeAttributesCache.GetCustomAttributes(resourceType, GetType(DisplayNameAttribute), True)(0), DisplayNameAttribute).DisplayName
      ElseIf _ResourceTypeAttributesCache.IsDefined(resourceType, GetType(DescriptionAttribute), True) Then
        Return DirectCast(_ResourceTypeAttributesCache.GetCustomAttributes(resourceType, GetType(DescriptionAttribute), True)(0), DescriptionAttribute).Description
      Else
        Return resourceType.Name
      End If
    End Function

#End Region

#Region "Renumbering"

    Public Sub ExchangeResourcesIndex(ByVal resource1 As ResourceUsageInfo, ByVal resource2 As ResourceUsageInfo)

      If resource1 Is Nothing Then
        Return 'Nothing to do!
      ElseIf Not resource1.GetType() Is resource2?.GetType() Then
        Return
      Else

        Dim renumberingInfos As New List(Of ResourceRenumberInfo)() From
          {
            New ResourceRenumberInfo(resource1, resource2.Index + 1),
            New ResourceRenumberInfo(resource2, resource1.Index + 1)
          }

        RenumberResourceIndexes(New ResourceRenumberInfoColllection(renumberingInfos.ToArray()))

      End If


    End Sub

    Public Sub RenumberResourceIndexes(ByVal resourceRenumberInfos As ResourceRenumberInfoColllection)
      ' An empty collection is passed: probably an abnormal user request
      If resourceRenumberInfos.Count = 0 Then
        Return
      End If

      If Not resourceRenumberInfos.AreAllResourcesSameType() Then
        Throw New ArgumentException("The Function RenumberResourceIndexes accepts only one resource type each time!")
      End If

      Dim eventParams As New List(Of ResourceIndexChangeEventArgs)()

      'Notify VMs an intermediate step is starting
      m_RenumberingResources = ResourceRenumberStatus.IntermediateStep
      ' This event and RenumberResourcesFinished are raised even while SuspendEvents is set. The
      ' per-index events of ChangeResourceIndex do honor it.
      RaiseEvent RenumberResourcesStarted(Me, New EventArgs())

      Try
        Dim resourceUsageInfos As List(Of ResourceUsageInfo) = resourceRenumberInfos.GetResources(resourceRenumberInfos(0).Resource.GetType())

        Dim resourcesMapping As Dictionary(Of Integer, Integer) = resourceRenumberInfos.GetResourceIndexesMapping(resourceUsageInfos(0).GetType())

        Dim analyzer As ReferenceAnalyzer = Project.DevicePlatform.GetReferenceAnalyzer(Project, resourceUsageInfos)

        Dim originalIndexes As New List(Of Integer)()
        Dim relationLists As New Dictionary(Of Integer, List(Of ResourceRelationship))()

        Dim query As New ReferenceAnalysisQuery() With
        {
          .Options = New ReferenceAnalysisOptions() With
          {
            .Scope = ReferenceAnalysisScope.Global,
            .Criterias = ReferenceAnalysisCriterias.All
          },
          .Referenceables = analyzer.SelectedReferenceables
        }

        ' References are analyzed before any index changes, so that UpdateReferences below can
        ' rewrite them from the old indexes to the new ones.
        Dim result As ReferenceAnalysisResult = analyzer.Analyze(query)

        ' The temporary indexes skip every target index in the mapping and every index already in
        ' use, active or inactive. This keeps the parking step from colliding with the final step.
        Dim temporaryIndexes As List(Of Integer) = GetTemporaryResourceIndex(resourceUsageInfos(0), resourceUsageInfos.Count, resourcesMapping.Values)

        ' Using temporary indexes to avoid same Indexes issues
        For i As Integer = 0 To resourceUsageInfos.Count - 1
          originalIndexes.Add(resourceUsageInfos(i).Index)
          ' Target relations are keyed by each resource's original index. They are read back in
          ' the final step by the new index, so ownership stays with the index position and does
          ' not follow the moved resource.
          relationLists(resourceUsageInfos(i).Index) = resourceUsageInfos(i).GetRelationsAsTarget()
          ' Each resource is first parked on a temporary index so that swaps and cycles never put
          ' two resources on the same index at once. With mapping {2→5, 5→2}, moving 2 straight to
          ' 5 would collide with the resource still sitting there.
          ChangeResourceIndex(resourceUsageInfos(i), temporaryIndexes(i))
        Next

        'Notify VMs the real renumbering is starting
        m_RenumberingResources = ResourceRenumberStatus.FinalStep

        For i As Integer = 0 To resourceUsageInfos.Count - 1
          Dim resource As ResourceUsageInfo = resourceUsageInfos(i)
          Dim oldIndex = originalIndexes(i)
          Dim newIndex = resourcesMapping(originalIndexes(i))

          ChangeResourceIndex(resource, newIndex)
          If relationLists.ContainsKey(newIndex) Then
            ' The resource now at newIndex takes over the owners recorded for whichever resource
            ' held newIndex before. With 2↔5, the resource moved to 5 gets the owners of the old
            ' resource 5.
            ChangeResourceOwnership(resource, relationLists(newIndex))
          End If
          eventParams.Add(New ResourceIndexChangeEventArgs(resource, oldIndex, newIndex))
        Next

        'Fix link
        ReferenceAnalysisResultHelper.UpdateReferences(result)

      Finally

        'Notify VMs renumbering is completed
        m_RenumberingResources = ResourceRenumberStatus.Idle
        RaiseEvent RenumberResourcesFinished(Me, New ResourcesRenumberedEventArgs(eventParams))

      End Try

    End Sub

    Private Sub ChangeResourceOwnership(ByVal resource As ResourceUsageInfo, ByVal destinationRelations As List(Of ResourceRelationship))

      Dim sourceTypeBasedRelations As New Dictionary(Of Type, ResourceRelationship)()

      For Each relation As ResourceRelationship In destinationRelations
        If relation.IsOwnershipRelation() Then
          ' Only one relation is kept per owner type, and a later relation of the same type
          ' overwrites an earlier one.
          sourceTypeBasedRelations(relation.FromResource.[GetType]()) = relation
        End If
      Next

      'Detect owner change
      For Each relation As ResourceRelationship In resource.GetRelationsAsTarget()
        If relation.IsOwnershipRelation() AndAlso sourceTypeBasedRelations.ContainsKey(relation.FromResource.[GetType]()) AndAlso relation.FromResource IsNot sourceTypeBasedRelations(relation.FromResource.[GetType]()).FromResource Then
          OnChangeRelationOwnership(resource, relation.FromResource, sourceTypeBasedRelations(relation.FromResource.[GetType]()).FromResource, sourceTypeBasedRelations(relation.FromResource.[GetType]()).Type)
          ' Removing the entry limits the transfer to once per owner type, even if several current
          ' relations share that type.
          sourceTypeBasedRelations.Remove(relation.FromResource.[GetType]())
        End If
      Next

    End Sub

    Public Sub OnChangeRelationOwnership(ByVal resource As ResourceUsageInfo, ByVal oldOwner As ResourceUsageInfo, ByVal newOwner As ResourceUsageInfo, ByVal relationshipType As ResourceRelationshipType)

      ' Active is captured before the relation swap because AddRelation copies the new owner's
      ' Active onto the resource. An active resource with users is turned back on afterwards. The
      ' code only ever restores True here and never forces the resource inactive.
      Dim active As Boolean = resource.Active AndAlso resource.ResourceUsers.Count <> 0

      RemoveRelation(oldOwner, resource)

      AddRelation(newOwner, resource, relationshipType)

      If Not resource.Active AndAlso active Then
        resource.Active = True
      End If


      RaiseEvent ResourceOwnershipChanged(Me, New ResourceOwnershipChangedEventArgs(resource, oldOwner, newOwner))

    End Sub

    Private Function GetTemporaryResourceIndex(ByVal resource As ResourceUsageInfo, ByVal count As Integer, ByVal excludedIndexes As IEnumerable(Of Integer)) As List(Of Integer)

      Dim result As New List(Of Integer)()
      Dim index As Integer = resource.DevicePlatform.GetResourceMinimumIndex(resource.GetType())

      ' The search has no upper bound. It walks up from the platform minimum until count indexes
      ' are found. With minimum 0, indexes 0..5 used and 6 excluded, a count of 2 gives 7 and 8.
      While result.Count < count

        If Not excludedIndexes.Contains(index) AndAlso Not IsResourceIndexUsed(resource.GetType(), index, True) Then
          result.Add(index)
        End If
        index += 1
      End While

      Return result

    End Function

    Public Sub ValidateResourcesRenumbering(ByVal renumberingInfo As ResourceRenumberInfoColllection)
      If renumberingInfo.Count = 0 Then
        Return
      End If

      If Not renumberingInfo.AreAllResourcesSameType() Then
        Throw New ArgumentException("All the resources should have same type!")
      End If

      Dim type As Type = renumberingInfo(0).Resource.GetType()
      Dim resources As List(Of ResourceUsageInfo) = renumberingInfo.GetResources(type)
      Dim mapping As Dictionary(Of Integer, Integer) = renumberingInfo.GetResourceIndexesMapping(type)

      ' Sanitary checks should be done if for the swapping (check not already used) and at start (to see if 
      ' they corresponds to the provided collection).
      If resources(0).MustBeSwapped() Then
        For Each kvp As KeyValuePair(Of Integer, Integer) In mapping
          Dim oldIndex As Integer = kvp.Key
          Dim newIndex As Integer = kvp.Value

          If oldIndex <> newIndex AndAlso Not IsResourceIndexUsed(type, newIndex, True) Then
            Throw New Exception(String.Format("The {0} {1} doesn't exist.", GetResourceDisplayName(type), newIndex + 1))
          End If

        Next
      End If

      Dim resourcesDictionary As New Dictionary(Of Integer, ResourceUsageInfo)()
      For Each resource In resources
        resourcesDictionary(resource.Index) = resource
      Next

      ' Set the new IndexValidation
      ' No need to change if the new value is the same as the old.
      For i As Integer = 0 To resources.Count - 1
        Dim resource As ResourceUsageInfo = resources(i)
        Dim oldIndex As Integer = resource.Index
        ' Every resource index must appear as a key in the mapping, or this lookup throws.
        Dim newIndex As Integer = mapping(oldIndex)
        If oldIndex <> newIndex Then
          ' The target is validated against the resource that will be swapped in, against an
          ' existing resource (possibly inactive) outside the set, or as a free index, in that
          ' order.
          If resourcesDictionary.ContainsKey(newIndex) Then
            Dim resourceToBeChanged As ResourceUsageInfo = resourcesDictionary(newIndex)
            resource.ChangeResourceIndexValidation(resourceToBeChanged)
          ElseIf IsResourceIndexUsed(resource.GetType(), newIndex, True) Then
            Dim inactiveResource As ResourceUsageInfo = GetResourceInfo(resource.GetType(), newIndex, True)
            resource.ChangeResourceIndexValidation(inactiveResource)
          Else
            resource.ChangeResourceIndexValidation(newIndex)
          End If
        End If
      Next

      ' Platform-specific checks run last, after each resource has validated its own move.
      Project.DevicePlatform.ValidateResourcesRenumbering(renumberingInfo)

    End Sub

#End Region

#Region "Favorites"

    Public Sub ClearUnusedResourcesFavorites()
      ' Both loops run over copies because removing a favorite changes the groups.
      For Each group As FavoriteGroup In Favorites.Groups.ToList()
        For Each favorite As Favorite In group.Favorites.ToList()
          Dim fav As ResourceUsageInfo = favorite.Resource.Value
          If Not UsedResources.Contains(fav) Then
            Favorites.RemoveAllTheFavorites(fav)
          End If
        Next
      Next
    End Sub

    Private Sub RemoveResourceFavorites(resource As ResourceUsageInfo)
      ' During RemoveUnsupportedResources, favorites are moved to the unsupported groups instead
      ' of being deleted.
      If m_AddRemovedResourcesToUnsupported Then
        Favorites.MoveAllTheFavorites(resource, Favorites.Groups, Favorites.UnsupportedGroups)
      Else
        Favorites.RemoveAllTheFavorites(resource)
      End If

    End Sub

#End Region


#Region "Private/Friend Members"

    Private Shared _ResourceTypeAttributesCache As New TypeAttributesCache()

    <Braretix.Shared.Serialization.XmlElementName("Project")>
    Private m_Project As Project

    <Braretix.Shared.Serialization.XmlElementName("UsedResources")>
    Private m_UsedResources As ResourceUsageCollection

    <NonSerialized> Private m_Relations As ResourceRelationshipCollection
    <NonSerialized> Private m_TemporaryRelationsText As List(Of String)
    <NonSerialized> Private m_UnsupportedResources As List(Of ResourceUsageInfo)
    <NonSerialized> Private m_Favorites As FavoriteManager


    <NonSerialized> Private m_SuspendEvents As Boolean
    <NonSerialized> Private m_AddRemovedResourcesToUnsupported As Boolean
    <NonSerialized> Private m_RenumberingResources As ResourceRenumberStatus = ResourceRenumberStatus.Idle
    <NonSerialized> Private m_ResourceRenumberMonitor As New ResourceRenumberMonitor(Me)


#End Region

  End Class

End Namespace
