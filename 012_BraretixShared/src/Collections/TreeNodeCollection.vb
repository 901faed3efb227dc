' A list of child nodes bound to one owner, which is either a tree or a node. PowerList's insert
' and remove hooks are overridden so that each added node is linked to the owner and each removed
' node is unlinked, and the owning tree is notified afterwards. OwningTree and OwningNode tell the
' chaining helper which role the owner plays.
Namespace Collections
    Public Class TreeNodeCollection(Of T As ITreeNode(Of T))
        Inherits PowerList(Of T)
        Implements ITreeNodeCollection(Of T)

        Private m_Owner As ITreeNodeContainer(Of T)

        ''' <summary>
        ''' Kept for the owner's settings; nodes of this plain list carry no name to make unique.
        ''' </summary>
        Public Property EnsureNamesUnique As Boolean Implements ITreeNodeCollection(Of T).EnsureNamesUnique
        Public Property UniqueNameNumberSeparator As String = " " Implements ITreeNodeCollection(Of T).UniqueNameNumberSeparator

        Public ReadOnly Property Owner As ITreeNodeContainer(Of T) Implements ITreeNodeCollection(Of T).Owner
            Get
                Return m_Owner
            End Get
        End Property

        ''' <summary>
        ''' For a node owner this is that node's current Tree, read on each call, so it is Nothing
        ''' while the node is detached.
        ''' </summary>
        Public ReadOnly Property OwningTree As ITree(Of T) Implements ITreeNodeCollection(Of T).OwningTree
            Get
                If TypeOf (m_Owner) Is ITree(Of T) Then Return m_Owner
                If TypeOf (m_Owner) Is ITreeNode(Of T) Then Return CType(m_Owner, ITreeNode(Of T)).Tree
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the owner is a tree, which is why top-level nodes end up with no
        ''' ParentNode.
        ''' </summary>
        Public ReadOnly Property OwningNode As ITreeNode(Of T) Implements ITreeNodeCollection(Of T).OwningNode
            Get
                If TypeOf (m_Owner) Is ITreeNode(Of T) Then Return m_Owner
                Return Nothing
            End Get
        End Property

        Public Sub New(owner As ITreeNodeContainer(Of T))
            m_Owner = owner
        End Sub

        ''' <summary>
        ''' Links the node before the base handler runs, and tells the tree only after the base
        ''' handler returns.
        ''' </summary>
        Protected Overrides Sub OnInserted(index As Integer, node As T)
            TreeNodeChainingHelper(Of T).ChainTreeNode(node, Me)
            MyBase.OnInserted(index, node)
            TreeNodeChainingHelper(Of T).NotifyTreeNodeAdded(node, Me)
        End Sub

        ''' <summary>
        ''' Unlinks first, so when the node came from this collection's owner, it and its subtree no
        ''' longer have a Tree by the time NotifyNodeRemoved is called.
        ''' </summary>
        Protected Overrides Sub OnRemoved(index As Integer, node As T)
            TreeNodeChainingHelper(Of T).UnchainTreeNode(node, Me)
            MyBase.OnRemoved(index, node)
            TreeNodeChainingHelper(Of T).NotifyTreeNodeRemoved(node, Me)
        End Sub
    End Class
End Namespace
