Namespace Collections

    ''' <summary>
    ''' An object holding child tree nodes: a tree or a node.
    ''' </summary>
    Public Interface ITreeNodeContainer(Of T As ITreeNode(Of T))

        ReadOnly Property ChildNodes As ITreeNodeCollection(Of T)

    End Interface
End Namespace
