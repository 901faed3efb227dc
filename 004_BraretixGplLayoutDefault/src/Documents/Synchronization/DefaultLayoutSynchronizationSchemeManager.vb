' Owns the document's scheme container and converts between layout tree nodes and the serializable
' references that schemes store. A reference records a node's full runtime type name and its Id.
' Resolving a reference walks the flattened layout tree and returns the first node whose type name
' and id both match. It returns Nothing when no node matches, for example after the node was
' deleted or its id changed.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Braretix.Shared.Collections.Trees.Extensions

Namespace Documents.Synchronization
	Public Class DefaultLayoutSynchronizationSchemeManager

		Private m_Document As DefaultLayoutDocument
		''' <summary>
		''' Starts out empty. The synchronization manager reads its schemes when it is constructed.
		''' </summary>
		Private m_SchemeContainer As New DefaultLayoutSynchronizationSchemeContainer

		Public ReadOnly Property Document As DefaultLayoutDocument
			Get
				Return m_Document
			End Get
		End Property

		Public ReadOnly Property SchemeContainer As DefaultLayoutSynchronizationSchemeContainer
			Get
				Return m_SchemeContainer
			End Get
		End Property

		Public Sub New(document As DefaultLayoutDocument)
			m_Document = document
		End Sub

		Public Function GetLayoutNodeReferences(nodes As IEnumerable(Of IDefaultLayoutTreeNode)) As List(Of DefaultLayoutSynchronizationTreeNodeReference)
			Dim result As New List(Of DefaultLayoutSynchronizationTreeNodeReference)
			For Each node In nodes
				result.Add(GetLayoutNodeReference(node))
			Next
			Return result
		End Function

		Public Function GetLayoutNodeReference(node As IDefaultLayoutTreeNode) As DefaultLayoutSynchronizationTreeNodeReference
			Dim result As New DefaultLayoutSynchronizationTreeNodeReference
			' The type name is stored along with the id, so two nodes of different types that
			' share an id resolve separately.
			result.NodeTypeName.Value = node.GetType.FullName
			result.NodeId.Value = node.Id
			result.Save()
			Return result
		End Function

		Public Function GetLayoutNodeFromReference(nodeReference As DefaultLayoutSynchronizationTreeNodeReference) As IDefaultLayoutTreeNode
			' A linear search over every node for each reference, so resolving many references
			' costs one full tree walk apiece.
			For Each node As IDefaultLayoutTreeNode In Document.LayoutTree.FlattenNodes
				If String.Equals(node.GetType.FullName, nodeReference.NodeTypeName.Value) AndAlso String.Equals(node.Id, nodeReference.NodeId.Value) Then
					Return node
				End If
			Next
			Return Nothing
		End Function

	End Class
End Namespace
