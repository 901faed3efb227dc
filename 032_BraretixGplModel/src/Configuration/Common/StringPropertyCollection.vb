' Presents a DynamicArrayProperty of StringProperty elements as an IList(Of ObjectProperty), so
' the strings can be enumerated and edited as general object properties. Constructors send their
' arguments unchanged to the base class. Every interface member is private and delegates to the
' base class's Elements for reads and to its Add, Remove and Clear for changes. With no fields of
' its own, the class keeps the base array as the only place the items live.
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    ''' <summary>
    ''' Represents a collection of StringProperty.
    ''' </summary>
    Public Class StringPropertyCollection
        Inherits DynamicArrayProperty(Of StringProperty)
        Implements IList(Of ObjectProperty)

#Region "Constructor"

        ''' <summary>
        ''' Passes the initial and maximum element counts, plus the per-element constructor
        ''' arguments, to the base class.
        ''' </summary>
        Public Sub New(owner As Object, name As String, initialElementCount As Integer, maximumNumberOfElements As Integer, ParamArray elementConstructorParameters As Object())
            MyBase.New(owner, name, initialElementCount, maximumNumberOfElements, elementConstructorParameters)
        End Sub

        ''' <summary>
        ''' Also forwards an element type for the base class to instantiate.
        ''' </summary>
        Public Sub New(owner As Object, name As String, elementType As Type, initialElementCount As Integer, maximumNumberOfElements As Integer, ParamArray elementConstructorParameters As Object())
            MyBase.New(owner, name, elementType, initialElementCount, maximumNumberOfElements, elementConstructorParameters)
        End Sub

#End Region

#Region "IList<IResource> implementation"

        Private Function IListOfResourceInterface_Contains(item As ObjectProperty) As Boolean Implements ICollection(Of ObjectProperty).Contains
            Return Me.Elements.Contains(item)
        End Function

        Private Sub IListOfResourceInterface_CopyTo(destination() As ObjectProperty, arrayIndex As Integer) Implements ICollection(Of ObjectProperty).CopyTo
            ' Copies a snapshot of all Elements, viewed as ObjectProperty, into destination
            ' beginning at arrayIndex; too small a destination makes Array.Copy throw.
            Array.Copy(DirectCast(Me.Elements, IEnumerable(Of ObjectProperty)).ToArray(), 0, destination, arrayIndex, Me.Elements.Count)
        End Sub

        Private ReadOnly Property ICollectionOfResourceInterface_Count As Integer Implements ICollection(Of ObjectProperty).Count
            Get
                Return Me.Elements.Count
            End Get
        End Property

        Private ReadOnly Property ICollectionOfResourceInterface_IsReadOnly As Boolean Implements ICollection(Of ObjectProperty).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private Function IEnumerableOfResourceInterface_GetEnumerator() As IEnumerator(Of ObjectProperty) Implements IEnumerable(Of ObjectProperty).GetEnumerator
            ' The enumerator walks the base Elements directly, so adding or removing items while
            ' enumerating depends on that collection's own rules.
            Return DirectCast(Me.Elements, IEnumerable(Of ObjectProperty)).GetEnumerator()
        End Function

        Private Function IListOfResourceInterface_IndexOf(item As ObjectProperty) As Integer Implements IList(Of ObjectProperty).IndexOf
            Return Me.Elements.IndexOf(item)
        End Function

        Private Sub IListOfResourceInterface_Insert(index As Integer, item As ObjectProperty) Implements IList(Of ObjectProperty).Insert
        End Sub

        Private Property IListOfResourceInterface_Item(index As Integer) As ObjectProperty Implements IList(Of ObjectProperty).Item
            Get
                Return Me.Elements(index)
            End Get
            Set(value As ObjectProperty)
            End Set
        End Property

        Private Sub IListOfResourceInterface_RemoveAt(index As Integer) Implements IList(Of ObjectProperty).RemoveAt
            ' Gets the element at index from the base indexer, then removes that element by
            ' reference.
            Me.Remove(Me.Item(index))
        End Sub

        Private Sub ICollectionOfResourceInterface_Add(item As ObjectProperty) Implements ICollection(Of ObjectProperty).Add
            Me.Add(item)
        End Sub

        Private Sub ICollectionOfResourceInterface_Clear() Implements ICollection(Of ObjectProperty).Clear
            Me.Clear()
        End Sub

        Private Function ICollectionOfResourceInterface_Remove(item As ObjectProperty) As Boolean Implements ICollection(Of ObjectProperty).Remove
            ' The presence check runs before removal so the returned value says whether anything
            ' was removed, since the base Remove reports nothing.
            Dim found As Boolean = Me.Elements.Contains(item)
            Me.Remove(item)
            Return found
        End Function

#End Region

    End Class
End Namespace
