Imports System.Runtime.CompilerServices

Namespace Collections.Trees.Extensions
	''' <summary>
	''' This class contains extension methods usefull for the various node containers.
	''' </summary>
	Public Module TreeNodeContainerExtensions

		''' <summary>
		''' Returns the setted or default tree traversal algorythm used to flatten the nodes contained in the current node.
		''' </summary>
		<Extension()>
		Public Function GetDefaultTreeTraversalAlgorythm(Of T As ITreeNode(Of T))(this As ITreeNodeContainer(Of T)) As ITreeTraversalAlgorythm(Of T)
			Dim ta As ITreeTraversalAlgorythm(Of T)

			If IsNothing(this.TraversalAlgorythm) Then
				'By default we use the breadth first algorythm
				ta = New TreeBreadthFirstTraversal(Of T)()
			Else
				ta = this.TraversalAlgorythm
			End If

			Return ta
		End Function

		''' <summary>
		''' Returns a flattened list of nodes according to the traversal algorythm
		''' </summary>
		''' <returns></returns>
		<Extension()>
		Public Iterator Function FlattenNodes(Of T As ITreeNode(Of T))(this As ITreeNodeContainer(Of T)) As IEnumerable(Of ITreeNode(Of T))
			Dim ta As ITreeTraversalAlgorythm(Of T)

			ta = GetDefaultTreeTraversalAlgorythm(Of T)(this)

			For Each itn As ITreeNode(Of T) In ta.FlattenNodes(this)
				Yield itn
			Next
		End Function

		''' <summary>
		''' Returns a flattened list of nodes according to the given traversal algorythm
		''' </summary>
		''' <returns></returns>
		<Extension()>
		Public Iterator Function FlattenNodes(Of T As ITreeNode(Of T))(this As ITreeNodeContainer(Of T), ta As ITreeTraversalAlgorythm(Of T)) As IEnumerable(Of ITreeNode(Of T))
			For Each itn As ITreeNode(Of T) In ta.FlattenNodes(this)
				Yield itn
			Next
		End Function
	End Module

End Namespace
