Namespace Collections
	''' <summary>
	''' Class used to flatten ITreeNode objects implementing a depth first algorythm
	''' </summary>
	''' <typeparam name="T"></typeparam>
	Partial Public Class TreeDepthFirstTraversal(Of T As {ITreeNode(Of T)})
		Implements ITreeTraversalAlgorythm(Of T)

		''' <summary>
		''' Flatten all nodes contained in the current tree or node using a depth first algorythm
		''' </summary>
		''' <returns></returns>
		Public Iterator Function FlattenNodes(this As ITreeNodeContainer(Of T)) As IEnumerable(Of ITreeNode(Of T)) Implements ITreeTraversalAlgorythm(Of T).FlattenNodes
			Dim itc, itc3 As ITreeNodeContainer(Of T)
			Dim sti, sti3 As Integer
			Dim tup, tup2 As Tuple(Of ITreeNodeContainer(Of T), Integer)
			Dim itn, itn2 As ITreeNode(Of T)

			Select Case Me.TraversalMode
				Case Braretix.[Shared].Collections.TreeDepthFirstTraversalMode.PreOrder
					'Reference: https://en.wikipedia.org/wiki/Depth-first_search

					'Create a stack for the nodes
					Dim s As New Stack(Of Tuple(Of ITreeNodeContainer(Of T), Integer))
					'Push the current tree
					s.Push(Tuple.Create(Of ITreeNodeContainer(Of T), Integer)(this, 0))

					'We process the stack
					While s.Count > 0
						'Pop a tree and the start index
						tup = s.Pop()
						itc = tup.Item1
						sti = tup.Item2

						'Possibly terminate the search
						If sti >= itc.ChildNodes.Count Then Continue While

						'Add the first child node
						itn = itc.ChildNodes(sti)

						'We output the node before its child nodes
						Yield itn

						'Resume the current list at the next index, after the child nodes of the node
						s.Push(Tuple.Create(Of ITreeNodeContainer(Of T), Integer)(tup.Item1, tup.Item2 + 1))
						s.Push(Tuple.Create(Of ITreeNodeContainer(Of T), Integer)(DirectCast(itn, ITreeNodeContainer(Of T)), 0))
					End While

				Case Braretix.[Shared].Collections.TreeDepthFirstTraversalMode.PostOrder
					'Reference: https://en.wikipedia.org/wiki/Depth-first_search

					'Create a stack for the nodes
					Dim s As New Stack(Of Tuple(Of ITreeNodeContainer(Of T), Integer))
					'Push the current tree
					s.Push(Tuple.Create(Of ITreeNodeContainer(Of T), Integer)(this, 0))

					While s.Count > 0
						'Pop a tree and the start index
						tup2 = s.Pop()
						itc3 = tup2.Item1
						sti3 = tup2.Item2

						If sti3 < itc3.ChildNodes.Count Then
							'Put the list on the stack
							s.Push(Tuple.Create(Of ITreeNodeContainer(Of T), Integer)(tup2.Item1, tup2.Item2 + 1))

							'Add the first child node
							itn = itc3.ChildNodes(sti3)
							s.Push(Tuple.Create(Of ITreeNodeContainer(Of T), Integer)(DirectCast(itn, ITreeNodeContainer(Of T)), 0))
						Else
							If tup2.Item1 Is this Then Continue While
							itn2 = DirectCast(tup2.Item1, ITreeNode(Of T))

							'We need to output the current node
							Yield itn2
						End If
					End While
				Case Else
					'This shouldn't happen...
			End Select
		End Function
	End Class
End Namespace
