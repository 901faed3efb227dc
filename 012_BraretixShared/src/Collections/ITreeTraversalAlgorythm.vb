' Declares a strategy that flattens a node container into a single sequence of nodes.
#Region "Imports directives"

#End Region

Namespace Collections

#Region "Set of interfaces to enhance the content of a TreeList"

    Public Interface ITreeTraversalAlgorythm(Of T As ITreeNode(Of T))

        Function FlattenNodes(ByVal container As ITreeNodeContainer(Of T)) As IEnumerable(Of ITreeNode(Of T))

    End Interface

#End Region

End Namespace
