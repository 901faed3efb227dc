' Presents a DynamicArrayProperty of SmartVueSceneProperty elements as an IList(Of
' ISmartVueSceneParameters), so scene parameters can be handled through the standard generic list
' interface. Constructor arguments are passed to the base class unchanged. The private interface
' members route reads to the base class's Elements and writes to its Add, Remove and Clear, so the
' interface view and the base array always see the same items. The class holds no state of its
' own.
Imports Braretix.Shared.Properties

Namespace Configuration.Common
	''' <summary>
	''' Represents a collection of resources.
	''' </summary>
	Public Class SmartVueSceneParametersCollection
        Inherits DynamicArrayProperty(Of SmartVueSceneProperty)
        Implements IList(Of ISmartVueSceneParameters)

#Region "Constructor"

        ''' <summary>
        ''' Forwards the initial and maximum element counts, along with the arguments the base class
        ''' uses to build each element.
        ''' </summary>
        Public Sub New(owner As Object, name As String, initialElementCount As Integer, maximumNumberOfElements As Integer, ParamArray elementConstructorParameters As Object())
            MyBase.New(owner, name, initialElementCount, maximumNumberOfElements, elementConstructorParameters)
        End Sub

        ''' <summary>
        ''' Adds an explicit element type, letting the base class construct elements of that type.
        ''' </summary>
        Public Sub New(owner As Object, name As String, elementType As Type, initialElementCount As Integer, maximumNumberOfElements As Integer, ParamArray elementConstructorParameters As Object())
			MyBase.New(owner, name, elementType, initialElementCount, maximumNumberOfElements, elementConstructorParameters)
		End Sub

#End Region

#Region "IList<IResource> implementation"

        Private Function IListOfResourceInterface_Contains(item As ISmartVueSceneParameters) As Boolean Implements ICollection(Of ISmartVueSceneParameters).Contains
            Return Me.Elements.Contains(item)
        End Function

        Private Sub IListOfResourceInterface_CopyTo(destination() As ISmartVueSceneParameters, arrayIndex As Integer) Implements ICollection(Of ISmartVueSceneParameters).CopyTo
            ' Converts Elements to an array of the interface type and copies all of it into
            ' destination at arrayIndex; the copy throws when destination cannot hold Count more
            ' items from that position.
            Array.Copy(DirectCast(Me.Elements, IEnumerable(Of ISmartVueSceneParameters)).ToArray(), 0, destination, arrayIndex, Me.Elements.Count)
        End Sub

        Private ReadOnly Property ICollectionOfResourceInterface_Count As Integer Implements ICollection(Of ISmartVueSceneParameters).Count
            Get
                Return Me.Elements.Count
            End Get
        End Property

        Private ReadOnly Property ICollectionOfResourceInterface_IsReadOnly As Boolean Implements ICollection(Of ISmartVueSceneParameters).IsReadOnly
            Get
                ' Writable, since changes are applied directly to the underlying dynamic array.
                Return False
            End Get
        End Property

        Private Function IEnumerableOfResourceInterface_GetEnumerator() As IEnumerator(Of ISmartVueSceneParameters) Implements IEnumerable(Of ISmartVueSceneParameters).GetEnumerator
            Return DirectCast(Me.Elements, IEnumerable(Of ISmartVueSceneParameters)).GetEnumerator()
        End Function

        Private Function IListOfResourceInterface_IndexOf(item As ISmartVueSceneParameters) As Integer Implements IList(Of ISmartVueSceneParameters).IndexOf
            Return Me.Elements.IndexOf(item)
        End Function

        Private Sub IListOfResourceInterface_Insert(index As Integer, item As ISmartVueSceneParameters) Implements IList(Of ISmartVueSceneParameters).Insert
        End Sub

        Private Property IListOfResourceInterface_Item(index As Integer) As ISmartVueSceneParameters Implements IList(Of ISmartVueSceneParameters).Item
            Get
                Return Me.Elements(index)
            End Get
            Set(value As ISmartVueSceneParameters)
            End Set
        End Property

        Private Sub IListOfResourceInterface_RemoveAt(index As Integer) Implements IList(Of ISmartVueSceneParameters).RemoveAt
            ' Resolves the index through the base Item indexer, then removes by reference; an
            ' out-of-range index fails at the lookup.
            Me.Remove(Me.Item(index))
        End Sub

        Private Sub ICollectionOfResourceInterface_Add(item As ISmartVueSceneParameters) Implements ICollection(Of ISmartVueSceneParameters).Add
            ' Adding is done by the base array, which also applies its maximum element count.
            Me.Add(item)
        End Sub

        Private Sub ICollectionOfResourceInterface_Clear() Implements ICollection(Of ISmartVueSceneParameters).Clear
            Me.Clear()
        End Sub

        Private Function ICollectionOfResourceInterface_Remove(item As ISmartVueSceneParameters) As Boolean Implements ICollection(Of ISmartVueSceneParameters).Remove
            ' Contains is evaluated before removal so the result reports whether the item was
            ' present; the base Remove itself gives no result.
            Dim found As Boolean = Me.Elements.Contains(item)
            Me.Remove(item)
            Return found
        End Function

#End Region

    End Class
End Namespace
