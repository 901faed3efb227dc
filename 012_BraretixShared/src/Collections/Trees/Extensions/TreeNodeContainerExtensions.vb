' Extension methods that let a tree node container be flattened into a sequence of its nodes, or
' walked with a callback, in breadth-first order by default or in an order the caller supplies.
' The callback forms consume the same sequences the flattening forms yield, so the traversal
' algorithm's FlattenNodes alone decides the visiting order.
Imports System.Runtime.CompilerServices

Namespace Collections.Trees.Extensions
    Public Module TreeNodeContainerExtensions
        <Extension()>
        Public Function GetDefaultTreeTraversalAlgorythm(Of T As ITreeNode(Of T))(thisContainer As ITreeNodeContainer(Of T))
            ' A new breadth-first traversal object is created on each call, so enumerations share
            ' no traversal state.
            Return New TreeBreadthFirstTraversal(Of T)()
        End Function

        <Extension()>
        <DebuggerStepThrough()>
        Public Iterator Function FlattenNodes(Of T As ITreeNode(Of T))(thisContainer As ITreeNodeContainer(Of T)) As IEnumerable(Of ITreeNode(Of T))
            ' This runs only when enumeration starts, so each enumeration of the result gets its
            ' own traversal object.
            Dim algorithm = thisContainer.GetDefaultTreeTraversalAlgorythm()
            For Each item In algorithm.FlattenNodes(thisContainer)
                Yield item
            Next
        End Function

        <Extension()>
        <DebuggerStepThrough()>
        Public Iterator Function FlattenNodes(Of T As ITreeNode(Of T))(thisContainer As ITreeNodeContainer(Of T), traversalAlgorithm As ITreeTraversalAlgorythm(Of T)) As IEnumerable(Of ITreeNode(Of T))
            For Each item In traversalAlgorithm.FlattenNodes(thisContainer)
                Yield item
            Next
        End Function

        ''' <summary>
        ''' Runs the callback on every node in the default breadth-first order.
        ''' </summary>
        <Extension()>
        Public Sub TraverseNodes(Of T As ITreeNode(Of T))(thisContainer As ITreeNodeContainer(Of T), callback As Action(Of ITreeNode(Of T)))
            For Each item In FlattenNodes(thisContainer)
                ' The callback runs eagerly as each node is yielded; if it throws, the walk stops
                ' at that node.
                callback(item)
            Next
        End Sub

        ''' <summary>
        ''' Same as above, but the caller picks the order.
        ''' </summary>
        <Extension()>
        Public Sub TraverseNodes(Of T As ITreeNode(Of T))(thisContainer As ITreeNodeContainer(Of T), callback As Action(Of ITreeNode(Of T)), traversalAlgorithm As ITreeTraversalAlgorythm(Of T))
            For Each item In traversalAlgorithm.FlattenNodes(thisContainer)
                callback(item)
            Next
        End Sub
    End Module
End Namespace
