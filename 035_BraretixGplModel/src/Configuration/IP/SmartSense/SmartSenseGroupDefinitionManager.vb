' Keeps the project's collection of SmartSense group definitions and hands out per-type definition
' indexes, unique definition names and group ids. Insert, property-change and remove events from
' the collection are forwarded as this class's own events, and additions and removals also mark
' the project as changed. An instance comes either from the public constructor or from
' deserialization; on the second path, SetObjectData rewires the collection handlers and restores
' the next-id table, and the completion callback then repairs duplicate group ids. Save, Cancel
' and HasChanged compare collection membership against the snapshot that BackupGroups takes after
' construction, deserialization, save and cancel.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Network
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports System.Linq
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports Braretix.Shared.Tools
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense
<Serializable()> _
Public Class SmartSenseGroupDefinitionManager
    Inherits SerializableObject
    Implements IResourceManagerProvider, ICancellableState

#Region " Constants "
    ''' <summary>
    ''' Group ids run from 0 to 255 inclusive, and GetNextAvailableGroupId wraps back toward 0 once
    ''' its forward scan passes MaximumGroupId.
    ''' </summary>
    Public Const MinimumGroupId As Integer = 0
    Public Const MaximumGroupId As Integer = 255
#End Region

#Region " Serialized Fields "
    ''' <summary>
    ''' Start of the chain CommonResource, ResourceManager, Project, DevicePlatform; if any link is
    ''' Nothing, every property after it also returns Nothing.
    ''' </summary>
    <Braretix.Shared.Serialization.XmlElementName("SmartSenseCommonResource")> _
    Private m_CommonResource As SmartSenseCommonResource
    ''' <summary>
    ''' Names are kept unique because EnsureNamesUnique is set on both the constructor path and the
    ''' deserialization path.
    ''' </summary>
    <Braretix.Shared.Serialization.XmlElementName("SmartSenseGroupDefinitions")> _
    Private m_GroupDefinitions As ObjectPropertyContainerCollection(Of SmartSenseGroupDefinition)
#End Region

#Region " Non-Serialized Fields "
    ''' <summary>
    ''' Keyed by the group type's FullName, each value is the id to try first on the next request
    ''' for that type. The field is non-serialized, so GetObjectData and SetObjectData carry it by
    ''' hand.
    ''' </summary>
    <NonSerialized()> _
    Private m_NextGroupIds As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Guards the read-modify-write of m_NextGroupIds in GetNextAvailableGroupId.
    ''' </summary>
    <NonSerialized()> _
    Private m_GroupIdSyncLock As New Object
    ''' <summary>
    ''' Holds the same definition objects that were in the collection at the last BackupGroups;
    ''' HasChanged compares the collection against it to detect added or removed definitions.
    ''' </summary>
    <NonSerialized()> _
    Private m_OldValueItems As List(Of SmartSenseGroupDefinition)
#End Region

    Public ReadOnly Property DevicePlatform() As Platform
        Get
            If Not Project Is Nothing Then
                Return Project.DevicePlatform
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Project() As Project
        Get
            If Me.ResourceManager Is Nothing Then
                Return Nothing
            Else
                Return Me.ResourceManager.Project
            End If
        End Get
    End Property

    Public ReadOnly Property ResourceManager() As ResourceManager _
    Implements IResourceManagerProvider.ResourceManager
        Get
            If Me.CommonResource Is Nothing Then
                Return Nothing
            Else
                Return Me.CommonResource.ResourceManager
            End If
        End Get
    End Property

    Public ReadOnly Property CommonResource() As SmartSenseCommonResource
        Get
            Return m_CommonResource
        End Get
    End Property

    Public ReadOnly Property GroupDefinitions() As ObjectPropertyContainerCollection(Of SmartSenseGroupDefinition)
        Get
            Return m_GroupDefinitions
        End Get
    End Property

