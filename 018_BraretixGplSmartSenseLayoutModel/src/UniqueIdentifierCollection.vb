''' <summary>
''' Stores a set of integer ids compactly as an ordered list of inclusive UniqueIdentifierRange
''' blocks, so {0,1,2,5} is held as [0-2],[5-5]. Add either merges a new id into a neighbouring
''' range or inserts a single-id range. Remove trims or splits the range holding the id. Together
''' they keep the list sorted and disjoint, with at least one free id between ranges. Contains,
''' FindNextUnused and enumeration walk the list in order and depend on that. GetNextUnused combines
''' FindNextUnused with Add to reserve an id in one call.
''' </summary>
Public Class UniqueIdentifierCollection
    Implements ICollection(Of Integer)

#Region "Private Fields"

    Private m_Ranges As New List(Of UniqueIdentifierRange)

#End Region

#Region "Public Properties"

#Region "ICollection(Of Integer) Properties"

    Public ReadOnly Property Count As Integer Implements ICollection(Of Integer).Count
        Get
            ' Sums range sizes, so it costs one pass over the ranges rather than the ids;
            ' [0-2],[5-5] gives 3 + 1 = 4.
            Return m_Ranges.Sum(Function(r) r.Count)
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of Integer).IsReadOnly
        Get
            Return False
        End Get
    End Property

#End Region

#End Region

#Region "Public Methods"

