' Wraps an existing PowerList so that its item reads, edits and sorts run inside a SyncLock on the
' origin's SyncRoot, and exposes it through IList(Of T), IList and ISortable(Of T). Each member
' forwards to the origin. Compound operations such as RemoveRange, AddRange, InsertRange and
' MoveItemToIndex by item hold the lock across all their steps, and rely on SyncLock being
' re-entrant when they call the proxy's own locked members. The origin's Inserting, Inserted,
' Removing, Removed and Moved events are caught through WithEvents and raised again with the proxy
' as sender. Non-generic IList members forward to their generic counterparts.
Namespace Collections
    Public Class ThreadSafePowerListProxy(Of T)
        Implements IList(Of T), IList
        Implements ISortable(Of T)

#Region " IList(Of T) / IList "

        ''' <summary>
        ''' Declared WithEvents so that assigning it in the constructor wires up the Handles methods
        ''' at the end of the class.
        ''' </summary>
        Private WithEvents m_Origin As PowerList(Of T)

        Public ReadOnly Property Origin As PowerList(Of T)
            Get
                Return m_Origin
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean _
                           Implements ICollection(Of T).IsReadOnly,
                                      IList.IsReadOnly
            Get
                Return m_Origin.IsReadOnly
            End Get
        End Property

        Private ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return DirectCast(m_Origin, IList).IsFixedSize
            End Get
        End Property

        ''' <summary>
        ''' Taken from the origin, so this proxy, any other proxy over the same PowerList, and code
        ''' that locks that list's SyncRoot directly all contend for one lock.
        ''' </summary>
        Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return DirectCast(m_Origin, ICollection).SyncRoot
            End Get
        End Property

        ''' <summary>
        ''' Constant True, reflecting that the list members below take SyncRoot themselves.
        ''' </summary>
        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection.Count, ICollection(Of T).Count
            Get
                SyncLock SyncRoot
                    Return m_Origin.Count
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Both indexers go through GetItem and SetItem, so overriding those two changes typed and
        ''' untyped access alike.
        ''' </summary>
        Public Property Item(index As Integer) As T Implements IList(Of T).Item
            Get
                Return GetItem(index)
            End Get
            Set(item As T)
                SetItem(index, item)
            End Set
        End Property

        ''' <summary>
        ''' Object-typed indexer for IList; the setter's value is converted to T when passed to
        ''' SetItem, which fails at run time for a value that is not a T.
        ''' </summary>
        Private Property Item1(index As Integer) As Object Implements IList.Item
            Get
                Return GetItem(index)
            End Get
            Set(item As Object)
                SetItem(index, item)
            End Set
        End Property

#End Region


#Region " Properties "

        ''' <summary>
        ''' This and the settings below are stored on the origin, so changing one here changes it
        ''' for every user of that PowerList.
        ''' </summary>
        Public Property Capacity As Integer
            Get
                Return m_Origin.Capacity
            End Get
            Set(value As Integer)
                m_Origin.Capacity = value
            End Set
        End Property

        Public Property AllowNullValues As Boolean
            Get
                Return m_Origin.AllowNullValues
            End Get
            Set(value As Boolean)
                m_Origin.AllowNullValues = value
            End Set
        End Property

        Public Property ThrowExceptionOnNullValues As Boolean
            Get
                Return m_Origin.ThrowExceptionOnNullValues
            End Get
            Set(value As Boolean)
                m_Origin.ThrowExceptionOnNullValues = value
            End Set
        End Property

        Public Property AllowMultipleInstances As Boolean
            Get
                Return m_Origin.AllowMultipleInstances
            End Get
            Set(value As Boolean)
                m_Origin.AllowMultipleInstances = value
            End Set
        End Property

        Public Property UseLegacySortAlgorithm As Boolean
            Get
                Return m_Origin.UseLegacySortAlgorithm
            End Get
            Set(value As Boolean)
                m_Origin.UseLegacySortAlgorithm = value
            End Set
        End Property

        ''' <summary>
        ''' Raised by the handlers at the end of the class whenever the origin raises the matching
        ''' event.
        ''' </summary>
        Public Event Inserting(sender As Object, e As CancelPowerListEventArgs(Of T))
        Public Event Inserted(sender As Object, e As PowerListEventArgs(Of T))
        Public Event Removing(sender As Object, e As CancelPowerListEventArgs(Of T))
        Public Event Removed(sender As Object, e As PowerListEventArgs(Of T))
        Public Event Moved(sender As Object, e As PowerListMoveEventArgs(Of T))

#End Region


#Region " Constructor "

        ''' <summary>
        ''' The proxy holds no items of its own; all list state stays in origin.
        ''' </summary>
        Public Sub New(origin As PowerList(Of T))
            m_Origin = origin
        End Sub

