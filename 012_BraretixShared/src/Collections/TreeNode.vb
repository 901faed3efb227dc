' Base class for tree nodes whose child list is a TreeNodeCollection owned by the node itself.
' Adding a node to a collection sets its Tree and ParentNode, and removing it clears them; this
' happens through SetTree and SetParentNode, which can only be called through the interface.
' ParentContainer, RootNode and IsRoot are worked out from those two fields each time they are
' read. Remove hands the node back to whichever container holds it at that moment, and outside
' code can raise property-change notification for the node.
Namespace Collections
    Public MustInherit Class TreeNode(Of T As ITreeNode(Of T))
        Implements ITreeNode(Of T)
        Implements System.ComponentModel.INotifyPropertyChanged

        Private m_Tree As ITree(Of T)
        Private m_ParentNode As ITreeNode(Of T)
        ''' <summary>
        ''' Created with Me as owner, so nodes added here take this node as their parent and share
        ''' its Tree.
        ''' </summary>
        Private WithEvents m_ChildNodes As TreeNodeCollection(Of T) = New TreeNodeCollection(Of T)(Me)

#Region "ITreeNode(Of T) Implementation"
        Public Overridable ReadOnly Property Tree As ITree(Of T) Implements ITreeNode(Of T).Tree
            Get
                Return m_Tree
            End Get
        End Property

        Public Overridable ReadOnly Property ParentNode As ITreeNode(Of T) Implements ITreeNode(Of T).ParentNode
            Get
                Return m_ParentNode
            End Get
        End Property

        ''' <summary>
        ''' The tree is used only when there is no parent, so a top-level node reports the tree as
        ''' its container; a detached node gives Nothing.
        ''' </summary>
        Public Overridable ReadOnly Property ParentContainer As ITreeNodeContainer(Of T) Implements ITreeNode(Of T).ParentContainer
            Get
                If m_ParentNode IsNot Nothing Then
                    Return m_ParentNode
                End If
                If m_Tree IsNot Nothing Then
                    Return m_Tree
                End If
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property ChildNodes As ITreeNodeCollection(Of T) Implements ITreeNode(Of T).ChildNodes
            Get
                Return m_ChildNodes
            End Get
        End Property

        ''' <summary>
        ''' Recurses up the parent chain; a node with no parent returns itself.
        ''' </summary>
        Public Overridable ReadOnly Property RootNode As ITreeNode(Of T) Implements ITreeNode(Of T).RootNode
            Get
                If ParentNode Is Nothing Then Return Me
                Return ParentNode.RootNode
            End Get
        End Property

        Public Overridable ReadOnly Property IsRoot As Boolean Implements ITreeNode(Of T).IsRoot
            Get
                Return ParentNode Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Reachable only through ITreeNode(Of T), which is how TreeNodeChainingHelper calls it;
        ''' setting it alone does not update the children's Tree.
        ''' </summary>
        Private Sub SetTree(tree As ITree(Of T)) Implements ITreeNode(Of T).SetTree
            m_Tree = tree
        End Sub

        Private Sub SetParentNode(node As ITreeNode(Of T)) Implements ITreeNode(Of T).SetParentNode
            m_ParentNode = node
        End Sub
#End Region

#Region "Events"
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

        Public Sub NotifyPropertyChanged(propertyName As String)
            OnPropertyChanged(propertyName)
        End Sub
#End Region

#Region "ITreeNode(Of T).* Implementation"

        ''' <summary>
        ''' Casting through Object lets Me be passed as T, and throws InvalidCastException if the
        ''' concrete class is not T. Does nothing when the node has no container.
        ''' </summary>
        Public Sub Remove() Implements ITreeNode(Of T).Remove
            If ParentContainer IsNot Nothing Then ParentContainer.ChildNodes.Remove(DirectCast(CObj(Me), T))
        End Sub
#End Region
    End Class
End Namespace
