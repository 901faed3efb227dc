' Lists every node under a container lazily in depth-first order, pre-order or post-order by the
' mode given at construction. A stack holds one child enumerator per level being walked: the top
' one advances, a node with children pushes their enumerator, and an exhausted enumerator is
' popped.
Option Strict On

Imports System.Collections.Generic

Namespace Collections

	Public Class TreeDepthFirstTraversal(Of T As ITreeNode(Of T))

		Implements ITreeTraversalAlgorythm(Of T)

#Region " MEMBRES PRIVÉS "

		Private m_TraversalMode As TreeDepthFirstTraversalMode

#End Region

#Region " PROPRIÉTÉS PUBLIQUES "

		Public ReadOnly Property TraversalMode() As TreeDepthFirstTraversalMode
			Get
				Return Me.m_TraversalMode
			End Get
		End Property

#End Region

#Region " CONSTRUCTEURS "

		Public Sub New(ByVal traversalMode As TreeDepthFirstTraversalMode)

			Me.m_TraversalMode = traversalMode

		End Sub

#End Region

#Region " MÉTHODES PUBLIQUES "

		<System.Diagnostics.DebuggerStepThrough()> _
		Public Iterator Function FlattenNodes(ByVal container As ITreeNodeContainer(Of T)) As IEnumerable(Of ITreeNode(Of T)) Implements ITreeTraversalAlgorythm(Of T).FlattenNodes

			Dim stack As New Stack(Of IEnumerator(Of T))
			Dim current As T
			Dim children As IEnumerator(Of T)
			Dim mode As TreeDepthFirstTraversalMode = Me.TraversalMode

			If container Is Nothing Then
				Exit Function
			End If

			stack.Push(DirectCast(container.ChildNodes.GetEnumerator, IEnumerator(Of T)))

			While stack.Count > 0

				children = stack.Peek

				If Not children Is Nothing AndAlso children.MoveNext Then

					current = children.Current

					If mode = TreeDepthFirstTraversalMode.PreOrder Then

						Yield current

					End If

					If Not current.ChildNodes Is Nothing AndAlso current.ChildNodes.Count > 0 Then

						stack.Push(DirectCast(current.ChildNodes.GetEnumerator, IEnumerator(Of T)))

					ElseIf mode = TreeDepthFirstTraversalMode.PostOrder Then

						Yield current

					End If

				Else

					stack.Pop()

					' After the pop, the enumerator below still has Current on the parent, so
					' post-order yields the parent once all its children are done; for A (holding
					' A1, A2) then B, post-order gives A1, A2, A, B and pre-order gives A, A1, A2,
					' B.
					If mode = TreeDepthFirstTraversalMode.PostOrder AndAlso stack.Count > 0 Then

						Yield stack.Peek.Current

					End If

				End If

			End While

		End Function

#End Region

	End Class

End Namespace
