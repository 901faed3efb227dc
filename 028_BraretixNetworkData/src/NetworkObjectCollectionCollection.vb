
''' <summary>
''' Represents a collection of <see cref="NetworkObjectCollection">NetworkObjectCollections</see>.
''' </summary>
<DebuggerTypeProxy(GetType(NetworkObjectCollectionCollection.NetworkObjectCollectionCollectionDebugView))>
Public Class NetworkObjectCollectionCollection
    Inherits CollectionBase
    ''' <summary>
    ''' Creates a new instance of the <see cref="NetworkObjectCollectionCollection"/> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The collection at the specified index.
    ''' </summary>
    ''' <param name="index">The collection must be within the collection bounds (for instance, between 0 and Count - 1)</param>
    ''' <value>A <see cref="NetworkObjectCollection"/>.</value>
    Default Public ReadOnly Property Item(index As Integer) As NetworkObjectCollection
        Get
            ' DirectCast throws InvalidCastException if an element is not a
            ' NetworkObjectCollection.
            Return DirectCast(List(index), NetworkObjectCollection)
        End Get
    End Property


    ''' <summary>
    ''' Adds a collection to this collection.
    ''' </summary>
    ''' <param name="collection">The <see cref="NetworkObjectCollection"/>.</param>
    Friend Sub Add(collection As NetworkObjectCollection)
        ' Friend, like Remove and Insert, so only this assembly can change the membership;
        ' outside code can only read it.
        List.Add(collection)
    End Sub

    ''' <summary>
    ''' Removes a collection from this collection.
    ''' </summary>
    ''' <param name="collection">The <see cref="NetworkObjectCollection"/>.</param>
    Friend Sub Remove(collection As NetworkObjectCollection)
        ' CollectionBase throws ArgumentException when the collection is not present, so
        ' callers must check first.
        List.Remove(collection)
    End Sub

    ''' <summary>
    ''' Inserts a collection at the specified index.
    ''' </summary>
    ''' <param name="index">The index.</param>
    ''' <param name="collection">The <see cref="NetworkObjectCollection"/>.</param>
    Friend Sub Insert(index As Integer, collection As NetworkObjectCollection)
        ' The index must be between 0 and Count inclusive; Count appends at the end.
        List.Insert(index, collection)
    End Sub

    ''' <summary>
    ''' Debugger proxy that shows the child collections as a flat array.
    ''' </summary>
    Friend Class NetworkObjectCollectionCollectionDebugView

        Private m_Collection As NetworkObjectCollectionCollection

        <DebuggerBrowsable(DebuggerBrowsableState.RootHidden)>
        Public ReadOnly Property Items As NetworkObjectCollection()
            Get
                ' With Count 0 this declares an empty array, so nothing is shown and no error
                ' occurs.
                Dim result(m_Collection.Count - 1) As NetworkObjectCollection
                Dim index As Integer
                For index = 0 To m_Collection.Count - 1
                    result(index) = m_Collection(index)
                Next
                Return result
            End Get
        End Property

        Public Sub New(collection As NetworkObjectCollectionCollection)
            m_Collection = collection
        End Sub

    End Class

End Class
