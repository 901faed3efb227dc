Imports Braretix.Shared.Tools

Namespace Runtime
''' <summary>
''' Defines a collection of <see cref="RuntimeTypeAssociation"/>.
''' </summary>
Public Class RuntimeTypeAssociationCollection
    Implements ICollection(Of RuntimeTypeAssociation)
#Region " IntelliSense "

    ''' <summary>
    ''' Holds at most one entry per primary type. Each entry is a copy owned by this collection.
    ''' </summary>
    Private m_Items As New List(Of RuntimeTypeAssociation)

    Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of RuntimeTypeAssociation).Count
        Get
            Return m_Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Always writable, and reachable only through the ICollection interface.
    ''' </summary>
    Private ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of RuntimeTypeAssociation).IsReadOnly
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a new empty collection.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Creates a new collection from another one.
    ''' </summary>
    ''' <param name="other">The collection to copy elements from.</param>
    Public Sub New(ByVal other As RuntimeTypeAssociationCollection)
        MyBase.New()

        ' Each entry gets its own new list, so editing the copy's associated types never touches
        ' the original. The Type objects themselves are shared.
        For Each item In other.m_Items
            Me.m_Items.Add(New RuntimeTypeAssociation(item.Type, item.AssociatedTypes))
        Next
    End Sub

    ''' <summary>
    ''' Creates a new collection related to a list of collected contained in an <see cref="IEnumerable(Of RuntimeTypeAssociation)"/> instance.
    ''' </summary>
    ''' <param name="items">The collection of associations to copy.</param>
    Public Sub New(ByVal items As IEnumerable(Of RuntimeTypeAssociation))
        MyBase.New()

        ' Goes through Add, so entries with the same type are merged and null values are rejected.
        Me.AddRange(items)
    End Sub

#End Region

#Region " Collection Members "

    ''' <summary>
    ''' Adds an association to the current collection.
    ''' </summary>
    ''' <param name="item">The association to add.</param>
    Public Sub Add(ByVal item As RuntimeTypeAssociation) Implements System.Collections.Generic.ICollection(Of RuntimeTypeAssociation).Add
        If (item Is Nothing) Then Throw New ArgumentNullException("item", String.Format("{0} argument cannot be null.", NameOf(item)))
        If (item.Type Is Nothing) Then Throw New InvalidOperationException(String.Format("{0}.Type cannot be null.", NameOf(RuntimeTypeAssociation)))
        If (item.AssociatedTypes.Any(Function(t) t Is Nothing)) Then Throw New InvalidOperationException(String.Format("{0}.AssociatedTypes cannot contain null values.", NameOf(RuntimeTypeAssociation)))

        ' Types are matched by reference. For runtime types this is type identity.
        Dim existing = m_Items.FirstOrDefault(Function(x) x.Type Is item.Type)
        If (existing Is Nothing) Then
            ' A copy is stored, so the caller's instance can change later without affecting this
            ' collection.
            m_Items.Add(New RuntimeTypeAssociation(item.Type, item.AssociatedTypes))
        Else
            ' Unions the types in order: existing types stay first and new ones are appended.
            ' Example: {A, B} plus {B, C} gives {A, B, C}.
            For Each t In item.AssociatedTypes
                If (Not existing.AssociatedTypes.Contains(t)) Then
                    existing.AssociatedTypes.Add(t)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds the items contained in <paramref name="items"/> to the current collection.
    ''' </summary>
    ''' <param name="items">The association items to add.</param>
    Public Sub AddRange(ByVal items As IEnumerable(Of RuntimeTypeAssociation))
        For Each item In items
            Me.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Removes an association from the collection.
    ''' </summary>
    ''' <param name="item">The association to remove.</param>
    ''' <returns>True if the association got removed; False otherwise.</returns>
    Public Function Remove(ByVal item As RuntimeTypeAssociation) As Boolean Implements System.Collections.Generic.ICollection(Of RuntimeTypeAssociation).Remove
        If (item Is Nothing) Then Throw New ArgumentNullException("item", String.Format("{0} argument cannot be null.", NameOf(item)))
        If (item.Type Is Nothing) Then Throw New InvalidOperationException(String.Format("{0}.Type cannot be null.", NameOf(RuntimeTypeAssociation)))
        If (item.AssociatedTypes.Any(Function(t) t Is Nothing)) Then Throw New InvalidOperationException(String.Format("{0}.AssociatedTypes cannot contain null values.", NameOf(RuntimeTypeAssociation)))

        Dim existing = m_Items.FirstOrDefault(Function(x) x.Type Is item.Type)
        If (existing Is Nothing) Then
            Return False
        Else
            ' Only the listed types are removed. The result is True only when this empties the
            ' list and the entry is dropped. Example: {A, B} minus {A} leaves {B} and returns
            ' False even though the list changed. Removing {B} next returns True.
            For Each t In item.AssociatedTypes
                existing.AssociatedTypes.Remove(t)
            Next
            If (existing.AssociatedTypes.Count = 0) Then
                m_Items.Remove(existing)
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Clears all elements of the current collection.
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of RuntimeTypeAssociation).Clear
        m_Items.Clear()
    End Sub
    ''' <summary>
    ''' Indicates whether the collection contains the specified association.
    ''' </summary>
    ''' <param name="item">The association to test.</param>
    ''' <returns>True if the collection contains the specified association; False otherwise.</returns>
    Public Function Contains(ByVal item As RuntimeTypeAssociation) As Boolean Implements System.Collections.Generic.ICollection(Of RuntimeTypeAssociation).Contains
        If (item Is Nothing) Then Throw New ArgumentNullException("item", String.Format("{0} argument cannot be null.", NameOf(item)))
        If (item.Type Is Nothing) Then Throw New InvalidOperationException(String.Format("{0}.Type cannot be null.", NameOf(RuntimeTypeAssociation)))
        If (item.AssociatedTypes.Any(Function(t) t Is Nothing)) Then Throw New InvalidOperationException(String.Format("{0}.AssociatedTypes cannot contain null values.", NameOf(RuntimeTypeAssociation)))

        Dim existing = m_Items.FirstOrDefault(Function(x) x.Type Is item.Type)
        If (existing Is Nothing) Then
            Return False
        Else
            ' This is a subset test, so an association with no associated types matches any entry
            ' of the same type.
            For Each t In item.AssociatedTypes
                If (Not existing.AssociatedTypes.Contains(t)) Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function
    ''' <summary>
    ''' Copies the collection to the specified array.
    ''' </summary>
    ''' <param name="array">The array to copy the items to.</param>
    ''' <param name="arrayIndex">The copy starting index.</param>
    Public Sub CopyTo(ByVal array() As RuntimeTypeAssociation, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of RuntimeTypeAssociation).CopyTo
        ' The array receives copies, so callers cannot change the associations held here through
        ' it.
        Dim copy = New RuntimeTypeAssociationCollection(Me)
        copy.m_Items.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Gets the collection enumerator.
    ''' </summary>
    ''' <returns>An <see cref="IEnumerator(Of RuntimeTypeAssociation)"/> instance.</returns>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RuntimeTypeAssociation) Implements System.Collections.Generic.IEnumerable(Of RuntimeTypeAssociation).GetEnumerator
        ' Enumerates a snapshot of copies. Changing the collection during enumeration does not
        ' throw, and edits to the yielded items do not persist.
        Return New RuntimeTypeAssociationCollection(Me).m_Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