#End Region


#Region " Methods "

        Protected Overridable Function GetItem(index As Integer) As T
            SyncLock SyncRoot
                Return m_Origin(index)
            End SyncLock
        End Function

        Protected Overridable Sub SetItem(index As Integer, item As T)
            SyncLock SyncRoot
                m_Origin(index) = item
            End SyncLock
        End Sub

        Public Overridable Sub Clear() _
               Implements ICollection(Of T).Clear,
                          IList.Clear
            SyncLock SyncRoot
                m_Origin.Clear()
            End SyncLock
        End Sub

        Public Sub FastClear()
            SyncLock SyncRoot
                m_Origin.FastClear()
            End SyncLock
        End Sub

        Public Overridable Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
            SyncLock SyncRoot
                Return m_Origin.Remove(item)
            End SyncLock
        End Function

        ''' <summary>
        ''' IList.Remove has no result, so the Boolean from Remove is dropped; value is converted to
        ''' T on the call.
        ''' </summary>
        Private Sub Remove1(value As Object) Implements IList.Remove
            Remove(value)
        End Sub

        Public Overridable Sub RemoveAt(index As Integer) _
               Implements IList(Of T).RemoveAt,
                          IList.RemoveAt
            SyncLock SyncRoot
                m_Origin.RemoveAt(index)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Removes from the last index down to the first so that each removal leaves the lower,
        ''' still-pending indices in place; for index 2 and count 3 it removes 4, then 3, then 2.
        ''' Each step goes through the overridable RemoveAt, which re-enters the lock already held
        ''' here. A count of zero or less runs no iterations.
        ''' </summary>
        Public Sub RemoveRange(index As Integer, count As Integer)
            SyncLock SyncRoot
                For current As Integer = index + count - 1 To index Step -1
                    RemoveAt(current)
                Next
            End SyncLock
        End Sub

        Public Sub TrimExcess()
            SyncLock SyncRoot
                m_Origin.TrimExcess()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Overridable, and AddRange and Add1 both call it, so an override applies to them too.
        ''' </summary>
        Public Overridable Sub Add(item As T) _
               Implements ICollection(Of T).Add
            SyncLock SyncRoot
                m_Origin.Add(item)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Returns the count taken before the add, as required by IList.Add, or -1 when the list
        ''' rejected the item. Both happen under one lock, so no other add can come in between.
        ''' </summary>
        Private Function Add1(item As Object) As Integer Implements IList.Add
            SyncLock SyncRoot
                Dim count As Integer = Me.Count
                Add(item)
                Return If(Me.Count > count, count, -1)
            End SyncLock
        End Function

        ''' <summary>
        ''' Holding the lock across the loop keeps other proxy callers from interleaving their
        ''' changes with these adds; items is enumerated while the lock is held.
        ''' </summary>
        Public Sub AddRange(items As IEnumerable(Of T))
            SyncLock SyncRoot
                For Each item As T In items
                    Add(item)
                Next
            End SyncLock
        End Sub

        Public Overridable Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
            SyncLock SyncRoot
                m_Origin.Insert(index, item)
            End SyncLock
        End Sub

        Private Sub Insert1(index As Integer, item As Object) Implements IList.Insert
            Insert(index, item)
        End Sub

        ''' <summary>
        ''' Inserting A, B, C at index 1 leaves them at 1, 2 and 3 in their original order, because
        ''' index advances after each insert that made the list grow.
        ''' </summary>
        Public Sub InsertRange(index As Integer, items As IEnumerable(Of T))
            SyncLock SyncRoot
                For Each item As T In items
                    Dim count As Integer = m_Origin.Count
                    Insert(index, item)
                    ' A rejected or cancelled item takes no place, so the next one keeps the index.
                    If m_Origin.Count > count Then index += 1
                Next
            End SyncLock
        End Sub

        Public Overridable Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
            SyncLock SyncRoot
                Return m_Origin.Contains(item)
            End SyncLock
        End Function

        Private Function Contains1(item As Object) As Boolean Implements IList.Contains
            Return Contains(item)
        End Function

        Public Overridable Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
            SyncLock SyncRoot
                Return m_Origin.IndexOf(item)
            End SyncLock
        End Function

        Private Function IndexOf1(item As Object) As Integer Implements IList.IndexOf
            Return IndexOf(item)
        End Function

        ''' <summary>
        ''' Looks up the index and moves within one lock hold, so the item cannot shift between the
        ''' lookup and the move.
        ''' </summary>
        Public Sub MoveItemToIndex(item As T, index As Integer)
            SyncLock SyncRoot
                MoveItemToIndex(IndexOf(item), index)
            End SyncLock
        End Sub

        Public Sub MoveItemToIndex(currentIndex As Integer, newIndex As Integer)

            SyncLock SyncRoot
                m_Origin.MoveItemToIndex(currentIndex, newIndex)
            End SyncLock
        End Sub

        Public Sub ExchangeItems(item1 As T, item2 As T)

            SyncLock SyncRoot
                m_Origin.ExchangeItems(item1, item2)
            End SyncLock
        End Sub

        Public Sub ExchangeItems(itemIndex1 As Integer, itemIndex2 As Integer)

            SyncLock SyncRoot
                m_Origin.ExchangeItems(itemIndex1, itemIndex2)
            End SyncLock
        End Sub

        ''' <summary>
        ''' The untyped array is cast with DirectCast, so an Array that cannot be cast to T() raises
        ''' InvalidCastException.
        ''' </summary>
        Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            SyncLock SyncRoot
                m_Origin.CopyTo(DirectCast(array, T()), index)
            End SyncLock
        End Sub

        Public Sub CopyTo(array As T(), index As Integer) Implements ICollection(Of T).CopyTo
            SyncLock SyncRoot
                m_Origin.CopyTo(array, index)
            End SyncLock
        End Sub

        ''' <summary>
        ''' The lock is held only while ToList runs; the caller enumerates that result afterwards,
        ''' so iterating does not hold the lock.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of T) _
               Implements IEnumerable(Of T).GetEnumerator
            SyncLock SyncRoot
                Return m_Origin.ToList.GetEnumerator
            End SyncLock
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region


