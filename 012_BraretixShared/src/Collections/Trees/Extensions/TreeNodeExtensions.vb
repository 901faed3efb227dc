' Extension methods that answer structural questions about tree nodes, such as depth, ancestry and
' siblings, and enumerate related nodes lazily. Each one walks ParentNode links upward or
' ChildNodes downward from the given node, and none of them changes the tree. Top-level nodes
' count as siblings of each other through the tree's ChildNodes.
Imports System.Runtime.CompilerServices

Namespace Collections.Trees.Extensions
    Public Module TreeNodeExtensions

        ''' <summary>
        ''' Counts parent links up to the root: a root gives 0 and a grandchild of the root gives 2.
        ''' thisNode must not be Nothing.
        ''' </summary>
        <Extension()>
        Public Function GetDepth(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T)) As Integer
            Dim depth As Integer = 0
            Dim p As ITreeNode(Of T) = thisNode
            Do While p.ParentNode IsNot Nothing
                p = p.ParentNode
                depth += 1
            Loop
            Return depth
        End Function

        ''' <summary>
        ''' Walks up from possibleChildNode, so a node is not its own ancestor and a Nothing
        ''' argument gives False. With A above B above C, A.IsAncesctorOf(C) checks B first (no
        ''' match) and then A (match).
        ''' </summary>
        <Extension()>
        Public Function IsAncesctorOf(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T), possibleChildNode As ITreeNode(Of T)) As Boolean
            Dim p As ITreeNode(Of T) = possibleChildNode
            If p IsNot Nothing Then
                Do While p.ParentNode IsNot Nothing
                    If p.ParentNode Is thisNode Then Return True
                    p = p.ParentNode
                Loop
            End If

            Return False
        End Function

        ''' <summary>
        ''' Same upward walk, starting from thisNode; Nothing as possibleAncestorNode never matches,
        ''' because the loop stops before a Nothing parent is compared.
        ''' </summary>
        <Extension()>
        Public Function IsDescendentOf(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T), possibleAncestorNode As ITreeNode(Of T)) As Boolean
            Dim p As ITreeNode(Of T) = thisNode
            If p IsNot Nothing Then
                Do While p.ParentNode IsNot Nothing
                    If p.ParentNode Is possibleAncestorNode Then Return True
                    p = p.ParentNode
                Loop
            End If

            Return False
        End Function

        ''' <summary>
        ''' A plain reference check, so a root node compared with Nothing returns True.
        ''' </summary>
        <Extension()>
        Public Function IsChildOf(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T), possibleParentNode As ITreeNode(Of T)) As Boolean
            Return (thisNode.ParentNode Is possibleParentNode)
        End Function

        ''' <summary>
        ''' A top-level node in a tree is checked against the tree's children, and a root with no
        ''' tree has no siblings.
        ''' </summary>
        <Extension()>
        Public Function IsSiblingOf(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T), possibleSiblingNode As ITreeNode(Of T)) As Boolean
            If thisNode Is possibleSiblingNode Then Return False
            If possibleSiblingNode Is Nothing Then Return False
            If thisNode.IsRoot AndAlso thisNode.Tree IsNot Nothing Then
                Return thisNode.Tree.ChildNodes.Contains(possibleSiblingNode)
            Else
                Return (thisNode.ParentNode IsNot Nothing AndAlso thisNode.ParentNode.ChildNodes.Contains(possibleSiblingNode))
            End If
        End Function

        ''' <summary>
        ''' Runs lazily: the container is looked up when enumeration starts, and the node itself is
        ''' skipped by reference.
        ''' </summary>
        <Extension()>
        <DebuggerStepThrough()>
        Public Iterator Function Siblings(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T)) As IEnumerable(Of ITreeNode(Of T))
            Dim siblingsContainer As ITreeNodeContainer(Of T)
            If thisNode.IsRoot Then
                siblingsContainer = thisNode.Tree
            Else
                siblingsContainer = thisNode.ParentNode
            End If
            If siblingsContainer Is Nothing Then Return
            For Each node In siblingsContainer.ChildNodes
                If Not Object.ReferenceEquals(node, thisNode) Then Yield node
            Next
        End Function

        <Extension()>
        <DebuggerStepThrough()>
        Public Iterator Function Ancestors(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T)) As IEnumerable(Of ITreeNode(Of T))
            Dim ancestorNode = thisNode.ParentNode
            Do While ancestorNode IsNot Nothing
                Yield ancestorNode
                ancestorNode = ancestorNode.ParentNode
            Loop
        End Function

        ''' <summary>
        ''' Depth-first pre-order, so each child comes before its own descendants; every level nests
        ''' another iterator, so each item costs more in deep trees.
        ''' </summary>
        <Extension()>
        <DebuggerStepThrough()>
        Public Iterator Function Descendants(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T)) As IEnumerable(Of ITreeNode(Of T))
            For Each child In thisNode.ChildNodes
                Yield child
                For Each item In child.Descendants
                    Yield item
                Next
            Next
        End Function

        ''' <summary>
        ''' The order is decided entirely by traversalAlgorithm.FlattenNodes, including whether
        ''' thisNode itself appears.
        ''' </summary>
        <Extension()>
        <DebuggerStepThrough()>
        Public Iterator Function Descendants(Of T As ITreeNode(Of T))(thisNode As ITreeNode(Of T), traversalAlgorithm As ITreeTraversalAlgorythm(Of T)) As IEnumerable(Of ITreeNode(Of T))
            For Each item In traversalAlgorithm.FlattenNodes(thisNode)
                Yield item
            Next
        End Function
    End Module
End Namespace
