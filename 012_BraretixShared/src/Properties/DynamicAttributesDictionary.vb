' Keeps one DynamicAttributeCollection per key, creating it the first time attributes are added or
' changed for that key and dropping it again once a removal or change leaves it empty. Every read
' or write of the inner dictionary happens under a single lock object. The EntryCreated,
' EntryAdded and EntryRemoved events are raised after that lock is released. The optional
' attribute-type predicate is handed to each collection the class creates and pushed to every
' stored collection when it is replaced. The public attribute overloads only wrap a delegate and
' pass it to a few private helpers, which find, create or clean up the key's collection around the
' call.
Namespace Properties
#Region "Dependency properties"

#End Region
#Region "Class"
    ''' <summary>
    ''' Implements IDictionary over an inner Dictionary. Adding by indexer or by KeyValuePair
    ''' replaces an existing key, while Add(key, value) throws on a duplicate. Entries are also
    ''' added and removed implicitly by the attribute methods.
    ''' </summary>
    Public Class DynamicAttributesDictionary(Of TKey)
        Implements IDictionary(Of TKey, DynamicAttributeCollection)

#Region "Properties"
        ''' <summary>
        ''' Holds the key-to-collection map. It is only read or written while holding m_Lock, except
        ''' in the Keys, Values, Count and indexer-get members.
        ''' </summary>
        Private ReadOnly m_Entries As New Dictionary(Of TKey, DynamicAttributeCollection)

        ''' <summary>
        ''' Exposed through Lock. RemoveEntryIfEmpty takes a collection's own lock before this one.
        ''' </summary>
        Private ReadOnly m_Lock As New Object

        ''' <summary>
        ''' Stays Nothing when the parameterless constructor is used, and is passed unchanged to
        ''' each new DynamicAttributeCollection.
        ''' </summary>
        Private m_SupportedAttributeTypePredicate As Predicate(Of Type)

        Public ReadOnly Property SupportedAttributeTypePredicate As Predicate(Of Type)
            Get
                Return m_SupportedAttributeTypePredicate
            End Get
        End Property

#End Region

