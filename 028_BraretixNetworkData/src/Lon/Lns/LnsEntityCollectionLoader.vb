' Fills a typed network-object collection from a collection that a late-bound object exposes as a
' property. The property is read by name through reflection. Each of its items, indexed from 1, is
' wrapped by constructing ChildType with the target collection's owner and the item, then appended
' with FastAdd. Loading is raised before any check, so listeners hear it even when the load then
' fails. Enabled is only stored here for the loader interface.
Imports Braretix.Shared.Network.Data.Multiple
Imports Braretix.Shared.Collections.IList
Imports Braretix.Shared.Network.Data.Common
Imports System.Reflection

Namespace Lon.Lns

    Friend Class LnsEntityCollectionLoader
        Implements INetworkObjectCollectionLoader

#Region "Class private and protected members"
        ''' <summary>
        ''' Object whose property named by m_CollectionName holds the source items; it must be set
        ''' before LoadCollection runs.
        ''' </summary>
        Private m_LnsObject As Object
        Private m_CollectionName As String
        ''' <summary>
        ''' Type built for each source item; it needs a public constructor taking (owner, item) and
        ''' must be convertible to the T of the target collection.
        ''' </summary>
        Private m_ChildType As Type
        Private m_Enabled As Boolean = True
#End Region

#Region "Class public properties"

        Public Property LnsObject As Object
            Get
                Return m_LnsObject
            End Get
            Set(ByVal value As Object)
                m_LnsObject = value
            End Set
        End Property

        Public Property CollectionName As String
            Get
                Return m_CollectionName
            End Get
            Set(ByVal value As String)
                m_CollectionName = value
            End Set
        End Property

        Public Property ChildType As Type
            Get
                Return m_ChildType
            End Get
            Set(ByVal value As Type)
                m_ChildType = value
            End Set
        End Property

        Public Property Enabled As Boolean Implements INetworkObjectCollectionLoader.Enabled
            Get
                Return m_Enabled
            End Get
            Set(ByVal value As Boolean)
                m_Enabled = value
            End Set
        End Property

#End Region


#Region "Class public and protected events"

        Public Event Loading(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Class constructors"

        Public Sub New(ByVal lnsObject As Object, ByVal collectionName As String, ByVal childType As Type)
            m_LnsObject = lnsObject
            m_CollectionName = collectionName
            m_ChildType = childType
        End Sub

#End Region


#Region "Class public and protected methods"

        ''' <summary>
        ''' The target's Owner is passed to every new child, so the children belong to the same
        ''' owner as the collection they are added to.
        ''' </summary>
        Public Sub LoadCollection(Of T As INetworkObject)(ByVal entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection

            RaiseEvent Loading(Me, EventArgs.Empty)

            If m_LnsObject Is Nothing Then
                Throw New InvalidOperationException("The LnsObject cannot be null.")
            End If


            ' The property is read late-bound by name; a missing property makes InvokeMember throw
            ' instead of returning Nothing.
            Dim collection As Object = m_LnsObject.GetType.InvokeMember(m_CollectionName, BindingFlags.GetProperty, Nothing, m_LnsObject, Nothing)

            If collection Is Nothing Then
                Throw New InvalidOperationException("Unable to obtain the LNS collection from the specified LNS object and the collection '" & m_CollectionName & "'.")
            End If

            Dim item As T

            ' Count and Item are called late-bound with 1-based indexes: a source Count of 3 reads
            ' items 1, 2 and 3, and a Count of 0 adds nothing.
            For i As Integer = 1 To collection.Count
                ' A missing (owner, item) constructor makes CreateInstance throw, and a child type
                ' that does not implement T makes CType throw, so the load stops part way with
                ' earlier items already added.
                item = CType(Activator.CreateInstance(Me.m_ChildType, New Object() {entityCollection.Owner, collection.Item(i)}), T)
                entityCollection.FastAdd(item)
            Next
        End Sub

#End Region


    End Class

End Namespace
