''' <summary>
''' Parent class for collections of network objects.
''' </summary>
''' <remarks>The class gives a structure on which other classes can be build.</remarks>
<DebuggerTypeProxy(GetType(NetworkObjectCollection.NetworkObjectCollectionDebugView)),
DebuggerDisplay("Name = {UserFriendlyName}")>
Public MustInherit Class NetworkObjectCollection
    Implements IEnumerable

    ''' <summary>
    ''' Untyped storage; the typed accessors below cast each element on the way out.
    ''' </summary>
    Private m_InternalList As ArrayList
    Private m_Tag As Object

    ''' <summary>
    ''' Creates a new instance of the <see cref="NetworkObjectCollection"/> class.
    ''' </summary>
    Protected Sub New()
        ' Created here so that List and Count never see Nothing, even before any load.
        Me.m_InternalList = New ArrayList()
    End Sub

    ''' <summary>
    ''' The internal list.
    ''' </summary>
    ''' <value>An <see cref="IList"/>.</value>
    Protected ReadOnly Property List As IList
        Get
            Return m_InternalList
        End Get
    End Property

    ''' <summary>
    ''' The number of objects in the collection.
    ''' </summary>
    ''' <value>An <see cref="Integer"/>.</value>
    Public Overridable ReadOnly Property Count As Integer

        Get
            ' Reads the raw list without loading; subclasses that load lazily override this.
            Return m_InternalList.Count
        End Get

    End Property

    ''' <summary>
    ''' Returns the specified item by its <paramref name="index"/>.
    ''' </summary>
    ''' <param name="index">An item must be contained in the range of the collection (for instance, 
    ''' between 0 and Count-1).</param>
    ''' <value>An <see cref="INetworkObject"/>.</value>
    Default Public ReadOnly Property Item(index As Integer) As INetworkObject
        Get
            ' DirectCast throws InvalidCastException if the list holds something that is not
            ' an INetworkObject, and ArrayList throws ArgumentOutOfRangeException outside 0 to
            ' Count-1.
            Return DirectCast(m_InternalList(index), INetworkObject)
        End Get
    End Property

    ''' <summary>
    ''' The userfriendly name.
    ''' </summary>
    ''' <value>A <see cref="String"/>.</value>
    Public MustOverride ReadOnly Property UserFriendlyName As String

    ''' <summary>
    ''' The <see cref="Type"/> of children objects contributing to the collection.
    ''' </summary>
    ''' <value>A <see cref="Type"/>.</value>
    Public MustOverride ReadOnly Property ChildType As Type

    ''' <summary>
    ''' Re-populates the collection.
    ''' </summary>
    ''' <remarks>The collection is populated with the same elements it was populated with on the first population.</remarks>
    Public MustOverride Sub Reinitialize()

    ''' <summary>
    ''' Returns an enumerator that can iterate through the <see cref="NetworkObjectCollection"/>.
    ''' </summary>
    ''' <returns>An <see cref="IEnumerator"/>.</returns>
    Public MustOverride Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

    ''' <summary>
    ''' A user-defined object associated with the collection.
    ''' </summary>
    ''' <value>An <see cref="Object"/>.</value>
    ''' <remarks>This parameter is neither required or used by this class nor its descendants. It is provided as a convenience.</remarks>
    Public Property Tag As Object
        Get
            Return m_Tag
        End Get
        Set(value As Object)
            m_Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Occurs when a <see cref="INetworkObject"/> is added.
    ''' </summary>
    ''' <param name="sender">The item triggering the event.</param>
    ''' <param name="e">A <see cref="NetworkObjectEventArgs"/> providing the added object..</param>
    Public Event NetworkObjectAdded(sender As Object, e As NetworkObjectEventArgs)

    ''' <summary>
    ''' Raises the <see cref="NetworkObjectAdded"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="NetworkObjectEventArgs"/> providing the added object.</param>
    Protected Overridable Sub OnNetworkObjectAdded(e As NetworkObjectEventArgs)
        ' The sender is always this collection, not the object that was added.
        RaiseEvent NetworkObjectAdded(Me, e)
    End Sub

    ''' <summary>
    ''' Occurs when a <see cref="INetworkObject"/> is removed.
    ''' </summary>
    ''' <param name="sender">The item triggering the event.</param>
    ''' <param name="e">A <see cref="NetworkObjectEventArgs"/> providing the removed object..</param>
    Public Event NetworkObjectRemoved(sender As Object, e As NetworkObjectEventArgs)

    ''' <summary>
    ''' Raises the <see cref="NetworkObjectRemoved"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="NetworkObjectEventArgs"/> providing the removed object.</param>
    Protected Overridable Sub OnNetworkObjectRemoved(e As NetworkObjectEventArgs)
        ' Raised after the object has left the list, so handlers no longer find it in the
        ' collection.
        RaiseEvent NetworkObjectRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' Debugger proxy that shows the elements as a flat array instead of the private ArrayList.
    ''' </summary>
    Friend Class NetworkObjectCollectionDebugView

        Private m_Collection As NetworkObjectCollection

        ''' <summary>
        ''' RootHidden lists the array elements directly under the collection node in the
        ''' debugger.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.RootHidden)>
        Public ReadOnly Property Items As INetworkObject()
            Get
                ' With Count 0 this declares result(-1), which is an empty array, so an empty
                ' collection shows no items and raises no error.
                Dim result(m_Collection.Count - 1) As INetworkObject
                ' Goes through the collection's indexer and Count, so a subclass's overrides
                ' are what the debugger displays.
                For index As Integer = 0 To m_Collection.Count - 1
                    result(index) = m_Collection(index)
                Next
                Return result
            End Get
        End Property

        Public Sub New(collection As NetworkObjectCollection)

            m_Collection = collection

        End Sub

    End Class

End Class
