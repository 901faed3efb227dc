' Keeps the points of a trend log in a main list. In linked mode every valid point is kept sorted
' by X, with no two points sharing an X. Every point added through AddPoint is also spliced into a
' doubly linked Previous/Next chain ordered by X, and that chain runs across three lists: the main
' list, InvalidItems and ReceivedLogPointsWhilePausing. GetMaximumXItem finds where the chain ends
' by looking at the tail of each list. The IList members read and write only the main list. The
' list's insert and remove events are raised again with this collection as sender. In unlinked
' mode points are just appended.
Imports Braretix.Win.Tools
Namespace Graphics.TrendLog

Public Class DataPointCollection
    Implements IList(Of LogPoint)

    ''' <summary>
    ''' Backs the indexer, Count, enumeration and every other IList member, and the forwarding
    ''' handlers below listen to its events.
    ''' </summary>
    Private WithEvents m_Items As New Braretix.Shared.Collections.PowerList(Of LogPoint)
    Private m_SyncRoot As Object
    ''' <summary>
    ''' Holds points whose Invalid flag was set when AddPoint ran. These points are still linked
    ''' into the chain, but Count, the indexer and enumeration leave them out.
    ''' </summary>
    Private m_InvalidItems As New Braretix.Shared.Collections.PowerList(Of LogPoint)
    ''' <summary>
    ''' Within this class only Clear and GetMaximumXItem use this list, the latter so that a point
    ''' arriving later links after these points.
    ''' </summary>
    Private m_ReceivedLogPointsWhilePausing As New List(Of LogPoint)
    Private m_Name As String = String.Empty
    ''' <summary>
    ''' When True, AddPoint neither links nor sorts. The public constructor forces True, while
    ''' subclasses choose through the protected constructor.
    ''' </summary>
    Private m_NoRelationship As Boolean = False

    Public Property NoRelationship As Boolean
        Get
            Return m_NoRelationship
        End Get
        Protected Set(value As Boolean)
            m_NoRelationship = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Friend ReadOnly Property ReceivedLogPointsWhilePausing As List(Of LogPoint)
        Get
            Return m_ReceivedLogPointsWhilePausing
        End Get
    End Property

    Protected ReadOnly Property Items As Braretix.Shared.Collections.PowerList(Of LogPoint)
        Get
            Return m_Items
        End Get
    End Property

    Public ReadOnly Property InvalidItems As Braretix.Shared.Collections.PowerList(Of LogPoint)
        Get
            Return m_InvalidItems
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As LogPoint Implements IList(Of LogPoint).Item
        Get
            Return m_Items(index)
        End Get
        Set(ByVal value As LogPoint)
            m_Items(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Each handler passes on the same args object it received, so any change a subscriber makes to
    ''' it lands on the object the list raised.
    ''' </summary>
    Private Sub m_Items_Inserted(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of LogPoint)) Handles m_Items.Inserted
        RaiseEvent Inserted(Me, e)
    End Sub

    Private Sub m_Items_Inserting(sender As Object, e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of LogPoint)) Handles m_Items.Inserting
        RaiseEvent Inserting(Me, e)
    End Sub

    Private Sub m_Items_Removed(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of LogPoint)) Handles m_Items.Removed
        RaiseEvent Removed(Me, e)
    End Sub

    Private Sub m_Items_Removing(sender As Object, e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of LogPoint)) Handles m_Items.Removing
        RaiseEvent Removing(Me, e)
    End Sub

    ''' <summary>
    ''' Linking runs before routing, so invalid points and points later rejected as duplicates are
    ''' spliced into the chain first. Any exception is logged through Manager.Logger and swallowed,
    ''' so callers get no error.
    ''' </summary>
    Protected Friend Sub AddPoint(ByVal item As LogPoint) Implements ICollection(Of LogPoint).Add
        Try
            If Not NoRelationship Then SetRelationship(item)
            If item.Invalid Then 'The item is invaid 
                InvalidItems.Add(item)
            ElseIf NoRelationship Then   'The log has no relationship with points .
                Items.Add(item)
            Else    'The item is valid and log has relationship with points 
                AddPointWithSorting(item)
            End If
        Catch ex As Exception
            Manager.Logger.Error("An error occured while adding a series point.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the slot from the ends first and binary-searches only the middle. For example, with X
    ''' 1,3,5,7,9,11 a new X of 6 is neither before 1 nor at or after 11, so GetInsertIndex returns
    ''' 2 (X 5) and the point goes in at index 3.
    ''' </summary>
    Protected Sub AddPointWithSorting(ByVal item As LogPoint)
        Dim insertIndex As Integer = -1
        If Items.Count = 0 OrElse Items(0).X > item.X Then
            insertIndex = 0
        ElseIf Items(Items.Count - 1).X <= item.X Then
            insertIndex = Items.Count
        Else
            insertIndex = GetInsertIndex(item.X, 0, Items.Count - 1) + 1
        End If
        ' A point whose X equals its predecessor's X is dropped, so X stays unique. For example,
        ' with X 1,3,5 a new X of 5 gets insertIndex 3, finds X 5 at index 2 and is rejected.
        If insertIndex > 0 AndAlso Items(insertIndex - 1).X = item.X Then
            ' The rejected point is unlinked from the chain SetRelationship put it in.
            If Not NoRelationship Then
                If item.Previous IsNot Nothing Then item.Previous.Next = item.Next
                If item.Next IsNot Nothing Then item.Next.Previous = item.Previous
            End If
            Return
        End If
        Items.Insert(insertIndex, item)
    End Sub

    ''' <summary>
    ''' Returns the highest index in the inclusive range whose X is &lt;= value, and relies on Items
    ''' being sorted by X. While the span is 4 or more it halves the range and keeps the split index
    ''' in the chosen half. It then scans the last few entries backwards and returns -1 if none
    ''' qualifies. For example, for value 6 over X 1,3,5,7,9,11: split index 2 has X 5 &lt; 6, so it
    ''' searches 2..5, scans down and returns 2.
    ''' </summary>
    Private Function GetInsertIndex(ByVal value As Single, ByVal startIndex As Integer, ByVal endIndex As Integer) As Integer
        If endIndex - startIndex < 4 Then
            For index As Integer = endIndex To startIndex Step -1
                If Items(index).X <= value Then Return index
            Next
        Else
            Dim splitIndex As Integer = startIndex + (endIndex - startIndex) \ 2
            If Items(splitIndex).X < value = True Then
                Return GetInsertIndex(value, splitIndex, endIndex)
            Else
                Return GetInsertIndex(value, startIndex, splitIndex)
            End If

        End If
        Return -1
    End Function

    ''' <summary>
    ''' Walks back from the highest-X point until it reaches one whose X is not above the new
    ''' point's X, then links the new point after it. For example, with a chain 2→4→8, a new X of 5
    ''' passes 8, stops at 4 and becomes 4→5→8. If every X is larger, the new point becomes the
    ''' head.
    ''' </summary>
    Protected Sub SetRelationship(item As LogPoint)
        Dim pt As LogPoint = GetMaximumXItem()
        If pt Is Nothing Then Return
        While pt.X > item.X
            If pt.Previous Is Nothing Then
                item.Next = pt
                pt.Previous = item
                Return
            End If
            pt = pt.Previous
        End While
        ' Because the walk stops on an equal X, a point with the same X is linked after the
        ' existing one.
        item.Next = pt.Next
        If pt.Next IsNot Nothing Then pt.Next.Previous = item
        pt.Next = item
        item.Previous = pt
    End Sub

    ''' <summary>
    ''' Uses the last element of each list as that list's candidate and returns Nothing when all
    ''' three lists are empty. The comparisons are strict, so on a tie the candidate from the
    ''' earlier list wins.
    ''' </summary>
    Protected Function GetMaximumXItem() As LogPoint
        Dim pt As LogPoint = Nothing
        If Items.Count > 0 Then
            pt = Items(Items.Count - 1)
        End If
        If InvalidItems.Count > 0 Then
            If pt Is Nothing OrElse InvalidItems(InvalidItems.Count - 1).X > pt.X Then
                pt = InvalidItems(InvalidItems.Count - 1)
            End If
        End If
        If ReceivedLogPointsWhilePausing.Count > 0 Then
            If pt Is Nothing OrElse ReceivedLogPointsWhilePausing(ReceivedLogPointsWhilePausing.Count - 1).X > pt.X Then
                pt = ReceivedLogPointsWhilePausing(ReceivedLogPointsWhilePausing.Count - 1)
            End If
        End If
        Return pt
    End Function


    ''' <summary>
    ''' Appends directly, with no linking, no invalid routing and no duplicate check. When
    ''' requested, a single sort with Manager.OnSortLogPoints runs after all items are added.
    ''' </summary>
    Protected Sub AddRange(ByVal items As List(Of LogPoint), ByVal sorting As Boolean)
        For Each item As LogPoint In items
            m_Items.Add(item)
        Next
        If sorting Then
            m_Items.Sort(AddressOf Manager.OnSortLogPoints)
        End If
    End Sub

    ''' <summary>
    ''' Empties all three lists but leaves the Previous/Next links of the removed points as they
    ''' were.
    ''' </summary>
    Public Overridable Sub Clear() Implements ICollection(Of LogPoint).Clear
        m_Items.Clear()
        m_ReceivedLogPointsWhilePausing.Clear()
        m_InvalidItems.Clear()
    End Sub

    ''' <summary>
    ''' Contains, CopyTo, Count, Remove, IndexOf and enumeration see only the main list, not
    ''' InvalidItems or the paused points.
    ''' </summary>
    Public Function Contains(ByVal item As LogPoint) As Boolean Implements ICollection(Of LogPoint).Contains
        Return m_Items.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As LogPoint, ByVal arrayIndex As Integer) Implements ICollection(Of LogPoint).CopyTo
        m_Items.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of LogPoint).Count
        Get
            Return m_Items.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of LogPoint).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(ByVal item As LogPoint) As Boolean Implements ICollection(Of LogPoint).Remove
        Return m_Items.Remove(item)
    End Function

    Public Function GetEnumerator1() As IEnumerator(Of LogPoint) Implements IEnumerable(Of LogPoint).GetEnumerator
        Return m_Items.GetEnumerator
    End Function

    Public Function IndexOf(ByVal item As LogPoint) As Integer Implements IList(Of LogPoint).IndexOf
        Return m_Items.IndexOf(item)
    End Function

    ''' <summary>
    ''' Insert, RemoveAt and the indexer setter act on the main list directly, so they keep neither
    ''' the X order nor the chain.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal item As LogPoint) Implements IList(Of LogPoint).Insert
        m_Items.Insert(index, item)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of LogPoint).RemoveAt
        m_Items.RemoveAt(index)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Items.GetEnumerator
    End Function


    Public Event Inserting(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of LogPoint))
    Public Event Inserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of LogPoint))
    Public Event Removing(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of LogPoint))
    Public Event Removed(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of LogPoint))

    ''' <summary>
    ''' Converts each main-list point through GetDrawingPoint. An empty collection yields a
    ''' zero-length array, because result(-1) declares no elements.
    ''' </summary>
    Public Function ToArray() As PointF()
        Dim result(Count - 1) As PointF
        For i As Integer = 0 To Count - 1
            result(i) = Me(i).GetDrawingPoint
        Next
        Return result
    End Function


    Protected Sub New(ByVal noRelationship As Boolean)
        Me.NoRelationship = noRelationship
    End Sub
    Public Sub New()
        Me.NoRelationship = True
    End Sub
    ''' <summary>
    ''' Returns True when none of the first count points has X above value. For example, with X
    ''' 1,4,9 and value 5, count 2 gives True and count 3 gives False. Because Items(i) is read
    ''' directly, count may not exceed Count.
    ''' </summary>
    Public Function CheckValidation(ByVal count As Integer, ByVal value As Integer) As Boolean
        If count = 0 Then
            Return True
        End If

        For i As Integer = 0 To count - 1
            If Items(i).X > value Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' For example, a collection named Flow returns "Flow (Log)" when it is a Log. With no name it
    ''' falls back to the default type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(Name) Then
            Return MyBase.ToString
        Else
            Return String.Format("{0} ({1})", Name, TypeName(Me))
        End If
    End Function
End Class
End Namespace
