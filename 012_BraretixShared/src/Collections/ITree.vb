Namespace Collections

    ''' <summary>
    ''' The root container of a tree of nodes.
    ''' </summary>
    Public Interface ITree(Of T As ITreeNode(Of T))
        Inherits ITreeNodeContainer(Of T)

    End Interface
End Namespace
