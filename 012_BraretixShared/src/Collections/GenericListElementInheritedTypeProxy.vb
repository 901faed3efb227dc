' Exposes an IList(Of TInheritor) as an IList(Of TInherited) without copying it. Every member
' forwards to the wrapped list, so changes made through either view show up in the other. Reads
' widen each element to the base type implicitly. Writes (Add, Insert, the indexer setter) and
' lookups (Remove, Contains, IndexOf) narrow their argument with CType, so a base-typed value that
' is not a TInheritor fails at that cast. Enumeration and CopyTo both go through one private
' iterator over the wrapped list.
Imports System.Collections.Generic

Namespace Collections

    'enables a list to be treated as an inherited list of element
    'for example a list of type InheritedBar can be treated as a list of type BaseFoo when InheritedBar inherits from BaseFoo
    Public Class GenericListElementInheritedTypeProxy(Of TInheritor As TInherited, TInherited)
        Implements IList(Of TInherited)

        ''' <summary>
        ''' Set only by the constructor and never checked for Nothing, so a Nothing list makes every
        ''' member throw on first use.
        ''' </summary>
        Private m_OriginalList As IList(Of TInheritor)
        ''' <summary>
        ''' The list that is being converted
        ''' </summary>
        Public ReadOnly Property OriginalList As IList(Of TInheritor)
            Get
                Return m_OriginalList
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection(Of TInherited).Count
            Get
                Return m_OriginalList.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of TInherited).IsReadOnly
            Get
                Return m_OriginalList.IsReadOnly
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As TInherited Implements IList(Of TInherited).Item
            Get
                Return m_OriginalList(index)
            End Get
            Set(ByVal value As TInherited)
                ' The cast back to TInheritor is what lets a base-typed setter store into the
                ' narrower list; a value of a different derived type throws here and is not
                ' stored.
                m_OriginalList(index) = CType(value, TInheritor)
            End Set
        End Property

        Public Sub New(ByVal originalList As IList(Of TInheritor))
            Me.m_OriginalList = originalList
        End Sub

        Public Sub Add(ByVal item As TInherited) Implements ICollection(Of TInherited).Add
            m_OriginalList.Add(CType(item, TInheritor))
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal item As TInherited) Implements IList(Of TInherited).Insert
            m_OriginalList.Insert(index, CType(item, TInheritor))
        End Sub

        Public Sub Clear() Implements ICollection(Of TInherited).Clear
            m_OriginalList.Clear()
        End Sub

        Public Function Remove(ByVal item As TInherited) As Boolean Implements ICollection(Of TInherited).Remove
            ' The argument is narrowed before the lookup, so an item that is not a TInheritor
            ' raises a cast error here, as it also does in Contains and IndexOf.
            Return m_OriginalList.Remove(CType(item, TInheritor))
        End Function

        Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of TInherited).RemoveAt
            m_OriginalList.RemoveAt(index)
        End Sub

        Public Function Contains(ByVal item As TInherited) As Boolean Implements ICollection(Of TInherited).Contains
            Return m_OriginalList.Contains(CType(item, TInheritor))
        End Function

        Public Function IndexOf(ByVal item As TInherited) As Integer Implements IList(Of TInherited).IndexOf
            Return m_OriginalList.IndexOf(CType(item, TInheritor))
        End Function

        Public Sub CopyTo(ByVal array() As TInherited, ByVal arrayIndex As Integer) Implements ICollection(Of TInherited).CopyTo
            'Defensive programming, derived from Microsoft original code
            If (array Is Nothing) Then
                Throw New System.ArgumentNullException("array", "Array is null.")
            End If

            If (arrayIndex < 0) Then
                Throw New ArgumentOutOfRangeException("array", "Array index is less than 0.")
            End If

            ' Example: with Count 5 and an array of length 8, arrayIndex 3 leaves exactly 5 free
            ' slots and passes, while arrayIndex 4 leaves 4 and throws.
            If (Me.Count > array.Length - arrayIndex) Then
                Throw New ArgumentException("The number of elements in the source is greater than the available space from arrayIndex to the end of the destination array.", "arrayIndex")
            End If
            Dim currentIndex As Integer = 0
            ' Walks this proxy's own enumerator, so elements land in the wrapped list's order
            ' starting at arrayIndex.
            For Each element As TInheritor In Me
                array(arrayIndex + currentIndex) = element
                currentIndex += +1
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of TInherited) Implements IEnumerable(Of TInherited).GetEnumerator
            Return EnumerateItems().GetEnumerator()
        End Function

        Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return EnumerateItems().GetEnumerator()
        End Function

        ''' <summary>
        ''' Shared by both GetEnumerator overloads; it yields the wrapped list's items lazily, each
        ''' widened to TInherited as it is returned.
        ''' </summary>
        Private Iterator Function EnumerateItems() As IEnumerable(Of TInherited)
            For Each item As TInheritor In m_OriginalList
                Yield item
            Next
        End Function

    End Class
End Namespace
