' Lists every node under a container lazily, level by level. A queue holds the containers still to
' visit; each dequeued container is enumerated in order, and any node with children queues its
' ChildNodes behind the others.
Option Strict On

Imports System.Collections.Generic

Namespace Collections

	Public Class TreeBreadthFirstTraversal(Of T As ITreeNode(Of T))

		Implements ITreeTraversalAlgorythm(Of T)

#Region " MÉTHODES PUBLIQUES "

		<System.Diagnostics.DebuggerStepThrough()> _
		Public Iterator Function FlattenNodes(ByVal container As ITreeNodeContainer(Of T)) As IEnumerable(Of ITreeNode(Of T)) Implements ITreeTraversalAlgorythm(Of T).FlattenNodes

			Dim queue As New Queue(Of ITreeNodeContainer(Of T))
			Dim nodes As IEnumerator(Of T)

			If Not container Is Nothing Then
				queue.Enqueue(container)
			End If

			While queue.Count > 0

				' The container itself is enumerated, not its ChildNodes; for children A (holding
				' A1) and B, the output is A, B, A1.
				nodes = DirectCast(queue.Dequeue.GetEnumerator, IEnumerator(Of T))

				While Not nodes Is Nothing AndAlso nodes.MoveNext

					Dim node As ITreeNode(Of T) = nodes.Current

					Yield node

					If Not node.ChildNodes Is Nothing AndAlso node.ChildNodes.Count > 0 Then

						queue.Enqueue(node.ChildNodes)

					End If

				End While

			End While

		End Function

#End Region

	End Class

End Namespace
