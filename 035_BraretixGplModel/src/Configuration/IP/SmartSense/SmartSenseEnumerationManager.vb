Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Represents a <see cref="SmartSenseEnumerationManager"/>.
    ''' </summary>
    <Serializable()>
    Public Class SmartSenseEnumerationManager
        Inherits SerializableObject
        Implements IResourceManagerProvider

#Region "Constructors"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(commonResource As SmartSenseCommonResource)
            MyBase.New
            ' GetEnumerationMinimumIndex is overridable and is called here before any derived
            ' constructor body runs, so an override must not rely on derived-class state.
            m_NextEnumerationIndex = GetEnumerationMinimumIndex()

            m_CommonResource = commonResource

            m_Enumerations = New ObjectPropertyContainerCollection(Of SmartSenseEnumeration)
            m_Enumerations.SetOwner(Me)

            ' Handlers are attached before the system enumerations are registered, so each
            ' built-in entry gets this manager as owner and raises EnumerationAdded.
            AddHandler m_Enumerations.Inserted, AddressOf OnSmartSenseEnumerationAdded
            AddHandler m_Enumerations.Removed, AddressOf OnSmartSenseEnumerationRemoved

            'System enumerations
            Me.RegisterSystemEnumerations()
        End Sub

        ''' <summary>
        ''' Copy constructor.
        ''' </summary>
        Public Sub New(commonResource As SmartSenseCommonResource, enumerationManager As SmartSenseEnumerationManager)
            ' Me.New has already registered the system enumerations, so copied entries with a
            ' matching key are skipped and the registered ones keep their indexes.
            Me.New(commonResource)

            'Copy existing custom enumerations
            For Each enumeration As SmartSenseEnumeration In enumerationManager.Enumerations
                Dim index As Integer = enumeration.Index
                Dim fullKey As String = enumeration.FullKey

                'Skip if exists
                If Me.EnumerationExists(fullKey) Then Continue For

                ' An index already taken here is not overwritten; the copy gets the next free
                ' index instead, so its index may differ from the source.
                If Me.EnumerationExists(index) Then
                    Me.AddEnumeration(fullKey)
                Else
                    Me.AddEnumeration(index, fullKey)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Constructor for serialization.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' The owner and the collection handlers are attached in SetObjectData, not here.
            MyBase.New(info, context)
            'nothing to do here
        End Sub

        ''' <summary>
        ''' Constant defining the minimum enumeration index.
        ''' </summary>
        Public Const EnumerationMinimumIndex As Integer = 0

        ''' <summary>
        ''' Constant defining the maximum enumeration index.
        ''' </summary>
        Public Const EnumerationMaximumIndex As Integer = 4096

        ''' <summary>
        ''' Constant defining the maximum number of enumerations that can be created.
        ''' </summary>
        Public Const MaximumNumberOfEnumerations As Integer = EnumerationMaximumIndex + 1

#End Region

#Region "Fields"

        ''' <summary>
        ''' The sync lock around enumeration index.
        ''' </summary>
        <NonSerialized()>
        Private m_IndexSyncLock As New Object

        ''' <summary>
        ''' The smartsense resource common data.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("SmartSenseCommonResource")>
        Private m_CommonResource As SmartSenseCommonResource

        ''' <summary>
        ''' The index of the next enumeration.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("NextEnumerationIndex")>
        Private m_NextEnumerationIndex As Integer

        ''' <summary>
        ''' The collection of <see cref="SmartSenseEnumeration"/>s.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("SmartSenseEnumerations")>
        Private m_Enumerations As ObjectPropertyContainerCollection(Of SmartSenseEnumeration)
