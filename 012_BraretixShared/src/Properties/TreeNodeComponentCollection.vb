' Keeps a list of tree nodes linked to the tree node or tree that owns them, and keeps those links
' current when nodes are added, removed or moved to a new owner. The owner is either set in the
' constructor or changed later with SetOwner. Inserts and removals pass through OnInserting,
' OnInserted and OnRemoved. These call TreeNodeChainingHelper so each node is chained to this
' collection and the add or remove is announced. A TreeComponent that owns the list, directly or
' through a node, can refuse an insert before it happens.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Properties

<Serializable()>
Public Class TreeNodeComponentCollection(Of T As {Collections.ITreeNode(Of T), IObjectPropertyContainer})
    Inherits ObjectPropertyContainerCollection(Of T)
    Implements Collections.ITreeNodeCollection(Of T)

    ''' <summary>
    ''' Either an ITree or an ITreeNode, or Nothing while the collection is unattached; OwningTree
    ''' and OwningNode are derived from it.
    ''' </summary>
    Private m_Owner As Collections.ITreeNodeContainer(Of T)

    ''' <summary>
    ''' Explicit interface members that forward to the inherited EnsureNamesUnique and
    ''' UniqueNameNumberSeparator, so both views share one setting.
    ''' </summary>
    Private Property ITreeNodeCollection_EnsureNamesUnique As Boolean Implements Collections.ITreeNodeCollection(Of T).EnsureNamesUnique
        Get
            Return Me.EnsureNamesUnique
        End Get
        Set(value As Boolean)
            Me.EnsureNamesUnique = value
        End Set
    End Property

    Private Property ITreeNodeCollection_UniqueNameNumberSeparator As String Implements Collections.ITreeNodeCollection(Of T).UniqueNameNumberSeparator
        Get
            Return Me.UniqueNameNumberSeparator
        End Get
        Set(value As String)
            Me.UniqueNameNumberSeparator = value
        End Set
    End Property

    Public Overloads ReadOnly Property Owner As Collections.ITreeNodeContainer(Of T) Implements Collections.ITreeNodeCollection(Of T).Owner
        Get
            Return m_Owner
        End Get
    End Property

    Public Overloads ReadOnly Property OwningTree As Collections.ITree(Of T) Implements [Shared].Collections.ITreeNodeCollection(Of T).OwningTree
        Get
            ' A tree owner is returned as is, while a node owner gives the tree that node belongs
            ' to; with no owner, or some other container, the result is Nothing.
            If TypeOf m_Owner Is Collections.ITree(Of T) Then
                Return CType(m_Owner, Collections.ITree(Of T))
            ElseIf TypeOf m_Owner Is Collections.ITreeNode(Of T) Then
                Return CType(m_Owner, Collections.ITreeNode(Of T)).Tree
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Overloads ReadOnly Property OwningNode As Collections.ITreeNode(Of T) Implements [Shared].Collections.ITreeNodeCollection(Of T).OwningNode
        Get
            If TypeOf m_Owner Is Collections.ITreeNode(Of T) Then
                Return CType(m_Owner, Collections.ITreeNode(Of T))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(owner As Collections.ITreeNodeContainer(Of T))
        MyBase.New()
        m_Owner = owner
    End Sub

    ''' <summary>
    ''' The deserialization path leaves m_Owner unset, so a deserialized collection has no owner,
    ''' and no chained nodes, until SetOwner is called.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub SetOwner(owner As Collections.ITreeNodeContainer(Of T))
        ' Passing the current owner again is a no-op, so nodes are not unchained and rechained and
        ' no duplicate removed and added notices are raised.
        If owner Is m_Owner Then
            Exit Sub
        End If
        If m_Owner IsNot Nothing Then
            ' Unchaining happens while m_Owner still holds the old owner and chaining happens
            ' after the new one is stored. Code that reads Owner or OwningTree through this
            ' collection during those calls therefore sees the owner that matches each notice.
            For Each node As Collections.ITreeNode(Of T) In Me
                Collections.TreeNodeChainingHelper(Of T).UnchainTreeNode(node, Me)
                Collections.TreeNodeChainingHelper(Of T).NotifyTreeNodeRemoved(node, Me)
            Next
        End If
        m_Owner = owner
        If m_Owner IsNot Nothing Then
            For Each node As Collections.ITreeNode(Of T) In Me
                Collections.TreeNodeChainingHelper(Of T).ChainTreeNode(node, Me)
                Collections.TreeNodeChainingHelper(Of T).NotifyTreeNodeAdded(node, Me)
            Next
        End If
    End Sub

    Protected Overrides Function OnInserting(index As Integer, node As T) As Boolean
        ' The base class gets the first veto. After that, an owning TreeComponent may refuse the
        ' node through NotifyNodeAdding. With no such tree, the insert is allowed.
        If Not MyBase.OnInserting(index, node) Then Return False
        Dim tree As TreeComponent(Of T) = TryCast(Me.OwningTree, TreeComponent(Of T))
        Return tree Is Nothing OrElse tree.NotifyNodeAdding(node, m_Owner)
    End Function

    Protected Overrides Sub OnInserted(index As Integer, node As T)
        ' The node is chained before the base handlers run and the added notice goes out last, so
        ' anything reacting to the notice finds the node already linked.
        Collections.TreeNodeChainingHelper(Of T).ChainTreeNode(node, Me)
        MyBase.OnInserted(index, node)
        Collections.TreeNodeChainingHelper(Of T).NotifyTreeNodeAdded(node, Me)
    End Sub

    Protected Overrides Sub OnRemoved(index As Integer, node As T)
        ' Mirrors OnInserted: the node is unlinked first and the removed notice is raised only
        ' after the base handling is done.
        Collections.TreeNodeChainingHelper(Of T).UnchainTreeNode(node, Me)
        MyBase.OnRemoved(index, node)
        Collections.TreeNodeChainingHelper(Of T).NotifyTreeNodeRemoved(node, Me)

    End Sub

End Class

End Namespace
