Namespace Collections
	''' <summary>
	''' Class used to flatten ITreeNode objects implementing a breadth first algorythm
	''' </summary>
	''' <typeparam name="T"></typeparam>
	Public Class TreeBreadthFirstTraversal(Of T As {ITreeNode(Of T)})
		Implements ITreeTraversalAlgorythm(Of T)

		''' <summary>
		''' Flatten all nodes contained in the current tree or node using a breadth first algorythm
		''' </summary>
		''' <returns></returns>
		Public Iterator Function FlattenNodes(this As ITreeNodeContainer(Of T)) As IEnumerable(Of ITreeNode(Of T)) Implements ITreeTraversalAlgorythm(Of T).FlattenNodes
			Dim itn2 As ITreeNode(Of T)

			Dim queue As New Queue(Of ITreeNode(Of T))()
			For Each itn As ITreeNode(Of T) In this.ChildNodes
				queue.Enqueue(itn)
			Next

			While queue.Count > 0
				itn2 = queue.Dequeue()
				Yield itn2

				For Each itn As ITreeNode(Of T) In itn2.ChildNodes
					queue.Enqueue(itn)
				Next
			End While
		End Function
	End Class
End Namespace