#Region " Constructors / Destructor "

    ''' <summary>
    ''' The platform-change handler is attached only if a Project can be reached through
    ''' commonResource at this point. BackupGroups runs last so that a new manager starts with
    ''' HasChanged based on an empty snapshot.
    ''' </summary>
    Public Sub New(ByVal commonResource As SmartSenseCommonResource)
        m_CommonResource = commonResource

        If Not Project Is Nothing Then
            AddHandler Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
        End If

        m_GroupDefinitions = New ObjectPropertyContainerCollection(Of SmartSenseGroupDefinition)
        m_GroupDefinitions.SetOwner(Me)
        m_GroupDefinitions.EnsureNamesUnique = True

        AddHandler m_GroupDefinitions.Inserting, AddressOf OnSmartSenseGroupDefinitionAdding
        AddHandler m_GroupDefinitions.Inserted, AddressOf OnSmartSenseGroupDefinitionAdded
        AddHandler m_GroupDefinitions.ItemPropertyChanged, AddressOf OnSmartSenseGroupDefinitionItemPropertyChanged
        AddHandler m_GroupDefinitions.Removed, AddressOf OnSmartSenseGroupDefinitionRemoved

        BackupGroups()
    End Sub

    ''' <summary>
    ''' The deserialization context comes from the streaming context, or failing that from the
    ''' injection monitor. If neither provides one, no completion callback is registered, so
    ''' duplicate ids are not fixed and m_OldValueItems stays Nothing.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        Dim deserializationContext As DeserializationStreamingContext = TryCast(context.Context, DeserializationStreamingContext)
        If deserializationContext Is Nothing Then
            DeserializationStreamingContextInjectionMonitor.TryGetDeserializationStreamingContext(deserializationContext)
        End If

        If Not deserializationContext Is Nothing Then
            deserializationContext.RegisterDeserializationProcessCompletedCallback(AddressOf OnDeserializationProcessCompleted)
        End If
    End Sub

    ''' <summary>
    ''' Runs once the whole object graph is deserialized, so definitions and their groups are
    ''' readable. Ids are repaired first and the snapshot is taken afterwards, so the loaded
    ''' membership counts as unchanged.
    ''' </summary>
    Protected Overridable Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
        FixDuplicateGroupId()
        BackupGroups()
    End Sub

#End Region

