Imports System.Runtime.CompilerServices

Namespace Collections.Trees.Extensions
	''' <summary>
	''' This class contains extension methods usefull for the tree nodes.
	''' </summary>
	Public Module TreeNodeExtensions

		''' <summary>
		''' Returns the nodes sharing the same parent (or the same tree for root nodes) as the current node
		''' </summary>
		''' <returns></returns>
		<Extension()>
		Public Iterator Function GetSiblings(Of T As ITreeNode(Of T))(this As ITreeNode(Of T)) As IEnumerable(Of ITreeNode(Of T))
			If this.IsRoot AndAlso this.Tree IsNot Nothing Then
				For Each itn As ITreeNode(Of T) In this.Tree.ChildNodes
					If itn IsNot this Then
						Yield itn
					End If
				Next
			ElseIf this.ParentNode IsNot Nothing Then
				For Each itn2 As ITreeNode(Of T) In this.ParentNode.ChildNodes
					If itn2 IsNot this Then
						Yield itn2
					End If
				Next
			End If
		End Function

		''' <summary>
		''' Returns the parent nodes of the current node, from the nearest to the farthest
		''' </summary>
		''' <returns></returns>
		<Extension()>
		Public Iterator Function GetAncestors(Of T As ITreeNode(Of T))(this As ITreeNode(Of T)) As IEnumerable(Of ITreeNode(Of T))
			Dim parent As ITreeNode(Of T)

			parent = this.ParentNode
			While parent IsNot Nothing
				Yield parent
				parent = parent.ParentNode
			End While
		End Function

		''' <summary>
		''' Returns a flattened list of the nodes under the current node according to the traversal algorythm
		''' </summary>
		''' <returns></returns>
		<Extension()>
		Public Iterator Function GetDescendants(Of T As ITreeNode(Of T))(this As ITreeNode(Of T)) As IEnumerable(Of ITreeNode(Of T))
			For Each itn As ITreeNode(Of T) In TreeNodeContainerExtensions.FlattenNodes(Of T)(DirectCast(this, ITreeNodeContainer(Of T)))
				Yield itn
			Next
		End Function

		''' <summary>
		''' Returns a flattened list of the nodes under the current node according to the given traversal algorythm
		''' </summary>
		''' <returns></returns>
		<Extension()>
		Public Iterator Function GetDescendants(Of T As ITreeNode(Of T))(this As ITreeNode(Of T), ta As ITreeTraversalAlgorythm(Of T)) As IEnumerable(Of ITreeNode(Of T))
			For Each itn As ITreeNode(Of T) In TreeNodeContainerExtensions.FlattenNodes(Of T)(DirectCast(this, ITreeNodeContainer(Of T)), ta)
				Yield itn
			Next
		End Function
	End Module

End Namespace
