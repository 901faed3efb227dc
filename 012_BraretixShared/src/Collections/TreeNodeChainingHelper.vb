' Keeps each node's Tree and ParentNode links consistent as the node enters or leaves a
' TreeNodeCollection. It also forwards add and remove notices to the owning tree when that tree
' implements ITreeChanged. TreeNodeCollection calls Chain or Unchain first, then the matching
' Notify method.
Namespace Collections
    Public Class TreeNodeChainingHelper(Of T As ITreeNode(Of T))
        Public Shared Sub ChainTreeNode(node As ITreeNode(Of T), collection As ITreeNodeCollection(Of T))
            SetNodeTree(node, collection.OwningTree)
            SetNodeParent(node, collection.OwningNode)
        End Sub

        Public Shared Sub UnchainTreeNode(node As ITreeNode(Of T), collection As ITreeNodeCollection(Of T))
            ' Clears the links only if the node still sits under this collection's owner, so a
            ' node already chained into another container is left alone.
            If node.ParentContainer Is collection.Owner Then
                SetNodeTree(node, Nothing)
                SetNodeParent(node, Nothing)
            End If
        End Sub

        Private Shared Sub SetNodeTree(node As ITreeNode(Of T), tree As ITree(Of T))
            ' Stops at a node that already has this tree, so that node's subtree is not visited
            ' again.
            If node.Tree Is tree Then Return

            node.SetTree(tree)
            For Each child As ITreeNode(Of T) In node.ChildNodes
                SetNodeTree(child, tree)
            Next
        End Sub

        Private Shared Sub SetNodeParent(node As ITreeNode(Of T), parentNode As ITreeNode(Of T))
            If node.ParentNode Is parentNode Then Return

            ' The tree is taken from the new parent, so re-parenting a node moves its whole
            ' subtree to that parent's tree.
            If parentNode IsNot Nothing Then
                SetNodeTree(node, parentNode.Tree)
            Else
                SetNodeTree(node, Nothing)
            End If

            node.SetParentNode(parentNode)
        End Sub

        Public Shared Sub NotifyTreeNodeAdded(node As ITreeNode(Of T), collection As ITreeNodeCollection(Of T))
            ' For a node-owned collection whose owner is detached, OwningTree is Nothing and no
            ' notice is sent.
            If TypeOf (collection.OwningTree) Is ITreeChanged(Of T) Then
                CType(collection.OwningTree, ITreeChanged(Of T)).NotifyNodeAdded(node, collection.Owner)
            End If
        End Sub

        Public Shared Sub NotifyTreeNodeRemoved(node As ITreeNode(Of T), collection As ITreeNodeCollection(Of T))
            If TypeOf (collection.OwningTree) Is ITreeChanged(Of T) Then
                CType(collection.OwningTree, ITreeChanged(Of T)).NotifyNodeRemoved(node, collection.Owner)
            End If
        End Sub
    End Class
End Namespace