#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the <see cref="Platform"/>.
        ''' </summary>
        Public ReadOnly Property DevicePlatform() As Platform
            Get
                If Project Is Nothing Then Return Nothing

                Return Project.DevicePlatform
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="Model.Project"/>.
        ''' </summary>
        Public ReadOnly Property Project() As Project
            Get
                If ResourceManager Is Nothing Then Return Nothing

                Return ResourceManager.Project
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="Configuration.ResourceManager"/>.
        ''' </summary>
        Public ReadOnly Property ResourceManager() As ResourceManager Implements IResourceManagerProvider.ResourceManager
            Get
                If CommonResource Is Nothing Then Return Nothing

                Return CommonResource.ResourceManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="SmartSenseCommonResource"/>.
        ''' </summary>
        Public ReadOnly Property CommonResource() As SmartSenseCommonResource
            Get
                Return m_CommonResource
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="SmartSenseEnumeration"/>s.
        ''' </summary>
        Public ReadOnly Property Enumerations() As ObjectPropertyContainerCollection(Of SmartSenseEnumeration)
            Get
                Return m_Enumerations
            End Get
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' Event raised when a <see cref="SmartSenseEnumeration"/> is added.
        ''' </summary>
        Public Event EnumerationAdded(ByVal sender As Object, ByVal e As SmartSenseEnumerationEventArgs)

        ''' <summary>
        ''' Event raised when a <see cref="SmartSenseEnumeration"/> is removed.
        ''' </summary>
        Public Event EnumerationRemoved(ByVal sender As Object, ByVal e As SmartSenseEnumerationEventArgs)

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Raises the EnumerationAdded event.
        ''' </summary>
        Protected Overridable Sub OnEnumerationAdded(e As SmartSenseEnumerationEventArgs)
            ' Project change notices are suppressed while the device platform is changing, but the
            ' event itself is still raised.
            If Not Project Is Nothing Then
                If Not Project.ChangingDevicePlatform Then Project.NotifyProjectChanged()
            End If

            RaiseEvent EnumerationAdded(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the EnumerationRemoved event.
        ''' </summary>
        Protected Overridable Sub OnEnumerationRemoved(e As SmartSenseEnumerationEventArgs)
            If Not Project Is Nothing Then
                If Not Project.ChangingDevicePlatform Then Project.NotifyProjectChanged()
            End If

            RaiseEvent EnumerationRemoved(Me, e)
        End Sub

#End Region

#Region "ISerializable Members"

        ''' <summary>
        ''' Populates the info object.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            'nothing to do here
        End Sub

#End Region

#Region "IPostActivableDeserialization Members"

        ''' <summary>
        ''' Sets data from the serialization info.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)

            ' Event handlers are not carried through deserialization, so the collection is
            ' re-owned and re-hooked here. A missing collection becomes an empty one.
            If m_Enumerations Is Nothing Then
                m_Enumerations = New ObjectPropertyContainerCollection(Of SmartSenseEnumeration)
            End If
            m_Enumerations.SetOwner(Me)

            AddHandler m_Enumerations.Inserted, AddressOf OnSmartSenseEnumerationAdded
            AddHandler m_Enumerations.Removed, AddressOf OnSmartSenseEnumerationRemoved
        End Sub

#End Region

#Region "SmartSenseEnumeration Management"

        ''' <summary>
        ''' Handles added <see cref="SmartSenseEnumeration"/>.
        ''' </summary>
        Private Sub OnSmartSenseEnumerationAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartSenseEnumeration))
            ' The owner is set before EnumerationAdded is raised, so handlers see the entry
            ' attached to this manager. An entry owned by another manager leaves that manager's
            ' collection at this point.
            e.Element.SetEnumerationManager(Me)
            OnEnumerationAdded(New SmartSenseEnumerationEventArgs(e.Element))
        End Sub

        ''' <summary>
        ''' Handles removed <see cref="SmartSenseEnumeration"/>.
        ''' </summary>
        Private Sub OnSmartSenseEnumerationRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartSenseEnumeration))
            ' The event is raised before the owner is cleared, so handlers can still reach the
            ' manager through the removed entry.
            OnEnumerationRemoved(New SmartSenseEnumerationEventArgs(e.Element))
            e.Element.SetEnumerationManager(Nothing)
        End Sub

        ''' <summary>
        ''' Gets the enumeration minimum index.
        ''' </summary>
        Protected Overridable Function GetEnumerationMinimumIndex() As Integer
            Return EnumerationMinimumIndex
        End Function

        ''' <summary>
        ''' Gets the next available <see cref="SmartSenseEnumeration"/> index.
        ''' </summary>
        Protected Function GetNextAvailableEnumerationIndex() As Integer
            ' Indexes run from the minimum to EnumerationMaximumIndex inclusive, which gives 4097
            ' slots with a minimum of 0. The search starts at m_NextEnumerationIndex and wraps to
            ' the minimum, so freed low indexes are reused only after the top has been reached.
            SyncLock m_IndexSyncLock
                'loop from index
                Dim index1 As Integer = m_NextEnumerationIndex
                While index1 <= MaximumNumberOfEnumerations
                    If Not EnumerationExists(index1) Then Exit While
                    index1 += 1
                End While

                'maximum of enumeration reached?
                If index1 > EnumerationMaximumIndex Then
                    'retry looping until index
                    Dim index2 As Integer = GetEnumerationMinimumIndex()
                    ' For example, if next is 10 and 10 through 4096 are taken, this pass scans 0
                    ' through 10. If 3 is free, it returns 3 and next becomes 4.
                    While index2 <= m_NextEnumerationIndex
                        If Not EnumerationExists(index2) Then Exit While
                        index2 += 1
                    End While

                    'no available index?
                    If index2 >= m_NextEnumerationIndex Then Throw New NoMoreSmartSenseEnumerationAvailableException($"No more enumeration available. Maximum is {EnumerationMaximumIndex - GetEnumerationMinimumIndex() + 1}.")

                    'change current enumeration index
                    index1 = index2
                End If

                'increment
                If index1 = EnumerationMaximumIndex Then
                    ' Handing out the top index wraps the cursor back to the minimum.
                    m_NextEnumerationIndex = GetEnumerationMinimumIndex()
                Else
                    m_NextEnumerationIndex = index1 + 1
                End If

                Return index1
            End SyncLock
        End Function

        ''' <summary>
        ''' Gets the <see cref="SmartSenseEnumeration"/> with the specified index.
        ''' </summary>
        Public Function GetEnumeration(ByVal index As Integer) As SmartSenseEnumeration
            ' Returns Nothing when no entry has that index.
            Return m_Enumerations.FirstOrDefault(Function(e As SmartSenseEnumeration) e.Index = index)
        End Function

        ''' <summary>
        ''' Gets the <see cref="SmartSenseEnumeration"/> with the specified full key.
        ''' </summary>
        Public Function GetEnumeration(ByVal fullKey As String) As SmartSenseEnumeration
            ' Keys match ignoring case under invariant rules, so "Foo" and "FOO" name the same
            ' entry.
            Return m_Enumerations.FirstOrDefault(Function(e As SmartSenseEnumeration) String.Equals(e.FullKey, fullKey, StringComparison.InvariantCultureIgnoreCase))
        End Function

        ''' <summary>
        ''' Gets the index of the <see cref="SmartSenseEnumeration"/> with the specified full key.
        ''' </summary>
        Public Function GetEnumerationIndex(ByVal fullKey As String) As Integer
            Dim enumeration As SmartSenseEnumeration = GetEnumeration(fullKey)
            ' A result of -1 means no entry has that key.
            If enumeration Is Nothing Then Return -1

            Return enumeration.Index
        End Function

        ''' <summary>
        ''' Gets the full key of the <see cref="SmartSenseEnumeration"/> with the specified index.
        ''' </summary>
        Public Function GetEnumerationFullKey(ByVal index As Integer) As String
            Dim enumeration As SmartSenseEnumeration = GetEnumeration(index)
            ' An empty string means no entry has that index.
            If enumeration Is Nothing Then Return String.Empty

            Return enumeration.FullKey
        End Function

        ''' <summary>
        ''' Sorts enumerations by full keys.
        ''' </summary>
        Private Function OnSortEnumerationsByFullKey(enumeration1 As Object, enumeration2 As Object) As Integer
            ' Comparer.Default compares strings with the current culture, unlike the invariant,
            ' case-insensitive key lookup.
            Return System.Collections.Comparer.Default.Compare(DirectCast(enumeration1, SmartSenseEnumeration).FullKey, DirectCast(enumeration2, SmartSenseEnumeration).FullKey)
        End Function

        ''' <summary>
        ''' Adds a <see cref="SmartSenseEnumeration"/> with the specified full key.
        ''' </summary>
        Public Overridable Sub AddEnumeration(ByVal fullKey As String)
            Me.AddEnumeration(GetNextAvailableEnumerationIndex, fullKey)
        End Sub

        ''' <summary>
        ''' Overload.
        ''' </summary>
        Public Sub AddEnumeration(index As Integer, fullKey As String)
            ' An occupied index keeps its existing entry, which only takes the new key; no second
            ' entry with that index is created.
            Dim enumeration As SmartSenseEnumeration = Me.GetEnumeration(index)
            If enumeration Is Nothing Then
                enumeration = New SmartSenseEnumeration(index, fullKey)
                Me.AddEnumeration(enumeration)
            Else
                enumeration.ChangeFullKey(fullKey)
            End If
        End Sub

        ''' <summary>
        ''' Adds a <see cref="SmartSenseEnumeration"/>.
        ''' </summary>
        Public Sub AddEnumeration(ByVal enumeration As SmartSenseEnumeration)
            AddEnumeration(enumeration, False)
        End Sub

        ''' <summary>
        ''' Overload.
        ''' </summary>
        Public Overridable Sub AddEnumeration(ByVal enumeration As SmartSenseEnumeration, acquireNextEnumerationIndex As Boolean)
            If acquireNextEnumerationIndex Then
                ' The index is replaced before Add, so the Inserted handler and EnumerationAdded
                ' see the newly acquired index.
                enumeration.ChangeIndex(GetNextAvailableEnumerationIndex)
                m_Enumerations.Add(enumeration)
            Else
                Dim existingEnumeration As SmartSenseEnumeration = Me.GetEnumeration(enumeration.Index)
                ' An entry already at this index is removed first, which raises
                ' EnumerationRemoved, so each index appears once in the collection.
                If existingEnumeration IsNot Nothing Then m_Enumerations.Remove(existingEnumeration)

                m_Enumerations.Add(enumeration)
            End If
        End Sub

        ''' <summary>
        ''' Removes the <see cref="SmartSenseEnumeration"/> with the specified index.
        ''' </summary>
        Public Function RemoveEnumeration(ByVal index As Integer) As Boolean
            Dim enumeration As SmartSenseEnumeration = GetEnumeration(index)
            ' A missing entry counts as already removed and returns True.
            If enumeration Is Nothing Then Return True

            Return RemoveEnumeration(enumeration)
        End Function

        ''' <summary>
        ''' Removes the <see cref="SmartSenseEnumeration"/> with the specified full key.
        ''' </summary>
        Public Function RemoveEnumeration(ByVal fullKey As String) As Boolean
            Dim enumeration As SmartSenseEnumeration = GetEnumeration(fullKey)
            If enumeration Is Nothing Then Return True

            Return RemoveEnumeration(enumeration)
        End Function

        ''' <summary>
        ''' Removes a <see cref="SmartSenseEnumeration"/>.
        ''' </summary>
        Public Function RemoveEnumeration(ByVal enumeration As SmartSenseEnumeration) As Boolean
            ' Removal goes through the collection, whose Removed handler raises EnumerationRemoved
            ' and then detaches the entry from this manager.
            Return m_Enumerations.Remove(enumeration)
        End Function

        ''' <summary>
        ''' Determines whether a <see cref="SmartSenseEnumeration"/> index exists.
        ''' </summary>
        Public Function EnumerationExists(ByVal index As Integer) As Boolean
            Return GetEnumeration(index) IsNot Nothing
        End Function

        ''' <summary>
        ''' Determines whether a <see cref="SmartSenseEnumeration"/> full key exists.
        ''' </summary>
        Public Function EnumerationExists(ByVal fullKey As String) As Boolean
            Return GetEnumeration(fullKey) IsNot Nothing
        End Function

        ''' <summary>
        ''' Gets all system enumerations.
        ''' </summary>
        Public Function GetSystemEnumerations() As List(Of SmartSenseEnumeration)
            Dim enumerations As New List(Of SmartSenseEnumeration)

            ' Only built-in keys that are registered in this manager are returned, sorted by key.
            For Each enumeration As Enumeration In GetGeneralEnumerationManagerSmartSenseGroupEnumerations()
                If Me.EnumerationExists(enumeration.FullKey) Then
                    enumerations.Add(Me.GetEnumeration(enumeration.FullKey))
                End If
            Next

            enumerations.Sort(AddressOf OnSortEnumerationsByFullKey)

            Return enumerations
        End Function

        ''' <summary>
        ''' Register system enumerations.
        ''' </summary>
        Protected Overridable Sub RegisterSystemEnumerations()
            For Each enumeration As Enumeration In GetGeneralEnumerationManagerSmartSenseGroupEnumerations()
                RegisterSystemEnumeration(enumeration.FullKey)
            Next
        End Sub

        ''' <summary>
        ''' Register a system enumeration.
        ''' </summary>
        Private Sub RegisterSystemEnumeration(fullKey As String)
            ' Keys that are already registered are left alone, so repeating the registration
            ' creates no duplicates and changes no indexes.
            If Me.GetEnumeration(fullKey) Is Nothing Then Me.AddEnumeration(fullKey)
        End Sub

        ''' <summary>
        ''' Determines whether a <see cref="SmartSenseEnumeration"/> is a system enumeration.
        ''' </summary>
        Public Shared Function IsSystemEnumeration(enumeration As SmartSenseEnumeration) As Boolean
            Return IsSystemEnumeration(enumeration.FullKey)
        End Function

        ''' <summary>
        ''' Determines whether a full key is a system enumeration.
        ''' </summary>
        Public Shared Function IsSystemEnumeration(fullKey As String) As Boolean
            ' This uses the same case-insensitive comparison as the key lookup and needs no
            ' manager instance.
            Return GetGeneralEnumerationManagerSmartSenseGroupEnumerations().Any(Function(e As Enumeration) String.Equals(e.FullKey, fullKey, StringComparison.InvariantCultureIgnoreCase))
        End Function

#Region "Related Enumerations"

        ''' <summary>
        ''' Name constant for the Smartsense group of enumeration in the <see cref="Model.CustomEnumerations.GeneralEnumerationManager"/>.
        ''' </summary>
        Public Const GeneralEnumerationManagerSmartSenseGroup As String = "BLE Room Device"

        ''' <summary>
        ''' Gets the collection of <see cref="Enumeration"/> in the Smartsense group of the <see cref="Model.CustomEnumerations.GeneralEnumerationManager"/>.
        ''' </summary>
        Protected Shared Function GetGeneralEnumerationManagerSmartSenseGroupEnumerations() As EnumerationCollection
            ' Both registration and IsSystemEnumeration read this group, so a list added to it
            ' becomes built-in for every manager constructed afterwards.
            Return GeneralEnumerationManager.Instance.Groups(GeneralEnumerationManagerSmartSenseGroup).Enumerations
        End Function

#End Region

#End Region

    End Class
End Namespace
