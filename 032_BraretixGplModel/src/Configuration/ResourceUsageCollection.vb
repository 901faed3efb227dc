Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Serialization

Namespace Configuration

  <Serializable>
  Public Class ResourceUsageCollection : Inherits PowerList(Of ResourceUsageInfo) : Implements IResourceContainer

    ''' <summary>
    ''' Not serialized, so event suppression is always off after deserialization.
    ''' </summary>
    <NonSerialized>
    Private m_SuspendEvents As Boolean

    Public Event ResourceAdded(sender As Object, e As ResourceEventArgs)
    Public Event ResourceRemoved(sender As Object, e As ResourceEventArgs)
    <XmlElementName("ResourceManager")>
    Private m_ResourceManager As ResourceManager

    Public Sub New(manager As ResourceManager)
      Me.m_ResourceManager = manager
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Function GetResourceInfo(resourceType As Type, index As Integer, includeInactive As Boolean) As ResourceUsageInfo
      Dim foundResource As ResourceUsageInfo = Nothing
      ' Resolve the surrogate first so a derived type is looked up under the type the platform
      ' really stores.
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_ResourceManager.Project?.DevicePlatform, resourceType)

      For Each ri As ResourceUsageInfo In Me
        ' Matches the exact runtime type, not subclasses, so callers must pass the type after
        ' surrogate resolution. If several entries share type and index, the last one wins.
        If ri.GetType() Is resourceType AndAlso ri.Index = index Then
          If ri.Active OrElse includeInactive Then
            foundResource = ri
          End If
        End If
      Next
      Return foundResource
    End Function

    Public Function GetResource(resourceType As Type, index As Integer) As ResourceUsageInfo Implements IResourceContainer.GetResource
      Return GetResourceInfo(resourceType, index, True)
    End Function

    Friend Function CreateNextResourceUsageInfo(resourceType As Type, resourceUser As IResourceUser, tag As String, ByRef newIndexForUser As Integer) As ResourceUsageInfo
      Return CreateNextResourceUsageInfo(resourceType, resourceUser, tag, False, newIndexForUser, 0, False)
    End Function


    Friend Function CreateNextResourceUsageInfo(resourceType As Type, resourceUser As IResourceUser, tag As String, includeInactive As Boolean, ByRef newIndexForUser As Integer, startIndex As Integer, includeConfigured As Boolean) As ResourceUsageInfo
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_ResourceManager.Project?.DevicePlatform, resourceType)
      Dim ri As ResourceUsageInfo

      ' Without a platform there are no allocation rules, so nothing is created.
      If m_ResourceManager.Project Is Nothing OrElse m_ResourceManager.Project.DevicePlatform Is Nothing Then Return Nothing
      If m_ResourceManager.Project.DevicePlatform.IsResourceSupported(resourceType) = False Then Return Nothing
      Dim minimumIndex As Integer = m_ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(resourceType)
      Dim resourceMode As ResourceMode = m_ResourceManager.Project.DevicePlatform.GetResourceMode(resourceType)
      Dim nextIndex As Integer

      ' These mode checks are separate If blocks, not ElseIf. A mode carrying several flags runs
      ' several blocks, and the later block sets newIndexForUser last.
      If (resourceMode And ResourceMode.SingleIndexAndResource) = ResourceMode.SingleIndexAndResource Then
        '
        ' If the resources does not allow for multiple indices or resource, we assume
        ' only one instance can ever exist in the project. So its index must be the
        ' lowest possible one.
        '
        newIndexForUser = minimumIndex
        nextIndex = minimumIndex
      End If

      If (resourceMode And ResourceMode.MultipleIndexesAndResources) = ResourceMode.MultipleIndexesAndResources Then
        '
        ' This means any index can be used, and that several resource instances are allowed
        ' at a given index. We can use as many as we want as long as we have enough resources.
        ' We take the first index available.
        '
        newIndexForUser = GetFirstResourceIndex(resourceType, includeInactive, startIndex, includeConfigured)
        nextIndex = newIndexForUser
      End If

      If (resourceMode And ResourceMode.MultipleIndexes) = ResourceMode.MultipleIndexes AndAlso (resourceMode And ResourceMode.SingleResource) = ResourceMode.SingleResource Then
        '
        ' There can be no more than one instance of an resource for any index constraint. For
        ' example, a register that supports Value As Single and As Boolean. Referring to the
        ' Value (Single) would take that index on the device, while referring to the Value As
        ' Boolean might take another index (Value As Boolean +1) on the device.
        '
        nextIndex = minimumIndex
        ri = GetResourceInfo(resourceType, nextIndex, True)

        If ri Is Nothing Then
          newIndexForUser = minimumIndex
        Else
          newIndexForUser = ri.ResourceUsers.GetFirstResourceIndex()
        End If
      Else
        ' If no block above set nextIndex, it is still the Integer default of 0.
        ri = GetResourceInfo(resourceType, nextIndex, True)
      End If

      ' The enum is compared with False, i.e. zero, so this holds when the SharingAllowed flag is
      ' not set. An inactive entry can always be reused.
      If ri IsNot Nothing AndAlso ri.Active = True AndAlso (resourceMode And ResourceMode.SharingAllowed) = False Then
        '
        ' We do not allow more than one user for this resource.
        '
        Throw New NoMoreResourceAvailableException(resourceType, String.Format(My.Resources.Model_Strings.ResourceUsageCollection_CreateNextResourceUsageInfo_CannotShared, nextIndex + 1))
      Else
        If ri IsNot Nothing Then
          If resourceUser IsNot Nothing Then
            ri.ResourceUsers.Add(New ResourceUserInfo(resourceUser, newIndexForUser))

            If ri.Active = False Then
              ri.Active = True
            End If

            ' Taking a user also reactivates every resource this one owns, so owned resources
            ' never stay inactive under an active owner.
            For Each rr As ResourceRelationship In ri.GetAllRelations()
              If rr.IsOwnershipRelation() Then
                rr.ToResource.Active = True
              End If
            Next
          End If
        Else
          ' This can return Nothing when nextIndex is outside the platform bounds; the caller
          ' decides how to react.
          ri = CreateResourceUsageInfo(resourceType, nextIndex, resourceUser, tag)
          newIndexForUser = nextIndex
        End If
        Return ri
      End If
    End Function

    Friend Function CreateResourceUsageInfo(resourceType As Type, index As Integer, resourceUser As IResourceUser, tag As String) As ResourceUsageInfo
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_ResourceManager.Project.DevicePlatform, resourceType)

      Dim foundResource As ResourceUsageInfo = GetResourceInfo(resourceType, index, True)

      If Me.m_ResourceManager.Project.DevicePlatform Is Nothing Then
        '
        ' No device support platform was used, basically.
        '
        If foundResource Is Nothing Then
          foundResource = DirectCast(Activator.CreateInstance(resourceType, New Object() {index}), ResourceUsageInfo)
          foundResource.ResourceUsers.Add(New ResourceUserInfo(resourceUser, index))
          Me.Add(foundResource)
        Else
          foundResource.ResourceUsers.Add(New ResourceUserInfo(resourceUser, index))
        End If
      Else
        '
        ' A device support platform was setup, so take its info into account for the
        ' creation of the resource info.
        '
        Dim minimumIndex As Integer = Me.m_ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(resourceType)
        Dim maximumIndex As Integer = Me.m_ResourceManager.Project.DevicePlatform.GetResourceMaximumIndex(resourceType)

        ' A single-instance resource always lives at the minimum index, whatever index was
        ' requested.
        If (Me.m_ResourceManager.Project.DevicePlatform.GetResourceMode(resourceType) And ResourceMode.SingleIndexAndResource) = ResourceMode.SingleIndexAndResource Then
          index = minimumIndex
        End If

        If index < minimumIndex OrElse index > maximumIndex Then
          '
          ' The index given by the user is out of bounds. The caller is responsible for
          ' later throwing an exception or not. By returning a Nothing (null) value here,
          ' the caller has a choice of what to do about it.
          '
          Return Nothing
        End If

        Dim newResourceInfo As ResourceUsageInfo = Me.m_ResourceManager.Project.DevicePlatform.CreateResource(resourceType, index)

        ' Swap in the platform-created instance when the stored entry is of another type, so the
        ' platform's concrete type is kept.
        Dim isNewEntry As Boolean = False
        If foundResource Is Nothing OrElse foundResource.GetType() IsNot newResourceInfo.GetType() Then
          If foundResource IsNot Nothing Then Me.Remove(foundResource)
          foundResource = newResourceInfo
          foundResource.SetResourceManager(m_ResourceManager, False)
          isNewEntry = True
        End If

        If resourceUser IsNot Nothing Then
          foundResource.ResourceUsers.Add(New ResourceUserInfo(resourceUser, index))
        End If

        If isNewEntry Then Me.Add(foundResource)
      End If
      If resourceUser IsNot Nothing AndAlso foundResource.Active = False Then
        foundResource.Active = True
      End If
      ' The tag is overwritten on every call, including for entries that already existed.
      foundResource.Tag = tag
      Return foundResource
    End Function

    Friend Function GetFirstResourceIndex(resourceType As Type, includeInactive As Boolean, startIndex As Integer, includeConfigured As Boolean) As Integer
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_ResourceManager.Project.DevicePlatform, resourceType)

      Dim minimumIndex As Integer = m_ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(resourceType)

      ' Clamp so the wrap-around search never starts below the platform minimum.
      If startIndex < minimumIndex Then startIndex = minimumIndex
      Dim resourceMode As ResourceMode = m_ResourceManager.Project.DevicePlatform.GetResourceMode(resourceType)

      If (resourceMode And ResourceMode.SingleIndexAndResource) = ResourceMode.SingleIndexAndResource Then
        Return minimumIndex
      ElseIf (resourceMode And ResourceMode.PlatformDefinedIndexes) = ResourceMode.PlatformDefinedIndexes Then
        Return GetFirstPlatformDefinedIndex(resourceType, includeInactive, startIndex, includeConfigured)
      Else
        Dim nextIndex As Integer = startIndex
        Dim maximumIndex As Integer = Integer.MaxValue
        If m_ResourceManager.Project IsNot Nothing AndAlso m_ResourceManager.Project.DevicePlatform IsNot Nothing Then
          maximumIndex = m_ResourceManager.Project.DevicePlatform.GetResourceMaximumIndex(resourceType)
        End If

        ' Wrap-around search. With minimum 0, maximum 7 and startIndex 5, the order tried is 5, 6,
        ' 7, 0, 1, 2, 3, 4. Getting back to 5 means every slot is taken.
        Do
          Dim ri As ResourceUsageInfo = GetResourceInfo(resourceType, nextIndex, True)
          If ri Is Nothing OrElse IsResourceSlotAvailable(ri, includeInactive, True, includeConfigured) Then
            Exit Do
          End If
          nextIndex += 1
          ' AndAlso binds tighter than OrElse. The search stops when it started at the minimum and
          ' ran past the maximum, or when it wrapped back round to startIndex.
          If startIndex = minimumIndex AndAlso nextIndex > maximumIndex OrElse nextIndex = startIndex Then
            '
            ' No space available throughout all the resources. Force an exception, as
            ' returning Integer.MaxValue might not be that helpful to the caller.
            '
            nextIndex = Integer.MaxValue
            Exit Do
          End If

          If nextIndex > maximumIndex Then
            '
            ' If the first index was #5, we still want to look at the indexes #0 to #4.
            '
            nextIndex = minimumIndex
          End If
        Loop
        '
        ' Return the next index found.
        '
        If nextIndex > maximumIndex Then
          ' The limit is shown as maximumIndex + 1; a maximum of 15 is reported as 16.
          Throw New NoMoreResourceAvailableException(resourceType, String.Format(My.Resources.Model_Strings.ResourceUsageCollection_GetFirstResourceIndex_NoMoreResource, ResourceManager.GetResourceDisplayName(resourceType), maximumIndex + 1))
        End If

        Return nextIndex
      End If
    End Function

    Private Function GetFirstPlatformDefinedIndex(resourceType As Type, includeInactive As Boolean, startIndex As Integer, includeConfigured As Boolean) As Integer
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_ResourceManager.Project?.DevicePlatform, resourceType)

      If m_ResourceManager.Project Is Nothing OrElse m_ResourceManager.Project.DevicePlatform Is Nothing Then Return -1

      Dim availableResourceIndexes As List(Of Integer) = m_ResourceManager.Project.DevicePlatform.GetAvailableResourceIndexes(m_ResourceManager.Project, resourceType)

      availableResourceIndexes.Sort()
      ' IndexOf gives -1 when startIndex is not a platform index, and Max turns that into 0, so
      ' the search starts at the lowest index.
      Dim indexOfStartIndex As Integer = Math.Max(0, availableResourceIndexes.IndexOf(startIndex))

      If indexOfStartIndex > 0 Then
        ' Rotate the list so startIndex comes first. For [1, 3, 5, 7] with startIndex 5, this
        ' gives [5, 7, 1, 3].
        availableResourceIndexes.AddRange(availableResourceIndexes.GetRange(0, indexOfStartIndex))
        availableResourceIndexes.RemoveRange(0, indexOfStartIndex)
      End If

      For index As Integer = 0 To availableResourceIndexes.Count - 1
        Dim ri As ResourceUsageInfo = GetResourceInfo(resourceType, availableResourceIndexes(index), True)

        If ri Is Nothing Then
          Return availableResourceIndexes(index)
        ElseIf IsResourceSlotAvailable(ri, includeInactive, False, includeConfigured) Then
          Return availableResourceIndexes(index)
        End If
      Next
      ' When no slot is free, this returns the first index in rotated order instead of throwing.
      ' It returns -1 only when the platform lists no indexes.
      Return If(availableResourceIndexes.Count > 0, availableResourceIndexes(0), -1)
    End Function

    Public Shared Function IsResourceSlotAvailable(resource As ResourceUsageInfo, includeInactive As Boolean, considerOwnedResourceAsActive As Boolean, includeConfigured As Boolean)
      Dim available As Boolean = resource.Active = False

      If considerOwnedResourceAsActive Then available = available AndAlso resource.IsOwnedResource() = False

      Dim isConfigured As Boolean = False
      If TypeOf resource Is ConfigurableResource Then
        isConfigured = CType(resource, ConfigurableResource).IsConfigured
      End If

      ' A slot is free only if it is inactive, not owned (when asked), includeInactive is False,
      ' and it is not configured while includeConfigured is True. Passing includeInactive True
      ' therefore makes every existing entry count as taken.
      If available AndAlso (includeInactive = False AndAlso (isConfigured = False OrElse includeConfigured = False)) Then
        Return True
      End If
      Return False
    End Function

    Friend Function IsResourceIndexUsed(resourceType As Type, index As Integer) As Boolean
      Return GetResourceInfo(resourceType, index, False) IsNot Nothing
    End Function

    Friend Function IsResourceIndexUsed(resourceType As Type, index As Integer, includeInactive As Boolean) As Boolean
      Return GetResourceInfo(resourceType, index, includeInactive) IsNot Nothing
    End Function

    Friend Sub ReleaseResource(resourceType As Type, index As Integer, resourceUser As IResourceUser)
      resourceType = Platform.ResolveInheritedTypeSurrogate(m_ResourceManager.Project.DevicePlatform, resourceType)

      Dim foundResource As ResourceUsageInfo = GetResourceInfo(resourceType, index, True)

      If foundResource IsNot Nothing Then
        foundResource.ResourceUsers.Remove(resourceUser)

        ' Only when the last user is gone is the resource deactivated or removed.
        If foundResource.ResourceUsers.Count = 0 Then
          ' Without a platform there is no mode, so the entry is removed.
          Dim resourceMode As ResourceMode = If(m_ResourceManager.Project.DevicePlatform?.GetResourceMode(resourceType), ResourceMode.None)

          ' With InactiveAllowed the entry stays in the collection and is only deactivated.
          ' AlwaysActive keeps it active and still listed.
          If (resourceMode And ResourceMode.InactiveAllowed) = ResourceMode.InactiveAllowed Then
            Dim alwaysActive As Boolean = (resourceMode And ResourceMode.AlwaysActive) = ResourceMode.AlwaysActive
            If foundResource.Active AndAlso Not alwaysActive Then
              foundResource.Active = False
              Return
            End If
          Else
            ' Release owned resources, and mutual owners, before removing this one, so no owned
            ' entry is left behind without its owner.
            For Each rr As ResourceRelationship In foundResource.GetAllRelations()
              If rr.FromResource Is foundResource AndAlso rr.IsOwnershipRelation() Then
                '
                ' Handle 1 side of the relationship. We ignore the reverse side
                ' as the call to Remove should have the effect of a similar callback
                ' from the other side of the relationship.
                '
                ReleaseResource(rr.ToResource.GetType(), rr.ToResource.Index, Nothing)
              ElseIf rr.ToResource Is foundResource AndAlso rr.Type = ResourceRelationshipType.MutualOwnership Then
                '
                ' Need to call the from side resource manager as the to side
                ' # of users is no longer valid (the from resource controls the
                ' deletion of the to side resource since it owns it).
                '
                ReleaseResource(rr.FromResource.GetType(), rr.FromResource.Index, Nothing)
              End If
            Next
            Remove(foundResource)
          End If
        End If
      End If
    End Sub

    Public Function GetResourceUsageCount(resource As Type) As Integer
      Return GetResourceUsageCount(resource, False)
    End Function

    Public Function GetResourceUsageCount(resourceType As Type, includeInactive As Boolean) As Integer
      Dim count As Integer

      resourceType = Platform.ResolveInheritedTypeSurrogate(m_ResourceManager.Project?.DevicePlatform, resourceType)

      For Each ri As ResourceUsageInfo In Me
        If ri.GetType() Is resourceType Then
          If includeInactive OrElse ri.Active Then
            count += 1
          End If
        End If
      Next
      Return count
    End Function

    ''' <summary>
    ''' Only entries with CanBeSerialized are written; the rest are not persisted.
    ''' </summary>
    Protected Overrides Function GetObjectsToSerialize() As ResourceUsageInfo()
      Dim list As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)

      For Each ri As ResourceUsageInfo In Me
        If ri.CanBeSerialized Then
          list.Add(ri)
        End If
      Next
      '
      ' For now, we just want the resources that can be serialized. Typically, this excludes
      ' resources like INTERNALs and BVs, as they can safely be recreated from scratch.
      '
      Return list.ToArray()
    End Function

    Public Sub RemoveDuplicates()
      Dim resources As New Dictionary(Of String, ResourceUsageInfo)

      ' Iterate over a snapshot because Remove changes the collection. The first entry for each
      ' type and index is kept.
      For Each ri As ResourceUsageInfo In ToArray()
        ' The key combines the type's full name and the index, e.g. "Some.Type:3".
        Dim typeIndexID As String = ri.GetType().FullName & ":" & ri.Index

        If resources.ContainsKey(typeIndexID) Then
          Remove(ri)
        Else
          resources.Add(typeIndexID, ri)
        End If
      Next
    End Sub

    Protected Sub OnResourceAdded(e As ResourceEventArgs)
      ' Project changes are reported even while events are suspended, but not while the device
      ' platform is being changed.
      If m_ResourceManager IsNot Nothing AndAlso m_ResourceManager.Project IsNot Nothing AndAlso m_ResourceManager.Project.ChangingDevicePlatform = False Then
        m_ResourceManager.Project.NotifyProjectChanged()
      End If
      If m_SuspendEvents Then Return
      RaiseEvent ResourceAdded(Me, e)
    End Sub

    Protected Sub OnResourceRemoved(e As ResourceEventArgs)
      If m_ResourceManager IsNot Nothing AndAlso m_ResourceManager.Project IsNot Nothing AndAlso m_ResourceManager.Project.ChangingDevicePlatform = False Then
        m_ResourceManager.Project.NotifyProjectChanged()
      End If
      If m_SuspendEvents Then Return
      RaiseEvent ResourceRemoved(Me, e)
    End Sub

    Protected Overrides Sub OnInserted(index As Integer, value As ResourceUsageInfo)
      ' Attach the manager before the base call and the event, so handlers already see it set.
      value.SetResourceManager(m_ResourceManager, True)
      MyBase.OnInserted(index, value)
      OnResourceAdded(New ResourceEventArgs(value, ResourceEventContext.ResourceCollection))
    End Sub

    Protected Overrides Sub OnRemoved(index As Integer, value As ResourceUsageInfo)
      MyBase.OnRemoved(index, value)
      OnResourceRemoved(New ResourceEventArgs(value, ResourceEventContext.ResourceCollection))
      ' Detach only after the event, so ResourceRemoved handlers can still reach the manager.
      value.SetResourceManager(Nothing, False)
    End Sub

    Friend Property SuspendEvents() As Boolean
      Get
        Return m_SuspendEvents
      End Get
      Set
        m_SuspendEvents = Value
      End Set
    End Property

    Private ReadOnly Property ResourceContainerCollection As IEnumerable(Of ResourceUsageInfo) Implements IResourceContainer.Resources
      Get
        Return Me
      End Get
    End Property

  End Class

End Namespace