#Region " ISortable(Of T) "

        Public Sub Sort() Implements ISortable(Of T).Sort
            SyncLock SyncRoot
                m_Origin.Sort()
            End SyncLock
        End Sub

        Public Sub Sort(comparer As IComparer(Of T)) Implements ISortable(Of T).Sort
            SyncLock SyncRoot
                m_Origin.Sort(comparer)
            End SyncLock
        End Sub

        Public Sub Sort(comparison As Comparison(Of T)) _
               Implements ISortable(Of T).Sort

            SyncLock SyncRoot
                m_Origin.Sort(comparison)
            End SyncLock
        End Sub

        Public Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of T)) _
               Implements ISortable(Of T).Sort

            SyncLock SyncRoot
                m_Origin.Sort(index, count, comparer)
            End SyncLock
        End Sub

#End Region


#Region " Events "

        ''' <summary>
        ''' Each handler raises the proxy's event with Me as sender, so subscribers see the proxy
        ''' rather than the inner list, and hands e on unchanged. Handlers run on whichever thread
        ''' raised the origin's event.
        ''' </summary>
        Protected Overridable Sub OnInserting(sender As Object, e As CancelPowerListEventArgs(Of T)) Handles m_Origin.Inserting
            RaiseEvent Inserting(Me, e)
        End Sub

        Protected Overridable Sub OnInserted(sender As Object, e As PowerListEventArgs(Of T)) Handles m_Origin.Inserted
            RaiseEvent Inserted(Me, e)
        End Sub

        Protected Overridable Sub OnRemoving(sender As Object, e As CancelPowerListEventArgs(Of T)) Handles m_Origin.Removing
            RaiseEvent Removing(Me, e)
        End Sub

        Protected Overridable Sub OnRemoved(sender As Object, e As PowerListEventArgs(Of T)) Handles m_Origin.Removed
            RaiseEvent Removed(Me, e)
        End Sub

        Protected Overridable Sub OnMoved(sender As Object, e As PowerListMoveEventArgs(Of T)) Handles m_Origin.Moved
            RaiseEvent Moved(Me, e)
        End Sub

#End Region

    End Class
End Namespace