#Region "Construction and destruction"
        Sub New()
        End Sub

        Sub New(supportedAttributeTypePredicate As Predicate(Of Type))
            Me.New
            m_SupportedAttributeTypePredicate = supportedAttributeTypePredicate
        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' Compares delegates by reference, so passing the instance already stored does nothing.
        ''' Passing any other instance, including Nothing, replaces the predicate and pushes it to
        ''' every collection currently stored.
        ''' </summary>
        Public Sub SetSupportedAttributeTypePredicate(predicate As Predicate(Of Type))
            If m_SupportedAttributeTypePredicate IsNot predicate Then
                Dim oldPredicate As Predicate(Of Type) = m_SupportedAttributeTypePredicate
                m_SupportedAttributeTypePredicate = predicate
                OnSupportedAttributeTypePredicateChanged(oldPredicate, predicate)
            End If
        End Sub


        Private Sub OnSupportedAttributeTypePredicateChanged(oldPredicate As Predicate(Of Type), newPredicate As Predicate(Of Type))
            PropagateSupportedAttributeTypePredicate(newPredicate)
        End Sub

        ''' <summary>
        ''' Runs under the dictionary lock so the set of entries cannot change while the new
        ''' predicate is applied. Collections added later by GetOrCreateEntryCollection read the
        ''' field again through CreateEntry.
        ''' </summary>
        Private Sub PropagateSupportedAttributeTypePredicate(predicate As Predicate(Of Type))
            SyncLock Lock
                For Each entry In m_Entries
                    entry.Value.SetSupportedAttributeTypePredicate(predicate)
                Next
            End SyncLock
        End Sub


        ''' <summary>
        ''' Raises EntryCreated before the collection is inserted. If GetOrCreateEntryCollection
        ''' then finds that another thread stored a collection for the key first, this one is
        ''' discarded, so EntryCreated can fire for a collection that never receives an EntryAdded.
        ''' </summary>
        Private Function CreateEntry(key As TKey) As DynamicAttributeCollection
            Dim coll As New DynamicAttributeCollection(SupportedAttributeTypePredicate)
            OnEntryCreated(New DynamicAttributesDictionaryEntryEventArgs(Of TKey)(key, coll))
            Return coll
        End Function

        Private Sub OnEntryCreated(e As DynamicAttributesDictionaryEntryEventArgs(Of TKey))
            RaiseEvent EntryCreated(Me, e)
        End Sub

        ''' <summary>
        ''' Backs the indexer setter and Add(KeyValuePair). It replaces any existing collection,
        ''' then raises EntryRemoved for the old collection followed by EntryAdded for the new one.
        ''' Setting the same instance again still raises both events for that instance, because the
        ''' old and new values are then the same object.
        ''' </summary>
        Private Sub AddEntry(key As TKey, collection As DynamicAttributeCollection)
            If collection Is Nothing Then Throw New ArgumentNullException(String.Format("{0}", "collection"), String.Format("{0} argument cannot be null.", "collection"))
            Dim existingCollection As DynamicAttributeCollection = Nothing
            SyncLock Lock
                m_Entries.TryGetValue(key, existingCollection)
                m_Entries(key) = collection
            End SyncLock
            If existingCollection IsNot Nothing Then
                OnEntryRemoved(New DynamicAttributesDictionaryEntryEventArgs(Of TKey)(key, existingCollection))
            End If
            OnEntryAdded(New DynamicAttributesDictionaryEntryEventArgs(Of TKey)(key, collection))
        End Sub

        Private Sub OnEntryAdded(e As DynamicAttributesDictionaryEntryEventArgs(Of TKey))
            RaiseEvent EntryAdded(Me, e)
        End Sub

        ''' <summary>
        ''' Takes a snapshot under the lock and removes each key outside it, so every entry raises
        ''' its own EntryRemoved. Keys added after the snapshot survive the call.
        ''' </summary>
        Private Sub ClearEntries()
            Dim entries As List(Of KeyValuePair(Of TKey, DynamicAttributeCollection))
            SyncLock Lock
                entries = m_Entries.ToList
            End SyncLock
            For Each en In entries
                RemoveEntry(en.Key)
            Next
        End Sub

        ''' <summary>
        ''' Returns True and raises EntryRemoved only when the key was present.
        ''' </summary>
        Private Function RemoveEntry(key As TKey) As Boolean
            Dim collection As DynamicAttributeCollection = Nothing
            SyncLock Lock
                If m_Entries.TryGetValue(key, collection) Then
                    m_Entries.Remove(key)
                End If
            End SyncLock
            If collection IsNot Nothing Then
                OnEntryRemoved(New DynamicAttributesDictionaryEntryEventArgs(Of TKey)(key, collection))
                Return True
            End If
            Return False
        End Function

        Private Sub OnEntryRemoved(e As DynamicAttributesDictionaryEntryEventArgs(Of TKey))
            RaiseEvent EntryRemoved(Me, e)
        End Sub


        ''' <summary>
        ''' The lock is held only for the lookup. The returned collection can be removed from the
        ''' dictionary right after the method returns.
        ''' </summary>
        Private Function TryGetEntryCollection(key As TKey, ByRef collection As DynamicAttributeCollection) As Boolean
            Dim hasEntry As Boolean
            SyncLock Lock
                hasEntry = m_Entries.TryGetValue(key, collection)
            End SyncLock
            Return hasEntry
        End Function

        ''' <summary>
        ''' Checks first, creates the collection outside the lock so EntryCreated handlers never run
        ''' with the dictionary locked, then checks again under the lock. The Return inside SyncLock
        ''' releases the lock and hands back the collection another thread stored in the meantime.
        ''' </summary>
        Private Function GetOrCreateEntryCollection(key As TKey) As DynamicAttributeCollection
            Dim collection As DynamicAttributeCollection = Nothing
            If TryGetEntryCollection(key, collection) Then
                Return collection
            Else
                collection = CreateEntry(key)
                Dim existingCollection As DynamicAttributeCollection = Nothing
                SyncLock Lock
                    If m_Entries.TryGetValue(key, existingCollection) Then Return existingCollection
                    m_Entries.Add(key, collection)
                End SyncLock
                OnEntryAdded(New DynamicAttributesDictionaryEntryEventArgs(Of TKey)(key, collection))
                Return collection
            End If
        End Function

        ''' <summary>
        ''' Called after a collection was seen empty outside the dictionary lock, so it checks again
        ''' under both locks. Example: thread A empties key K's collection, thread B then adds an
        ''' attribute to that same collection, and Count is now 1, so nothing is removed. The
        ''' identity check likewise keeps a collection that replaced this one under K.
        ''' </summary>
        Private Sub RemoveEntryIfEmpty(key As TKey, collection As DynamicAttributeCollection)
            Dim isRemoved As Boolean = False
            Dim currentCollection As DynamicAttributeCollection = Nothing
            SyncLock collection.Lock
                SyncLock Lock
                    If collection.Count = 0 AndAlso m_Entries.TryGetValue(key, currentCollection) AndAlso currentCollection Is collection Then
                        isRemoved = m_Entries.Remove(key)
                    End If
                End SyncLock
            End SyncLock
            If isRemoved Then
                OnEntryRemoved(New DynamicAttributesDictionaryEntryEventArgs(Of TKey)(key, collection))
            End If
        End Sub


        ''' <summary>
        ''' A missing key yields False without creating an entry.
        ''' </summary>
        Private Function InvokeEntryHasAttribute(key As TKey, checkDelegate As Func(Of DynamicAttributeCollection, Boolean)) As Boolean
            Dim collection As DynamicAttributeCollection = Nothing
            If Not TryGetEntryCollection(key, collection) Then
                Return False
            Else
                Return checkDelegate.Invoke(collection)
            End If
        End Function

        ''' <summary>
        ''' A missing key yields Nothing, which for a value type T is its default value. No entry is
        ''' created.
        ''' </summary>
        Public Function InvokeEntryGetAttribute(Of T)(key As TKey, getDelegate As Func(Of DynamicAttributeCollection, T)) As T
            Dim collection As DynamicAttributeCollection = Nothing
            If Not TryGetEntryCollection(key, collection) Then
                Return Nothing
            Else
                Return getDelegate.Invoke(collection)
            End If
        End Function

        ''' <summary>
        ''' Always returns a new list, empty for a missing key. Callers can therefore modify the
        ''' result without affecting the stored collection.
        ''' </summary>
        Public Function InvokeEntryGetAttributes(Of T)(key As TKey, getDelegate As Func(Of DynamicAttributeCollection, IEnumerable(Of T))) As List(Of T)
            Dim result As New List(Of T)
            Dim collection As DynamicAttributeCollection = Nothing
            If Not TryGetEntryCollection(key, collection) Then
                Return result
            Else
                result.AddRange(getDelegate.Invoke(collection))
                Return result
            End If
        End Function

        ''' <summary>
        ''' Creates the entry before the delegate runs and never checks for emptiness afterwards.
        ''' Adding an empty sequence therefore leaves an empty collection stored under the key.
        ''' </summary>
        Private Sub InvokeEntryAttributeAddition(key As TKey, addDelegate As Action(Of DynamicAttributeCollection))
            Dim collection As DynamicAttributeCollection = GetOrCreateEntryCollection(key)
            addDelegate.Invoke(collection)
        End Sub

        ''' <summary>
        ''' A missing key is a no-op, so removal never creates an entry.
        ''' </summary>
        Private Sub InvokeEntryAttributeRemoval(key As TKey, removeDelegate As Action(Of DynamicAttributeCollection))
            Dim collection As DynamicAttributeCollection = Nothing
            If TryGetEntryCollection(key, collection) Then
                Dim isEmptied As Boolean = False
                ' The delegate and the count check run under the collection's own lock, so the
                ' count reflects this removal and not a later addition from another thread. The
                ' entry itself is removed afterwards only if it is still empty.
                SyncLock collection.Lock
                    removeDelegate.Invoke(collection)
                    isEmptied = collection.Count = 0
                End SyncLock
                ' The emptied flag was read after the collection lock was released, so
                ' RemoveEntryIfEmpty repeats the check before removing anything.
                If isEmptied Then
                    'If after removal no more attrbute exists in the entry collection,
                    ' remove the entry (or associate attribute collection) from this dictionary
                    RemoveEntryIfEmpty(key, collection)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates the entry if absent, so changes on an unknown key work. Example: if the changes
        ''' on a new key leave nothing, the sequence is EntryCreated, EntryAdded, then EntryRemoved
        ''' for the same collection.
        ''' </summary>
        Public Sub InvokeEntryAttributeChange(key As TKey, changeDelegate As Action(Of DynamicAttributeCollection))
            Dim collection As DynamicAttributeCollection = GetOrCreateEntryCollection(key)
            Dim isEmptied As Boolean = False
            SyncLock collection.Lock
                changeDelegate.Invoke(collection)
                isEmptied = collection.Count = 0
            End SyncLock
            If isEmptied Then
                'If after change operation no more attrbute exists in the entry collection,
                ' remove the entry (or associate attribute collection) from this dictionary
                RemoveEntryIfEmpty(key, collection)
            End If
        End Sub


        Public Function HasAttribute(key As TKey, attributeType As Type) As Boolean
            Return InvokeEntryHasAttribute(key, Function(coll) coll.HasAttribute(attributeType))
        End Function

        Public Function HasAttribute(key As TKey, attributeType As Type, inherit As Boolean) As Boolean
            Return InvokeEntryHasAttribute(key, Function(coll) coll.HasAttribute(attributeType, inherit))
        End Function

        Public Function HasAttribute(key As TKey, attributeType As Type, inherit As Boolean, checkBooleanAttributeValue As Boolean) As Boolean
            Return InvokeEntryHasAttribute(key, Function(coll) coll.HasAttribute(attributeType, inherit, checkBooleanAttributeValue))
        End Function

        Public Function HasAttribute(Of T)(key As TKey) As Boolean
            Return InvokeEntryHasAttribute(key, Function(coll) coll.HasAttribute(Of T)())
        End Function

        ''' <summary>
        ''' Passes True for checkBooleanAttributeValue, matching the default chosen by this
        ''' overload.
        ''' </summary>
        Public Function HasAttribute(Of T)(key As TKey, inherit As Boolean) As Boolean
            Return InvokeEntryHasAttribute(key, Function(coll) coll.HasAttribute(Of T)(inherit, True))
        End Function

        Public Function HasAttribute(Of T)(key As TKey, inherit As Boolean, checkBooleanAttributeValue As Boolean) As Boolean
            Return InvokeEntryHasAttribute(key, Function(coll) coll.HasAttribute(Of T)(inherit, checkBooleanAttributeValue))
        End Function


        Public Function GetAttribute(key As TKey, attributeType As Type) As Attribute
            Return InvokeEntryGetAttribute(key, Function(coll) coll.GetAttribute(attributeType))
        End Function

        Public Function GetAttribute(key As TKey, attributeType As Type, inherit As Boolean) As Attribute
            Return InvokeEntryGetAttribute(key, Function(coll) coll.GetAttribute(attributeType, inherit))
        End Function

        ''' <summary>
        ''' For a missing key the result is Nothing, or the default value of a value type T.
        ''' </summary>
        Public Function GetAttribute(Of T)(key As TKey) As T
            Return InvokeEntryGetAttribute(key, Function(coll) coll.GetAttribute(Of T)())
        End Function

        Public Function GetAttribute(Of T)(key As TKey, inherit As Boolean) As T
            Return InvokeEntryGetAttribute(key, Function(coll) coll.GetAttribute(Of T)(inherit))
        End Function

        Public Function GetAttributes(key As TKey, attributeType As Type) As List(Of Attribute)
            Return InvokeEntryGetAttributes(key, Function(coll) coll.GetAttributes(attributeType))
        End Function

        Public Function GetAttributes(key As TKey, attributeType As Type, inherit As Boolean) As List(Of Attribute)
            Return InvokeEntryGetAttributes(key, Function(coll) coll.GetAttributes(attributeType, inherit))
        End Function

        Public Function GetAttributes(Of T)(key As TKey) As List(Of T)
            Return InvokeEntryGetAttributes(key, Function(coll) coll.GetAttributes(Of T)())
        End Function

        Public Function GetAttributes(Of T)(key As TKey, inherit As Boolean) As List(Of T)
            Return InvokeEntryGetAttributes(key, Function(coll) coll.GetAttributes(Of T)(inherit))
        End Function


        ''' <summary>
        ''' Wraps the single attribute in a one-element array so the collection's sequence-based
        ''' AddAttributes is used.
        ''' </summary>
        Public Sub AddAttribute(key As TKey, attr As Attribute)
            InvokeEntryAttributeAddition(key, Sub(coll) coll.AddAttributes({attr}))
        End Sub

        Public Sub AddAttribute(key As TKey, attr As Attribute, overwrite As Boolean)
            InvokeEntryAttributeAddition(key, Sub(coll) coll.AddAttributes({attr}, overwrite))
        End Sub

        Public Sub AddAttributes(key As TKey, attrs As IEnumerable(Of Attribute))
            InvokeEntryAttributeAddition(key, Sub(coll) coll.AddAttributes(attrs))
        End Sub

        Public Sub AddAttributes(key As TKey, attrs As IEnumerable(Of Attribute), overwrite As Boolean)
            InvokeEntryAttributeAddition(key, Sub(coll) coll.AddAttributes(attrs, overwrite))
        End Sub


        ''' <summary>
        ''' Each removal overload goes through InvokeEntryAttributeRemoval, so a key whose
        ''' collection becomes empty is removed from the dictionary.
        ''' </summary>
        Public Sub RemoveAttribute(key As TKey, attr As Attribute)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttribute(attr))
        End Sub

        Public Sub RemoveAttribute(key As TKey, attributeType As Type)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttribute(attributeType))
        End Sub

        Public Sub RemoveAttribute(Of T)(key As TKey)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttribute(Of T)())
        End Sub

        Public Sub RemoveAttribute(key As TKey, attributeType As Type, inherit As Boolean)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttribute(attributeType, inherit))
        End Sub

        Public Sub RemoveAttribute(Of T)(key As TKey, inherit As Boolean)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttribute(Of T)(inherit))
        End Sub

        Public Sub RemoveAttributes(key As TKey, attributeType As Type)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttributes(attributeType))
        End Sub

        Public Sub RemoveAttributes(key As TKey, attributeType As Type, inherit As Boolean)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttributes(attributeType, inherit))
        End Sub

        Public Sub RemoveAttributes(Of T)(key As TKey)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttributes(Of T)())
        End Sub

        Public Sub RemoveAttributes(Of T)(key As TKey, inherit As Boolean)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttributes(Of T)(inherit))
        End Sub

        Public Sub RemoveAttributes(key As TKey, attributeTypes As IEnumerable(Of Type), inherit As Boolean)
            InvokeEntryAttributeRemoval(key, Sub(coll) coll.RemoveAttributes(attributeTypes, inherit))
        End Sub


        ''' <summary>
        ''' Unlike the removal methods, this creates the key's entry first. See
        ''' InvokeEntryAttributeChange.
        ''' </summary>
        Public Sub ChangeAttributes(key As TKey, changes As AttributeChangeCollection)
            InvokeEntryAttributeChange(key, Sub(coll) coll.ChangeAttributes(changes))
        End Sub


        ''' <summary>
        ''' None of the members that raise these events holds the dictionary lock at that point, so
        ''' handlers may call back into this dictionary.
        ''' </summary>
        Public Event EntryCreated(sender As Object, e As DynamicAttributesDictionaryEntryEventArgs(Of TKey))
        Public Event EntryAdded(sender As Object, e As DynamicAttributesDictionaryEntryEventArgs(Of TKey))
        Public Event EntryRemoved(sender As Object, e As DynamicAttributesDictionaryEntryEventArgs(Of TKey))


        ''' <summary>
        ''' Returns the inner dictionary's live key view without taking the lock.
        ''' </summary>
        Public ReadOnly Property Keys As ICollection(Of TKey) Implements IDictionary(Of TKey, DynamicAttributeCollection).Keys
            Get
                Return m_Entries.Keys
            End Get
        End Property

        ''' <summary>
        ''' Live view of the inner dictionary's values, read without the lock.
        ''' </summary>
        Public ReadOnly Property Values As ICollection(Of DynamicAttributeCollection) Implements IDictionary(Of TKey, DynamicAttributeCollection).Values
            Get
                Return m_Entries.Values
            End Get
        End Property

        ''' <summary>
        ''' Read without the lock, so it may be stale while other threads add or remove entries.
        ''' </summary>
        Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).Count
            Get
                Return m_Entries.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).IsReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Get throws for a missing key instead of creating an entry. Set replaces the entry
        ''' through AddEntry, and Nothing throws ArgumentNullException there.
        ''' </summary>
        Default Public Property Item(key As TKey) As DynamicAttributeCollection Implements IDictionary(Of TKey, DynamicAttributeCollection).Item
            Get
                Return m_Entries(key)
            End Get
            Set(value As DynamicAttributeCollection)
                AddEntry(key, value)
            End Set
        End Property


        ''' <summary>
        ''' Lets outside code make several operations atomic with respect to the dictionary.
        ''' RemoveEntryIfEmpty takes a collection's lock before this one, so holding this lock and
        ''' then taking a collection's lock acquires them in the opposite order.
        ''' </summary>
        Public ReadOnly Property Lock As Object
            Get
                Return m_Lock
            End Get
        End Property

#End Region

#Region "IDictionary"
        Public Function ContainsKey(key As TKey) As Boolean Implements IDictionary(Of TKey, DynamicAttributeCollection).ContainsKey
            Dim collection As DynamicAttributeCollection = Nothing
            Return TryGetEntryCollection(key, collection)
        End Function

        ''' <summary>
        ''' A duplicate key makes the inner Add throw before any event is raised. Use the indexer to
        ''' replace an existing entry.
        ''' </summary>
        Public Sub Add(key As TKey, value As DynamicAttributeCollection) Implements IDictionary(Of TKey, DynamicAttributeCollection).Add
            If value Is Nothing Then Throw New ArgumentNullException(String.Format("{0}", "value"), String.Format("{0} argument cannot be null.", "value"))
            SyncLock Lock
                m_Entries.Add(key, value)
            End SyncLock
            OnEntryAdded(New DynamicAttributesDictionaryEntryEventArgs(Of TKey)(key, value))
        End Sub

        Public Function Remove(key As TKey) As Boolean Implements IDictionary(Of TKey, DynamicAttributeCollection).Remove
            Return RemoveEntry(key)
        End Function

        Public Function TryGetValue(key As TKey, ByRef value As DynamicAttributeCollection) As Boolean Implements IDictionary(Of TKey, DynamicAttributeCollection).TryGetValue
            Return TryGetEntryCollection(key, value)
        End Function


        ''' <summary>
        ''' Goes through AddEntry, so unlike Add(key, value) an existing key is replaced, with
        ''' EntryRemoved and EntryAdded raised.
        ''' </summary>
        Public Sub Add(item As KeyValuePair(Of TKey, DynamicAttributeCollection)) Implements ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).Add
            AddEntry(item.Key, item.Value)
        End Sub

        Public Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).Clear
            ClearEntries()
        End Sub

        ''' <summary>
        ''' Matches only when the stored collection is the very same instance. An equal but
        ''' different collection gives False.
        ''' </summary>
        Public Function Contains(item As KeyValuePair(Of TKey, DynamicAttributeCollection)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).Contains
            Dim collection As DynamicAttributeCollection = Nothing
            If TryGetEntryCollection(item.Key, collection) Then
                Return item.Value Is collection
            Else
                Return False
            End If
        End Function

        Public Sub CopyTo(array() As KeyValuePair(Of TKey, DynamicAttributeCollection), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).CopyTo
            SyncLock Lock
                DirectCast(m_Entries, ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection))).CopyTo(array, arrayIndex)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Removes the key only when the pair's value is the stored instance, as judged by
        ''' Contains.
        ''' </summary>
        Public Function Remove(item As KeyValuePair(Of TKey, DynamicAttributeCollection)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).Remove
            If Not Contains(item) Then Return False
            Return RemoveEntry(item.Key)
        End Function


        ''' <summary>
        ''' Copies the entries to a list under the lock and enumerates the copy. Later changes
        ''' neither appear in the iteration nor make it throw.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, DynamicAttributeCollection)) Implements IEnumerable(Of KeyValuePair(Of TKey, DynamicAttributeCollection)).GetEnumerator
            SyncLock Lock
                Return m_Entries.ToList.AsEnumerable.GetEnumerator
            End SyncLock
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function


#End Region

    End Class
#End Region
End Namespace
