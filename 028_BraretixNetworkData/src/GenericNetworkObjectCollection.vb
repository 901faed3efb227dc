''' <summary>
''' A collection of network objects of different types.
''' </summary>
Public Class GenericNetworkObjectCollection(Of T As INetworkObject)
    Inherits NetworkObjectCollection
    Implements IList(Of T)

    ''' <summary>
    ''' Add and FastAdd consult this owner to validate children when it is an
    ''' IChildObjectCollectionManager.
    ''' </summary>
    Private m_Owner As INetworkObject
    Private m_UserFriendlyCollectionName As String
    Private m_ChildType As Type
    ''' <summary>
    ''' m_Loaded becomes True after the first completed Load. m_Loading is True only while the
    ''' loader runs, so calls that come back into the collection during loading do not start a
    ''' second load.
    ''' </summary>
    Private m_Loaded As Boolean
    Private m_Loading As Boolean

    ''' <summary>
    ''' Returns the specified item by its <paramref name="index"/>.
    ''' </summary>
    ''' <param name="index">An item must be contained in the range of the collection (for instance, 
    ''' between 0 and Count-1).</param>
    ''' <value>A network object.</value>
    Default Public Shadows ReadOnly Property Item(index As Integer) As T
        Get
            ' Unlike the IList(Of T) indexer, this read goes straight to the base list without
            ' calling Load.
            Return DirectCast(MyBase.Item(index), T)
        End Get
    End Property

    Private Property IList_Item(index As Integer) As T Implements IList(Of T).Item
        Get
            Load()
            Return CType(List(index), T)
        End Get
        Set(value As T)
            ' Items cannot be replaced in place. Callers must Remove and then Add, so that both
            ' the removed and the added events fire.
            Throw New NotSupportedException("Cannot change an object by this property. Remove the old one and add the new one after.")
        End Set
    End Property

    ''' <summary>
    ''' Returns the item whose name ends with the specified name.
    ''' </summary>
    ''' <param name="name">A <see cref="String"/>.</param>
    ''' <value>A <see cref="INetworkObject"/>.</value>
    Default Public Shadows ReadOnly Property Item(name As String) As T
        Get
            ' Returns the first child whose Name equals name under VB's = comparison, or Nothing
            ' when none matches. The collection is loaded before the search.
            Load()
            For Each child As INetworkObject In Me
                If child.Name = name Then
                    Return DirectCast(child, T)
                End If
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Returns the item whose name ends with the specified name.
    ''' </summary>
    ''' <param name="name">A <see cref="String"/>.</param>
    ''' <param name="caseSensitive"><c>True</c> if the search must be case sensitive, <c>False</c> otherwise.</param>
    ''' <value>A <see cref="INetworkObject"/>.</value>
    Public Function GetItem(name As String, caseSensitive As Boolean) As T
        Load()
        If caseSensitive Then
            Return Me(name)
        End If
        For Each child As INetworkObject In Me
            ' The case-insensitive match uses the current culture, so results can differ between
            ' cultures. The case-sensitive branch reuses the name indexer.
            If String.Equals(name, child.Name, StringComparison.CurrentCultureIgnoreCase) Then
                Return DirectCast(child, T)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The number of objects in the collection.
    ''' </summary>
    ''' <value>An <see cref="Integer"/>.</value>
    Public Overrides ReadOnly Property Count As Integer Implements ICollection(Of T).Count
        Get
            Load()
            Return List.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the <see cref="ICollection(Of T)" /> is read-only.
    ''' </summary>
    ''' <value><c>True</c> if the <see cref="ICollection(Of T)" /> is read-only, <c>False</c> otherwise.</value>
    Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return List.IsReadOnly
        End Get
    End Property


    ''' <summary>
    ''' Whether or not the collection is loaded.
    ''' </summary>
    ''' <value><c>True</c> if the collection is loaded, <c>False</c> otherwise.</value>
    Public ReadOnly Property Loaded As Boolean
        Get
            Return m_Loaded
        End Get
    End Property

    ''' <summary>
    ''' Whether or not the collection is loadable.
    ''' </summary>
    ''' <value><c>True</c> if the collection is loadable, <c>False</c> otherwise.</value>
    Public ReadOnly Property Loadable As Boolean
        Get
            ' Loading is possible only when a loader is set and its Enabled flag is on. Otherwise
            ' Load still marks the collection loaded and leaves it as filled so far.
            If m_CollectionLoader Is Nothing OrElse Not m_CollectionLoader.Enabled Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ChildType As Type
        Get
            Return m_ChildType
        End Get
    End Property

    Public Overrides ReadOnly Property UserFriendlyName As String
        Get
            Return m_UserFriendlyCollectionName
        End Get
    End Property

    ''' <summary>
    ''' the owning object.
    ''' </summary>
    ''' <value>A network object.</value>
    Public ReadOnly Property Owner As INetworkObject
        Get
            Return m_Owner
        End Get
    End Property

    Private m_CollectionLoader As INetworkObjectCollectionLoader

    ''' <summary>
    ''' The loader.
    ''' </summary>
    ''' <value>An <see cref="INetworkObjectCollectionLoader"/>.</value>
    Public Property CollectionLoader As INetworkObjectCollectionLoader
        Get
            Return m_CollectionLoader
        End Get
        Set(value As INetworkObjectCollectionLoader)
            m_CollectionLoader = value
        End Set
    End Property

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(owner As INetworkObject)
        Me.New(owner, String.Empty)
    End Sub

    Public Sub New(owner As INetworkObject, userFriendlyCollectionName As String)
        Me.New(owner, userFriendlyCollectionName, Nothing)
    End Sub

    Public Sub New(owner As INetworkObject, userFriendlyCollectionName As String, loader As INetworkObjectCollectionLoader)
        m_Owner = owner
        ' ChildType is fixed to T at construction.
        m_ChildType = GetType(T)
        m_UserFriendlyCollectionName = userFriendlyCollectionName
        m_CollectionLoader = loader
    End Sub

    Public Sub Load()

        ' This unlocked check is a fast path for the common already-loaded case. The repeat check
        ' inside the lock covers another thread finishing the load while this one waited.
        If m_Loaded Then
            Exit Sub
        End If

        SyncLock Me
            ' If the loader adds through Add, that calls Contains and so calls Load again on the
            ' same thread. SyncLock is re-entrant, so this flag is what makes the nested call
            ' return at once instead of loading again.
            If m_Loading Then
                Exit Sub
            End If

            If m_Loaded Then
                Exit Sub
            End If

            m_Loading = True
            Try
                If Loadable Then
                    m_CollectionLoader.LoadCollection(Of T)(Me)
                End If
            Finally
                ' If LoadCollection throws, the flag is still cleared but m_Loaded stays False, so
                ' the next access retries the load.
                m_Loading = False
            End Try
            m_Loaded = True
        End SyncLock

    End Sub

    Public Sub Add(item As T) Implements ICollection(Of T).Add
        ' Contains loads the collection first, so the duplicate check sees loaded items. An item
        ' already present is ignored silently.
        If Not Me.Contains(item) Then

            ' When the owner manages child collections it can veto an item. A vetoed item is
            ' dropped without an event or an exception.
            If TypeOf Me.Owner Is IChildObjectCollectionManager Then
                If Not Me.Owner Is Nothing AndAlso DirectCast(Me.Owner, IChildObjectCollectionManager).IsChildValidInCollection(Of T)(Me, item) Then
                    MyBase.List.Add(item)
                    OnNetworkObjectAdded(New NetworkObjectEventArgs(item))
                End If
            Else
                MyBase.List.Add(item)
                OnNetworkObjectAdded(New NetworkObjectEventArgs(item))
            End If
        End If
    End Sub

    Public Sub FastAdd(item As T)

        ' Skips the Contains check, so it neither triggers a load nor filters duplicates. Owner
        ' validation and the added event still apply.
        If TypeOf Me.Owner Is IChildObjectCollectionManager Then
            If Not Me.Owner Is Nothing AndAlso DirectCast(Me.Owner, IChildObjectCollectionManager).IsChildValidInCollection(Me, item) Then
                MyBase.List.Add(item)
                OnNetworkObjectAdded(New NetworkObjectEventArgs(item))
            End If
        Else
            MyBase.List.Add(item)
            OnNetworkObjectAdded(New NetworkObjectEventArgs(item))
        End If

    End Sub

    Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
        ' Insert rejects duplicates but, unlike Add, does not ask the owner to validate the item.
        If Not Contains(item) Then
            MyBase.List.Insert(index, item)
            OnNetworkObjectAdded(New NetworkObjectEventArgs(item))
        End If
    End Sub

    Public Sub Clear() Implements ICollection(Of T).Clear
        ' An unloaded collection is left alone rather than loaded just to be emptied.
        If Not m_Loaded Then Exit Sub
        ' Removing from the last index down keeps the lower indices valid. Each removal goes
        ' through Remove and raises NetworkObjectRemoved, so three items give three events, for
        ' indices 2, 1 and 0.
        For index As Integer = Count - 1 To 0 Step -1
            Dim removedItem = Me(index)
            RemoveAt(index)
        Next
    End Sub

    Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
        ' The removed event fires only when the item was present. A missing item just returns
        ' False.
        If Contains(item) Then
            MyBase.List.Remove(item)
            OnNetworkObjectRemoved(New NetworkObjectEventArgs(item))
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt
        Remove(Me(index))
    End Sub

    Public Overrides Sub Reinitialize()

        ' A loader that also manages collections repopulates the collection itself. Otherwise the
        ' items are cleared one by one, each with a removal event. Either way the collection ends
        ' up marked unloaded, so the next Load runs the loader again.
        If TypeOf Me.m_CollectionLoader Is INetworkObjectCollectionManager Then
            Dim ret As Boolean = DirectCast(Me.m_CollectionLoader, INetworkObjectCollectionManager).ReinitializeCollection(Of T)(Me)
            m_Loaded = Not ret
            m_Loaded = False
        Else
            Clear()
            m_Loaded = False
        End If

    End Sub

    Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
        Load()
        Return List.Contains(item)
    End Function

    Public Function Contains(name As String) As Boolean
        Load()
        ' Goes through the name indexer and its = comparison, not through the culture-aware
        ' case-insensitive search.
        Return Me(name) IsNot Nothing
    End Function

    Public Function Contains(name As String, caseSensitive As Boolean) As Boolean
        Load()
        Return GetItem(name, caseSensitive) IsNot Nothing
    End Function

    Public Sub CopyTo(array As T(), arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        Load()
        List.CopyTo(array, arrayIndex)
    End Sub

    Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
        Load()
        Return List.IndexOf(item)
    End Function

    Public Function ToArray() As T()
        ' Count loads the collection before the array is sized. For an empty collection the upper
        ' bound is -1, which gives a zero-length array.
        Dim result(Count - 1) As T
        For index As Integer = 0 To Count - 1
            result(index) = DirectCast(MyBase.List.Item(index), T)
        Next
        Return result
    End Function


    Public Overrides Function GetEnumerator() As IEnumerator
        ' Unlike the generic enumerator, this one walks the internal ArrayList directly, so
        ' changing the collection while iterating makes that enumerator throw.
        Load()
        Return List.GetEnumerator()
    End Function

    Private Function GenericGetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Dim result As List(Of T) = New List(Of T)
        ' AddRange treats Me as an ICollection(Of T) and copies through Count and CopyTo, both of
        ' which load. The generic enumerator walks this copy, so changing the collection during a
        ' For Each does not affect it.
        result.AddRange(Me)
        Return result.GetEnumerator()
    End Function

End Class