#End Region

#Region " Merging "

    ''' <summary>
    ''' Merges two collections by keeping primary information.
    ''' </summary>
    ''' <param name="primaryAssociations">A collection which takes precedence over the other.</param>
    ''' <param name="secondaryAssociations">The collection to merge with the primary one.</param>
    ''' <returns>A <see cref="RuntimeTypeAssociationCollection"/> instance.</returns>
    Public Shared Function Merge(ByVal primaryAssociations As RuntimeTypeAssociationCollection,
                                 ByVal secondaryAssociations As RuntimeTypeAssociationCollection) As RuntimeTypeAssociationCollection
        ' Nothing is dropped. Precedence affects only order: primary types come first in each
        ' merged list, and secondary types are appended without duplicates. Example: primary X→{A}
        ' and secondary X→{B, A} give X→{A, B}.
        Dim result As New RuntimeTypeAssociationCollection(primaryAssociations)
        result.AddRange(secondaryAssociations)

        Return result
    End Function

#End Region

#Region " Associated Types Resolution "

    ''' <summary>
    ''' Represents an associated type applicable to a given type.
    ''' </summary>
    Private Class ApplicableItem

        Private m_Item As RuntimeTypeAssociation
        Public ReadOnly Property Item As RuntimeTypeAssociation
            Get
                Return m_Item
            End Get
        End Property

        Private m_ApplicableType As Type
        Public ReadOnly Property ApplicableType As Type
            Get
                Return m_ApplicableType
            End Get
        End Property

        Private m_RelationDepth As Integer?
        Public ReadOnly Property RelationDepth As Integer?
            Get
                Return m_RelationDepth
            End Get
        End Property

        Sub New(ByVal item As RuntimeTypeAssociation,
                ByVal applicableType As Type)

            m_Item = item
            m_ApplicableType = applicableType

            ' The depth may be empty. Comparer sorts such items after every item that has a depth.
            m_RelationDepth = ReflectionTools.ComputeTypeRelationDepth(applicableType, item.Type)
        End Sub

        ''' <summary>
        ''' Orders by ascending depth, with empty depths last. At equal depth, interface entries
        ''' come before class entries. List.Sort is not stable, so the remaining ties can come out
        ''' in any order.
        ''' </summary>
        Public Shared Function Comparer(ByVal item1 As ApplicableItem, ByVal item2 As ApplicableItem) As Integer
            If Not item1.RelationDepth.HasValue AndAlso Not item2.RelationDepth.HasValue Then Return 0
            If Not item1.RelationDepth.HasValue AndAlso item2.RelationDepth.HasValue Then Return 1
            If item1.RelationDepth.HasValue AndAlso Not item2.RelationDepth.HasValue Then Return -1

            If item1.RelationDepth.Value < item2.RelationDepth.Value Then
                Return -1
            ElseIf item1.RelationDepth.Value > item2.RelationDepth.Value Then
                Return 1
            Else
                If item1.Item.Type.IsInterface AndAlso item2.Item.Type.IsClass Then
                    Return -1
                ElseIf item1.Item.Type.IsClass AndAlso item2.Item.Type.IsInterface Then
                    Return 1
                Else
                    Return 0
                End If
            End If
        End Function
    End Class


    ''' <summary>
    ''' Exact-type lookup only; base classes and interfaces are ignored.
    ''' </summary>
    Public Function GetAssociatedTypes(ByVal type As Type) As List(Of Type)
        Return Me.GetAssociatedTypes(type, False)
    End Function

    Public Function GetAssociatedTypes(ByVal type As Type, ByVal inherited As Boolean) As List(Of Type)
        If (type Is Nothing) Then Throw New ArgumentNullException("type", String.Format("{0} argument cannot be null.", NameOf(type)))

        Dim applicableItems As New List(Of ApplicableItem)()
        For Each item In m_Items
            ' Without inheritance only the entry for exactly this type applies. Since there is one
            ' entry per type, the loop stops at the first match.
            If (Not inherited) AndAlso (item.Type IsNot type) Then Continue For
            ' With inheritance, entries for any base class or implemented interface of the type
            ' also apply.
            If Not item.Type.IsAssignableFrom(type) Then Continue For

            applicableItems.Add(New ApplicableItem(item, type))
            If Not inherited Then Exit For
        Next

        'Sort the applicable items collection (from the closest type to the furthest one)
        applicableItems.Sort(AddressOf ApplicableItem.Comparer)

        Dim associations As New List(Of Type)()

        ' The first occurrence wins, so types from closer entries come first. If nothing applies,
        ' the list is empty.
        For Each item In applicableItems
            For Each t In item.Item.AssociatedTypes
                If Not associations.Contains(t) Then
                    associations.Add(t)
                End If
            Next
        Next

        Return associations
    End Function

#End Region

End Class
End Namespace
