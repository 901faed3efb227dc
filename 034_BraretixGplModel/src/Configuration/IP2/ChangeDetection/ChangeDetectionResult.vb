Imports Braretix.Shared.Collections
Imports Braretix.Shared.Workers

Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Holds the results of an IP2 configuration change.
    ''' </summary>
    Public Class ChangeDetectionResult

        ' Properties.

        ''' <summary>
        ''' Gets the identifier of the changed object.
        ''' </summary>
        Public ReadOnly Property Identifier As ChangeIdentifier

        ''' <summary>
        ''' Gets the info about the change. Can be null if the object was marked as changed but
        ''' no actual change was detected.
        ''' </summary>
        Public ReadOnly Property Change As ChangeInfo


        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="identifier">The identity of the change holder.</param>
        ''' <param name="change">Info about the change (can be null if no change was detected).</param>
        Public Sub New(ByVal identifier As ChangeIdentifier, _
                       ByVal change As ChangeInfo)
            ' Init properties.
            Me.Identifier = identifier
            ' Change may be Nothing. ChangeDetectionResultCollection drops such results unless
            ' KeepItemsWithoutChanges is True.
            Me.Change = change
        End Sub

    End Class

    ''' <summary>
    ''' Change detection result collection (thread-safe).
    ''' </summary>
    Public Class ChangeDetectionResultCollection
        Inherits ThreadSafePowerListProxy(Of ChangeDetectionResult)

        ' Property fields.
        Private m_KeepItemsWithoutChanges As Boolean

        ' Properties.

        ''' <summary>
        ''' Gets or sets whether items without changes should be kept. Default is False.
        ''' When True then all items will be added, even if <see cref="ChangeDetectionResult.Change"/> is Nothing.
        ''' </summary>
        Public Property KeepItemsWithoutChanges As Boolean
            Get
                SyncLock Me.SyncRoot
                    Return Me.m_KeepItemsWithoutChanges
                End SyncLock
            End Get
            Set(ByVal value As Boolean)
                ' Delegated so that the flag change and the purge of results without changes
                ' happen under one lock.
                SetKeepItemsWithoutChanges(value)
            End Set
        End Property

        ' Constructors.

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        Public Sub New()
            MyBase.New(New PowerList(Of ChangeDetectionResult))
        End Sub

        ' Methods.

        Private Function PrepareForItemAddition(ByVal item As ChangeDetectionResult) As Boolean
            ' -1 tells the overload that there is no caller index to adjust.
            Dim noCallerIndex As Integer = -1
            Return Me.PrepareForItemAddition(item, noCallerIndex)
        End Function

        ''' <summary>
        ''' Keeps at most one result per identifier by removing the existing match first. Returns
        ''' True when an item was replaced. The removal happens before ShouldKeepItem is checked. So
        ''' adding a result without changes while they are not kept still deletes the old result.
        ''' </summary>
        Private Function PrepareForItemAddition(ByVal item As ChangeDetectionResult, _
                                                ByRef index As Integer) As Boolean
            SyncLock Me.SyncRoot
                ' Remove existing item with the same identifier (if it exists).
                Dim oldItem As ChangeDetectionResult = Nothing
                Dim oldIndex As Integer = -1
                ' A Nothing identifier matches only an item whose identifier is also Nothing.
                If Me.TryGetItemByIdentifier(item.Identifier, oldItem) Then
                    ' Get the index of the item about to be deleted.
                    oldIndex = Me.IndexOf(oldItem)

                    ' Remove it.
                    Me.Remove(oldItem)
                End If

                ' Update the new item's index (if deleted item was before the new item then we need
                ' to substract 1 because the removal of another item moved following items by one
                ' position).
                If index <> -1 AndAlso _
                   oldIndex <> -1 AndAlso _
                   oldIndex < index Then
                    ' Example: list A,B,C, inserting B' at 2. The old B at 1 is removed, leaving
                    ' A,C, and the index becomes 1. The result is A,B',C.
                    index = index - 1
                End If

                Return oldItem IsNot Nothing
            End SyncLock
        End Function

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As ChangeDetectionResult)
            SyncLock Me.SyncRoot
                ' When the item at index has the same identifier, its removal frees that slot.
                Dim sameSlot As Boolean = ChangeIdentifier.AreEqual(Me.Item(index).Identifier, item.Identifier)

                Me.PrepareForItemAddition(item, index)

                ' Check if we should keep the item.
                If Not Me.ShouldKeepItem(item) Then Return

                If sameSlot Then
                    MyBase.Insert(index, item)
                Else
                    MyBase.SetItem(index, item)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' A replaced result is not kept in place; the new one goes to the end of the list.
        ''' </summary>
        Public Overrides Sub Add(ByVal item As ChangeDetectionResult)
            SyncLock Me.SyncRoot
                ' Remove item with the same identifier (if any).
                Me.PrepareForItemAddition(item)

                ' Check if we should keep the item.
                If Not Me.ShouldKeepItem(item) Then Return

                ' Add new item.
                MyBase.Add(item)
            End SyncLock
        End Sub

        Public Overrides Sub Insert(ByVal index As Integer, ByVal item As ChangeDetectionResult)
            SyncLock Me.SyncRoot
                ' Remove item with the same identifier (if any).
                Me.PrepareForItemAddition(item, index)

                ' Check if we should keep the item.
                If Not Me.ShouldKeepItem(item) Then Return

                ' Insert new item.
                MyBase.Insert(index, item)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Later items with the same identifier win. Only the wrapper is new: Identifier and Change
        ''' are shared with the source results.
        ''' </summary>
        Public Sub Update(ByVal items As IEnumerable(Of ChangeDetectionResult))
            SyncLock Me.SyncRoot
                For Each rs In items
                    Me.Add(New ChangeDetectionResult(rs.Identifier, rs.Change))
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Linear scan returning the first match, so every Add, Insert and SetItem costs O(n)
        ''' before it stores anything.
        ''' </summary>
        Public Function TryGetItemByIdentifier(ByVal identifier As ChangeIdentifier, _
                                               ByRef item As ChangeDetectionResult) As Boolean
            SyncLock Me.SyncRoot
                For Each resource As ChangeDetectionResult In Me
                    If ChangeIdentifier.AreEqual(identifier, resource.Identifier) Then
                        item = resource
                        Return True
                    End If
                Next

                ' Identifier not found.
                item = Nothing
                Return False
            End SyncLock
        End Function

        Private Sub SetKeepItemsWithoutChanges(ByVal value As Boolean)
            SyncLock Me.SyncRoot
                ' No-op when unchanged, so no purge runs twice.
                If Me.m_KeepItemsWithoutChanges = value Then Return

                Me.m_KeepItemsWithoutChanges = value

                ' Switching back to True does not restore results that were already dropped.
                If value = False Then
                    ' Removes items without changes.
                    Me.RemoveItemsWithoutChanges()
                End If
            End SyncLock
        End Sub

        Private Sub RemoveItemsWithoutChanges()
            SyncLock Me.SyncRoot
                For Each detectionResult In Me
                    If detectionResult.Change Is Nothing Then
                        Me.Remove(detectionResult)
                    End If
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Called while SyncRoot is held. KeepItemsWithoutChanges locks SyncRoot again, which works
        ''' because SyncLock is reentrant on the same thread.
        ''' </summary>
        Private Function ShouldKeepItem(ByVal item As ChangeDetectionResult) As Boolean
            If item.Change Is Nothing AndAlso _
               Not Me.KeepItemsWithoutChanges Then
                Return False
            Else
                Return True
            End If
        End Function

    End Class
End Namespace