#Region "ICollection(Of Integer) Methods"

    Public Sub Add(id As Integer) Implements ICollection(Of Integer).Add
        Dim previousRange As UniqueIdentifierRange = Nothing
        Dim nextRange As UniqueIdentifierRange = Nothing

        ' Stops at the first range starting above id; previousRange ends as the last range below
        ' id and nextRange as the first above it.
        For Each range In m_Ranges
            If (id >= range.Start AndAlso id <= range.End) Then
                Throw New ArgumentException($"The identifier {id} already exists", NameOf(id))
            ElseIf (id < range.Start) Then
                nextRange = range
                Exit For
            Else
                previousRange = range
            End If
        Next

        Select Case True
            ' there is both a previous and a next range...
            Case previousRange IsNot Nothing AndAlso nextRange IsNot Nothing
                ' Extends whichever neighbour touches id. With [0-2],[4-6], adding 3 sets previous
                ' End to 3 and next Start to 3, and the check below then merges them into [0-6].
                If (previousRange.End = id - 1) Then
                    previousRange.End = id
                End If
                If (nextRange.Start = id + 1) Then
                    nextRange.Start = id
                End If

                ' The ends are equal only when both neighbours were extended to id, so the two
                ' ranges are joined and the next one is dropped.
                If (previousRange.End = nextRange.Start) Then
                    previousRange.End = nextRange.End
                    m_Ranges.Remove(nextRange)
                ElseIf (previousRange.End <> id AndAlso nextRange.Start <> id) Then
                    m_Ranges.Insert(m_Ranges.IndexOf(nextRange), New UniqueIdentifierRange(id))
                End If

                ' there is a previous range but no next
            Case previousRange IsNot Nothing AndAlso nextRange Is Nothing
                If (previousRange.End = id - 1) Then
                    previousRange.End = id
                Else
                    ' No range follows, so appending keeps the list sorted.
                    m_Ranges.Add(New UniqueIdentifierRange(id))
                End If

                ' there is a next range but no previous
            Case previousRange Is Nothing AndAlso nextRange IsNot Nothing
                If (nextRange.Start = id + 1) Then
                    nextRange.Start = id
                Else
                    ' Inserted before the first range to keep the order, as when adding 0 to
                    ' [5-6].
                    m_Ranges.Insert(m_Ranges.IndexOf(nextRange), New UniqueIdentifierRange(id))
                End If

                ' there is no previous nor next range
            Case Else
                ' The list was empty.
                m_Ranges.Add(New UniqueIdentifierRange(id))
        End Select
    End Sub

    Public Sub Clear() Implements ICollection(Of Integer).Clear
        m_Ranges.Clear()
    End Sub

    Public Function Remove(id As Integer) As Boolean Implements ICollection(Of Integer).Remove
        Dim hitRange As UniqueIdentifierRange = Nothing
        ' Scans every range without stopping early; at most one range can hold id because ranges
        ' are disjoint.
        For Each range In m_Ranges
            If (id >= range.Start AndAlso id <= range.End) Then
                hitRange = range
            End If
        Next

        Dim result As Boolean

        If (hitRange Is Nothing) Then
            result = False
        ElseIf (hitRange.Start = hitRange.End) Then
            m_Ranges.Remove(hitRange)
            result = True
        ElseIf (hitRange.Start = id) Then
            hitRange.Start += 1
            result = True
        ElseIf (hitRange.End = id) Then
            hitRange.End -= 1
            result = True
        Else
            ' The id is in the middle, so the range is split. The left part is built from the old
            ' Start before Start moves; removing 3 from [0-6] leaves [0-2],[4-6].
            m_Ranges.Insert(m_Ranges.IndexOf(hitRange), New UniqueIdentifierRange(hitRange.Start, id - 1))
            hitRange.Start = id + 1
            result = True
        End If

        Return result
    End Function

    Public Function Contains(id As Integer) As Boolean Implements ICollection(Of Integer).Contains
        For Each range In m_Ranges
            If (id >= range.Start AndAlso id <= range.End) Then
                Return True
            ElseIf (id < range.Start) Then
                Return False
            End If
        Next

        Return False
    End Function

    Public Sub CopyTo(array() As Integer, arrayIndex As Integer) Implements ICollection(Of Integer).CopyTo
        If (array Is Nothing) Then
            Throw New ArgumentNullException(NameOf(array), "Array is null.")
        End If

        If (arrayIndex < 0) Then
            Throw New ArgumentOutOfRangeException(NameOf(array), "Array index is less than 0.")
        End If

        ' Checked against Count, so the copy loop below can write every id within the array
        ' bounds.
        If (Count > array.Length - arrayIndex) Then
            Throw New ArgumentException("The number of elements in the source is greater than the available space from arrayIndex to the end of the destination array.",
                                        NameOf(arrayIndex))
        End If

        Dim i As Integer = 0
        For Each identifier In EnumerateIdentifiers()
            array(arrayIndex + i) = identifier

            i += 1
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
        Return EnumerateIdentifiers().GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return EnumerateIdentifiers().GetEnumerator()
    End Function

#End Region

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Yields ids in ascending order, range by range; CopyTo and both enumerators share it.
    ''' </summary>
    Private Iterator Function EnumerateIdentifiers() As IEnumerable(Of Integer)
        For Each range In m_Ranges
            For id = range.Start To range.End
                Yield id
            Next
        Next
    End Function

#End Region

#Region "Public Methods"

    Public Function FindNextUnused(startId As Integer) As Integer
        Dim previousRange As UniqueIdentifierRange = Nothing

        For Each range In m_Ranges
            ' Finds the last range starting at or before startId.
            If (startId < range.Start) Then
                Exit For
            Else
                previousRange = range
            End If
        Next

        If (previousRange IsNot Nothing) Then
            ' The id just past that range is free because ranges never touch; with [0-2],[5-5] and
            ' startId 0, the result is 3.
            Return previousRange.End + 1
        End If

        ' No range starts at or before startId, so startId itself is returned; for example, 0 when
        ' the first range is [2-4].
        Return startId
    End Function

    Public Function GetNextUnused(startId As Integer) As Integer
        Dim next_ = FindNextUnused(startId)

        ' Reserves the id so the next call moves on; FindNextUnused alone reserves nothing.
        Add(next_)

        Return next_
    End Function

#End Region

End Class
