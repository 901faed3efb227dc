' Reorders a list of special events in place by ascending EventPriority, keeping events of equal
' priority in their original relative order. Each event is wrapped with its starting index, the
' wrappers are sorted with this class as the comparer, and the caller's list is then cleared and
' refilled from them.
Namespace Model.Data
''' <summary>
''' Sorts by ascending priority. Ties keep their original list order because the position is used as
''' a tiebreaker.
''' </summary>
Public Class SpecialEventSortHelper
    Implements IComparer(Of SpecialEventSortHelper.SortItem)

#Region "Methods"
#Region "IComparer"
    ''' <summary>
    ''' Private, but still called through the IComparer passed to List.Sort.
    ''' </summary>
    Private Function Compare(ByVal sortItemX As SortItem, ByVal sortItemY As SortItem) As Integer Implements IComparer(Of SpecialEventSortHelper.SortItem).Compare

        ' Delegates to SortItem.CompareTo so the ordering rule lives in one place.
        Return sortItemX.CompareTo(sortItemY)

    End Function
#End Region

    ''' <summary>
    ''' Changes the list passed in and returns nothing; an empty list stays empty. For example,
    ''' priorities 3, 1, 3 at indices 0, 1, 2 come out as 1 (index 1), 3 (index 0), 3 (index 2).
    ''' </summary>
    Public Sub Sort(ByVal specialEventList As List(Of SpecialEvent))

        Dim sortItemList As List(Of SpecialEventSortHelper.SortItem) = New List(Of SpecialEventSortHelper.SortItem)()
        Dim specialEventListIndex As Integer = 0

        For Each eventItem As SpecialEvent In specialEventList
            ' The index is taken before sorting, so it records each event's original position.
            sortItemList.Add(New SortItem(eventItem, specialEventListIndex))
            specialEventListIndex += 1
        Next

        ' List.Sort is not stable, so CompareTo's index tiebreak is what preserves the order of
        ' equal priorities.
        sortItemList.Sort(Me)

        ' Clearing happens only after the sort, when every event is held by a wrapper.
        specialEventList.Clear()

        For Each item As SortItem In sortItemList
            specialEventList.Add(item.SpecialEvent)
        Next

    End Sub

#End Region

#Region "Nested Types"

    ''' <summary>
    ''' Pairs an event with its original list index so ties can be broken by position.
    ''' </summary>
    Private Class SortItem
        Implements IComparable(Of SortItem)

#Region "Properties"

        Private m_SpecialEvent As SpecialEvent

        Public ReadOnly Property SpecialEvent As SpecialEvent
            Get
                Return m_SpecialEvent
            End Get
        End Property

        Private m_SpecialEventListIndex As Integer

        Public ReadOnly Property SpecialEventListIndex As Integer
            Get
                Return m_SpecialEventListIndex
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal eventItem As SpecialEvent, ByVal listIndex As Integer)
            m_SpecialEvent = eventItem
            m_SpecialEventListIndex = listIndex
        End Sub

#End Region

#Region "Methods"
#Region "IComparable"

        Public Function CompareTo(ByVal otherItem As SpecialEventSortHelper.SortItem) As Integer Implements IComparable(Of SpecialEventSortHelper.SortItem).CompareTo

            ' Priority decides first; a lower value sorts earlier.
            If (Me.SpecialEvent.EventPriority < otherItem.SpecialEvent.EventPriority) Then
                Return -1
            ElseIf (Me.SpecialEvent.EventPriority > otherItem.SpecialEvent.EventPriority) Then
                Return 1
            ElseIf (Me.SpecialEventListIndex < otherItem.SpecialEventListIndex) Then
                Return -1
            ElseIf (Me.SpecialEventListIndex > otherItem.SpecialEventListIndex) Then
                Return 1
            Else
                ' Indices are distinct within one Sort call, so zero comes back only when an item
                ' is compared with itself.
                Return 0
            End If

        End Function
#End Region
#End Region

    End Class

#End Region

End Class
End Namespace