#Region " Events "

    Public Event GroupDefinitionAdded(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionEventArgs)
    Public Event GroupDefinitionPropertyChanged(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionPropertyChangedEventArgs)
    Public Event GroupDefinitionRemoved(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionEventArgs)
    Public Event GroupDefinitionUserAdded(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionUserAddedEventArgs)
    Public Event GroupDefinitionUserRemoved(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionUserRemovedEventArgs)

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Pushes the project's current platform into every definition, including the case where
    ''' DevicePlatform is Nothing.
    ''' </summary>
    Private Sub OnProjectDevicePlatformChanged(ByVal sender As Object, ByVal e As EventArgs)
        For Each smartSenseGroupDefinition As SmartSenseGroupDefinition In GroupDefinitions
            smartSenseGroupDefinition.ChangeDevicePlatform(DevicePlatform)
        Next
    End Sub

    Public Sub SetupGroupDefinitions()
        For Each smartSenseGroupDefinition As SmartSenseGroupDefinition In GroupDefinitions
            smartSenseGroupDefinition.SetupGroupDefinition()
        Next
    End Sub

    ''' <summary>
    ''' While the project is switching device platform, additions do not mark the project changed,
    ''' but listeners still get GroupDefinitionAdded. The same rule applies to removals below.
    ''' </summary>
    Protected Overridable Sub OnGroupDefinitionAdded(ByVal e As SmartSenseGroupDefinitionEventArgs)
        If (Not Project Is Nothing) Then
            If (Not Project.ChangingDevicePlatform) Then
                Project.NotifyProjectChanged()
            End If
        End If

        RaiseEvent GroupDefinitionAdded(Me, e)
    End Sub

    Protected Overridable Sub OnGroupDefinitionPropertyChanged(ByVal e As SmartSenseGroupDefinitionPropertyChangedEventArgs)
        RaiseEvent GroupDefinitionPropertyChanged(Me, e)
    End Sub

    Protected Overridable Sub OnGroupDefinitionRemoved(ByVal e As SmartSenseGroupDefinitionEventArgs)
        If (Not Project Is Nothing) Then
            If (Not Project.ChangingDevicePlatform) Then
                Project.NotifyProjectChanged()
            End If
        End If

        RaiseEvent GroupDefinitionRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' The next-id table is written as a count plus indexed pairs. For example, two entries produce
    ''' NextGroupIdsKey0/NextGroupIdsValue0 and NextGroupIdsKey1/NextGroupIdsValue1.
    ''' </summary>
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)

        info.AddValue("NextGroupIdsCount", m_NextGroupIds.Count)
        Dim i As Integer = 0
        For Each value As KeyValuePair(Of String, Integer) In m_NextGroupIds
            info.AddValue("NextGroupIdsKey" & i, value.Key)
            info.AddValue("NextGroupIdsValue" & i, value.Value)
            i = i + 1
        Next
    End Sub

    ''' <summary>
    ''' Handlers and the owner are hooked again here because any deserialized definitions are
    ''' already in the collection without them. An absent count leaves m_NextGroupIds as it is. A
    ''' pair whose key is absent is skipped, but a present key requires its value, because GetInt32
    ''' is used without a Try.
    ''' </summary>
    Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
        MyBase.SetObjectData(info)

        If (Not Project Is Nothing) Then
            AddHandler Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
        End If

        If (m_GroupDefinitions Is Nothing) Then
            m_GroupDefinitions = New ObjectPropertyContainerCollection(Of SmartSenseGroupDefinition)
        End If

        '
        'm_GroupDefinitions may already contain deserialized SmartSenseGroupDefinition
        'We need to hook event handlers
        '
        m_GroupDefinitions.SetOwner(Me)
        m_GroupDefinitions.EnsureNamesUnique = True

        AddHandler m_GroupDefinitions.Inserting, AddressOf OnSmartSenseGroupDefinitionAdding
        AddHandler m_GroupDefinitions.Inserted, AddressOf OnSmartSenseGroupDefinitionAdded
        AddHandler m_GroupDefinitions.ItemPropertyChanged, AddressOf OnSmartSenseGroupDefinitionItemPropertyChanged
        AddHandler m_GroupDefinitions.Removed, AddressOf OnSmartSenseGroupDefinitionRemoved

        Dim nextGroupIdsCount As Integer
        If SerializationTools.TryGetElementInSerializationInfo(info, "NextGroupIdsCount", nextGroupIdsCount) Then
            m_NextGroupIds.Clear()
            For i As Integer = 0 To nextGroupIdsCount - 1
                Dim key As String = String.Empty
                If SerializationTools.TryGetElementInSerializationInfo(info, "NextGroupIdsKey" & i, key) Then
                    Dim value As Integer = info.GetInt32("NextGroupIdsValue" & i)
                    m_NextGroupIds.Add(key, value)
                End If
            Next
        End If
    End Sub

    Private Sub OnSmartSenseGroupDefinitionAdding(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of SmartSenseGroupDefinition))

    End Sub

    ''' <summary>
    ''' The back-reference is set before the event is raised, so listeners see the new definition
    ''' already attached to this manager.
    ''' </summary>
    Private Sub OnSmartSenseGroupDefinitionAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartSenseGroupDefinition))
        e.Element.SetGroupDefinitionManager(Me, True)
        OnGroupDefinitionAdded(New SmartSenseGroupDefinitionEventArgs(e.Element))
    End Sub

    ''' <summary>
    ''' The definition is looked up by the collection position carried in the event, and the
    ''' property, old value and new value are passed along unchanged.
    ''' </summary>
    Private Sub OnSmartSenseGroupDefinitionItemPropertyChanged(ByVal sender As Object, ByVal e As ItemPropertyValueChangedEventArgs)
        Dim smartSenseGroupDefinition As SmartSenseGroupDefinition = GroupDefinitions.Item(e.ItemIndex)
        If Not smartSenseGroupDefinition Is Nothing Then
            OnGroupDefinitionPropertyChanged(New SmartSenseGroupDefinitionPropertyChangedEventArgs(smartSenseGroupDefinition, e.Property, e, e.OldValue, e.NewValue))
        End If
    End Sub

    ''' <summary>
    ''' Listeners are notified while the definition still points to this manager. It is then
    ''' detached and its users are removed from last to first, so each removal does not shift the
    ''' entries still to be visited.
    ''' </summary>
    Private Sub OnSmartSenseGroupDefinitionRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartSenseGroupDefinition))
        OnGroupDefinitionRemoved(New SmartSenseGroupDefinitionEventArgs(e.Element))
        e.Element.SetGroupDefinitionManager(Nothing, False)
        For i As Integer = e.Element.Users.Count - 1 To 0 Step -1
            e.Element.Users.Remove(e.Element.Users(i))
        Next
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Matching by name ignores case under the invariant culture. Because the search runs over the
    ''' sorted list, the lowest index wins among several matches, and Nothing is returned when none
    ''' matches.
    ''' </summary>
    Public Function GetGroupDefinition(Of T As SmartSenseGroupDefinition)(ByVal name As String) As T
        Return GetGroupDefinitions(Of T)().FirstOrDefault(Function(g As T) String.Equals(g.Name.Value, name, StringComparison.InvariantCultureIgnoreCase))
    End Function

    Public Function GetGroupDefinition(ByVal type As Type, ByVal name As String) As SmartSenseGroupDefinition
        Return GetGroupDefinitions(type).FirstOrDefault(Function(g As SmartSenseGroupDefinition) String.Equals(g.Name.Value, name, StringComparison.InvariantCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' Matches by Index among definitions of T or any subclass of T; returns Nothing if none
    ''' matches.
    ''' </summary>
    Public Function GetGroupDefinition(Of T As SmartSenseGroupDefinition)(ByVal index As Integer) As T
        Return GetGroupDefinitions(Of T)().FirstOrDefault(Function(g As T) g.Index = index)
    End Function

    Public Function GetGroupDefinition(ByVal type As Type, ByVal index As Integer) As SmartSenseGroupDefinition
        Return GetGroupDefinitions(type).FirstOrDefault(Function(g As SmartSenseGroupDefinition) (g.Index = index))
    End Function

    ''' <summary>
    ''' OfType includes subclasses of T, and the result is a new list ordered by ascending Index, so
    ''' changing it does not touch the collection.
    ''' </summary>
    Public Function GetGroupDefinitions(Of T)() As List(Of T)
        Dim results As New List(Of T)(GroupDefinitions.OfType(Of T))

        results.Sort(AddressOf OnSortGroupDefinitionsByIndex)

        Return results
    End Function


    ''' <summary>
    ''' IsInstanceOfType also accepts subclasses of type, so a lookup by a base type sees derived
    ''' definitions too.
    ''' </summary>
    Public Function GetGroupDefinitions(ByVal type As Type) As List(Of SmartSenseGroupDefinition)
        Dim results As New List(Of SmartSenseGroupDefinition)(GroupDefinitions.Where(Function(g As SmartSenseGroupDefinition) type.IsInstanceOfType(g)))
        results.Sort(AddressOf OnSortGroupDefinitionsByIndex)
        Return results
    End Function

    ''' <summary>
    ''' Both arguments are cast to SmartSenseGroupDefinition and ordered by Index with the default
    ''' comparer.
    ''' </summary>
    Private Function OnSortGroupDefinitionsByIndex(ByVal item1 As Object, ByVal item2 As Object) As Integer
        Return Comparer.Default.Compare(CType(item1, SmartSenseGroupDefinition).Index, CType(item2, SmartSenseGroupDefinition).Index)
    End Function

    ''' <summary>
    ''' Probes upward from startIndex until no definition of the type has that index, so gaps are
    ''' filled first. For example, with indexes 0, 1 and 3 and startIndex 0, the result is 2.
    ''' </summary>
    Public Function GetNextAvailableIndex(ByVal type As Type, ByVal startIndex As Integer) As Integer
        Dim result As Integer = startIndex
        While Me.GetGroupDefinition(type, result) IsNot Nothing
            result = result + 1
        End While
        Return result
    End Function

    Public Function GetUniqueGroupDefinitionName(ByVal type As Type, ByVal name As String) As String
        Return GetUniqueGroupDefinitionName(type, name, Nothing)
    End Function

    ''' <summary>
    ''' An empty name becomes the type's DisplayName if it has one, else "Group Definition". The
    ''' name is tried as given first; on a clash the identifier's Index is raised by one and turned
    ''' back into a string, and this repeats until the name is free. Passing groupDefinition lets a
    ''' definition keep its own current name.
    ''' </summary>
    Public Function GetUniqueGroupDefinitionName(ByVal type As Type, ByVal name As String, ByVal groupDefinition As SmartSenseGroupDefinition) As String
        If String.IsNullOrEmpty(name) Then
            name = "Group Definition"
            Dim displayNameAttribute As DisplayNameAttribute = CType(type.GetCustomAttributes(GetType(DisplayNameAttribute), True).FirstOrDefault, DisplayNameAttribute)
            If displayNameAttribute IsNot Nothing Then
                name = displayNameAttribute.DisplayName
            End If
        End If

        Dim result As String = name
        Dim identifier As SmartSenseIncrementalIdentifier = SmartSenseIncrementalIdentifier.GetIncrementalIdentifier(name)

        If Not identifier.Index.HasValue Then
            identifier.Index = 0
        End If

        While True
            Dim existingItem As SmartSenseGroupDefinition = GetGroupDefinition(type, result)
            If existingItem Is Nothing OrElse existingItem Is groupDefinition Then
                Exit While
            End If

            identifier.Index += 1
            result = identifier.ToString
        End While

        Return result
    End Function

    Public Sub AddGroupDefinition(ByVal groupDefinition As SmartSenseGroupDefinition)
        AddGroupDefinition(groupDefinition, False)
    End Sub

    ''' <summary>
    ''' With acquireNextIndex the definition's index is replaced by the lowest free index for its
    ''' runtime type. Without it, an existing definition at the same index is removed first, which
    ''' also clears that definition's users through the Removed handler. That lookup also matches
    ''' subclasses of the runtime type.
    ''' </summary>
    Public Sub AddGroupDefinition(ByVal groupDefinition As SmartSenseGroupDefinition, ByVal acquireNextIndex As Boolean)
        '
        'Use an acquired index or ensure the item is not already present with its index
        '
        If acquireNextIndex Then
            '
            'We acquire the next available index to assure uniqueness
            '
            groupDefinition.ChangeIndex(GetNextAvailableIndex(groupDefinition.GetType, 0))

            'Add
            m_GroupDefinitions.Add(groupDefinition)
        Else
            '
            'Do not acquire an index
            '
            Dim current As SmartSenseGroupDefinition = GetGroupDefinition(groupDefinition.GetType, groupDefinition.Index)
            If Not current Is Nothing Then
                m_GroupDefinitions.Remove(current)
            End If

            'Add
            m_GroupDefinitions.Add(groupDefinition)
        End If
    End Sub

    ''' <summary>
    ''' Returns the collection's own Remove result; a successful removal triggers
    ''' OnSmartSenseGroupDefinitionRemoved.
    ''' </summary>
    Public Function RemoveGroupDefinition(ByVal groupDefinition As SmartSenseGroupDefinition) As Boolean
        Return m_GroupDefinitions.Remove(groupDefinition)
    End Function

    Public Function TryRemoveGroupDefinitionIfUnused(ByVal type As Type, ByVal index As Integer) As Boolean
        Dim groupDefinition As SmartSenseGroupDefinition = GetGroupDefinition(type, index)
        If groupDefinition Is Nothing Then
            Return False
        Else
            Return TryRemoveGroupDefinitionIfUnused(groupDefinition)
        End If
    End Function

    ''' <summary>
    ''' Only a definition with no users is removed; otherwise the method returns False and leaves
    ''' the collection as it is.
    ''' </summary>
    Public Function TryRemoveGroupDefinitionIfUnused(ByVal groupDefinition As SmartSenseGroupDefinition) As Boolean
        If groupDefinition.Users.Count > 0 Then
            Return False
        Else
            Return RemoveGroupDefinition(groupDefinition)
        End If
    End Function

    ''' <summary>
    ''' Returns False both when no definition exists at that type and index and when the user is
    ''' already registered, so a caller cannot tell the two cases apart.
    ''' </summary>
    Public Function AcquireGroupDefinition(ByVal type As Type, ByVal index As Integer, ByVal user As ISmartSenseGroupDefinitionUser) As Boolean
        Dim groupDefinition As SmartSenseGroupDefinition = GetGroupDefinition(type, index)
        If Not groupDefinition Is Nothing AndAlso Not groupDefinition.Users.Contains(user) Then
            groupDefinition.Users.Add(user)
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Drops every user of the definition from last to first; a missing definition is silently
    ''' ignored.
    ''' </summary>
    Public Sub ReleaseGroupDefinition(ByVal type As Type, ByVal index As Integer)
        Dim groupDefinition As SmartSenseGroupDefinition = GetGroupDefinition(type, index)
        If Not groupDefinition Is Nothing Then
            For i As Integer = groupDefinition.Users.Count - 1 To 0 Step -1
                groupDefinition.Users.Remove(groupDefinition.Users(i))
            Next
        End If
    End Sub

    Public Sub ReleaseGroupDefinition(ByVal type As Type, ByVal index As Integer, ByVal user As ISmartSenseGroupDefinitionUser)
        Dim groupDefinition As SmartSenseGroupDefinition = GetGroupDefinition(type, index)
        If Not groupDefinition Is Nothing Then
            groupDefinition.Users.Remove(user)
        End If
    End Sub

    ''' <summary>
    ''' Public entry points through which other code raises the user-added and user-removed events
    ''' on this manager.
    ''' </summary>
    Public Sub NotifyGroupDefinitionUserAdded(ByVal e As SmartSenseGroupDefinitionUserAddedEventArgs)
        OnGroupDefinitionUserAdded(e)
    End Sub
    Private Sub OnGroupDefinitionUserAdded(ByVal e As SmartSenseGroupDefinitionUserAddedEventArgs)
        RaiseEvent GroupDefinitionUserAdded(Me, e)
    End Sub

    Public Sub NotifyGroupDefinitionUserRemoved(ByVal e As SmartSenseGroupDefinitionUserRemovedEventArgs)
        OnGroupDefinitionUserRemoved(e)
    End Sub
    Private Sub OnGroupDefinitionUserRemoved(ByVal e As SmartSenseGroupDefinitionUserRemovedEventArgs)
        RaiseEvent GroupDefinitionUserRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' Creates the definition at the lowest free index for the type, starting from 0.
    ''' </summary>
    Public Function CreateGroupDefinition(ByVal type As Type) As SmartSenseGroupDefinition
        Dim index As Integer = Me.GetNextAvailableIndex(type, 0)
        Return CreateGroupDefinition(type, index)
    End Function

    ''' <summary>
    ''' If a definition already occupies the index, it is returned and no instance is created.
    ''' Otherwise the type must derive from SmartSenseGroupDefinition and have a constructor that
    ''' takes a single Integer index. The new instance is added without acquiring a new index.
    ''' </summary>
    Public Function CreateGroupDefinition(ByVal type As Type, ByVal index As Integer) As SmartSenseGroupDefinition
        Dim result As SmartSenseGroupDefinition = GetGroupDefinition(type, index)
        If Not result Is Nothing Then
            Return result
        End If

        If Not GetType(SmartSenseGroupDefinition).IsAssignableFrom(type) Then
            Throw New ArgumentException(String.Format("Cannot create an instance of {0} since it does not inherit from {1}", type.FullName, GetType(SmartSenseGroupDefinition).FullName))
        End If

        Dim groupDefinition As SmartSenseGroupDefinition = CType(Activator.CreateInstance(type, New Object() {index}), SmartSenseGroupDefinition)
        AddGroupDefinition(groupDefinition)
        Return groupDefinition
    End Function

    ''' <summary>
    ''' Selects the definitions whose group type is type itself or a base of it, and gathers all of
    ''' their groups into one list.
    ''' </summary>
    Private Function GetAllGroups(ByVal type As Type) As List(Of SmartSenseGroup)
        Dim results As New List(Of SmartSenseGroup)
        For Each groupDefinition As SmartSenseGroupDefinition In GroupDefinitions.Where(Function(g As SmartSenseGroupDefinition) g.GetGroupType.IsAssignableFrom(type))
            results.AddRange(groupDefinition.GetGroups)
        Next

        Return results
    End Function

    ''' <summary>
    ''' Starts from the stored next id for the type and scans forward for an id no group uses. If
    ''' that passes 255, it rescans from 0 up to the stored value and throws when nothing is free.
    ''' For example, with a stored value of 3 and ids 0 to 2 in use, it returns 3 and stores 4.
    ''' </summary>
    Public Function GetNextAvailableGroupId(ByVal type As Type) As Integer
        SyncLock m_GroupIdSyncLock
            Dim groups As List(Of SmartSenseGroup) = GetAllGroups(type)
            Dim name As String = type.FullName

            If Not m_NextGroupIds.ContainsKey(name) Then
                m_NextGroupIds.Add(name, 0)
            End If

            Dim index As Integer = m_NextGroupIds(name)

            ' This bound allows the scan to end at 256 or 257, and any result above MaximumGroupId
            ' goes to the wrap-around branch.
            While index <= 256
                If groups.Find(Function(g As SmartSenseGroup) g.GroupId = index) Is Nothing Then
                    Exit While
                End If

                index = index + 1
            End While

            ' Wrap-around case: for example, with a stored value of 254, ids 254 and 255 in use
            ' and 0 free, the forward scan ends at 256, this loop finds 0, and 1 is stored.
            If index > SmartSenseGroupDefinitionManager.MaximumGroupId Then
                For index = 0 To m_NextGroupIds(name)
                    If groups.Find(Function(g As SmartSenseGroup) g.GroupId = index) Is Nothing Then
                        Exit For
                    End If
                Next

                ' When the For loop finds no free id, it finishes one past the stored value, which
                ' is how exhaustion is detected.
                If index > m_NextGroupIds(name) Then
                    Throw New NoMoreSmartSenseGroupAvailableException(String.Format("No more group available. Maximum is {0}.", 256))
                End If
            End If

            ' After handing out 255, the stored value stays at 255 instead of 256, so the next
            ' call starts its scan at the top of the range.
            If index = SmartSenseGroupDefinitionManager.MaximumGroupId Then
                m_NextGroupIds(name) = SmartSenseGroupDefinitionManager.MaximumGroupId
            Else
                m_NextGroupIds(name) = index + 1
            End If

            Return index
        End SyncLock
    End Function

    ''' <summary>
    ''' The group type needs a constructor taking the group id (Integer) and the name (String), in
    ''' that order.
    ''' </summary>
    Public Function CreateGroup(ByVal type As Type, ByVal name As String) As SmartSenseGroup
        If Not GetType(SmartSenseGroup).IsAssignableFrom(type) Then
            Throw New ArgumentException(String.Format("Cannot create an instance of {0} since it does not inherit from {1}", type.FullName, GetType(SmartSenseGroup).FullName))
        End If

        Dim groupId As Integer = Me.GetNextAvailableGroupId(type)
        Return CType(Activator.CreateInstance(type, New Object() {groupId, name}), SmartSenseGroup)
    End Function

    ''' <summary>
    ''' Collects each distinct group type once, then checks every group of that type against the
    ''' others by GroupId. Each later group sharing an id gets a fresh id. For example, if A, B and
    ''' C all use 5, visiting A gives B and C new ids, and visiting B then finds no conflict.
    ''' Because the whole loop sits inside one Try, an exception is only logged and stops the
    ''' remaining repairs.
    ''' </summary>
    Private Sub FixDuplicateGroupId()
        Dim allTypes As New List(Of Type)
        Dim type As Type
        For Each groupDefinition As SmartSenseGroupDefinition In Me.GroupDefinitions
            type = groupDefinition.GetGroupType()
            If Not allTypes.Contains(type) Then
                allTypes.Add(type)
            End If
        Next

        Try
            For Each type In allTypes
                Dim allGroups As List(Of SmartSenseGroup) = Me.GetAllGroups(type)
                For Each group As SmartSenseGroup In allGroups
                    Dim conflictingGroups As List(Of SmartSenseGroup) = allGroups.FindAll(Function(g As SmartSenseGroup) (g.GroupId = group.GroupId) AndAlso (Not g Is group))
                    For Each conflictingGroup As SmartSenseGroup In conflictingGroups
                        conflictingGroup.ChangeGroupId(Me.GetNextAvailableGroupId(type))
                    Next
                Next
            Next
        Catch ex As Exception
            Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' After the collection saves, the snapshot is retaken, so HasChanged now measures against the
    ''' saved membership.
    ''' </summary>
    Public Sub Save() Implements ICancellableState.Save
        If (GroupDefinitions Is Nothing) Then
            Exit Sub
        End If

        GroupDefinitions.Save()

        BackupGroups()
    End Sub

    ''' <summary>
    ''' The snapshot is retaken after the collection cancels, whatever membership the collection is
    ''' left with.
    ''' </summary>
    Public Sub Cancel() Implements ICancellableState.Cancel
        If (GroupDefinitions Is Nothing) Then
            Exit Sub
        End If

        '
        'Cancel all definition changes
        '
        GroupDefinitions.Cancel()

        BackupGroups()
    End Sub

    ''' <summary>
    ''' Reports True when the collection itself reports changes, or when its membership differs from
    ''' the last snapshot according to CollectionTools.ListsEqual.
    ''' </summary>
    Public Function HasChanged() As Boolean Implements ICancellableState.HasChanged
        If (GroupDefinitions Is Nothing) Then
            Return False
        End If

        If (GroupDefinitions.HasChanged()) Then
            Return True
        End If

        '
        'Check to see if list has added/removed groups
        '
        Return Not CollectionTools.ListsEqual(m_OldValueItems, GroupDefinitions)
    End Function

#Region " Private Methods "

    ''' <summary>
    ''' Builds a new list each time, so later changes to the collection never alter an earlier
    ''' snapshot.
    ''' </summary>
    Private Sub BackupGroups()
        m_OldValueItems = New List(Of SmartSenseGroupDefinition)

        For Each smartSenseGroupDefinition As SmartSenseGroupDefinition In GroupDefinitions
            m_OldValueItems.Add(smartSenseGroupDefinition)
        Next
    End Sub

#End Region

End Class
End Namespace
