Namespace Collections

    ''' <summary>
    ''' The child node list of a tree node container; it knows its owner, the owning node and tree.
    ''' </summary>
    Public Interface ITreeNodeCollection(Of T As ITreeNode(Of T))
        Inherits IList(Of T)

        ReadOnly Property Owner As ITreeNodeContainer(Of T)
        ReadOnly Property OwningNode As ITreeNode(Of T)
        ReadOnly Property OwningTree As ITree(Of T)

    End Interface
End Namespace
