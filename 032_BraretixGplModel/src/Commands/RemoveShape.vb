' Records removing a shape from a drawing document so that the removal can be undone. Before
' removal, the constructor snapshots block state: links and resource index for limited-resource
' shapes, and page setup for user-customizable composite blocks and their children, recursively.
' Execute only removes the shape. Undo puts the shape back and reapplies that snapshot, which is
' taken once and never refreshed.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Linq

Namespace Commands

	''' <summary>
	''' <para>Represents an action of removing a <see cref="Shape"/> from a document.</para>
	''' </summary>
	Public Class RemoveShape
		Inherits Command

		''' <summary>
		''' Creates a new instance of the <see cref="RemoveShape"/> class.
		''' </summary>
		''' <param name="document">The <see cref="IDrawingDocument"/>.</param>
		''' <param name="shape">The <see cref="Shape"/> to remove from the document.</param>
		Public Sub New(ByVal document As IDrawingDocument, ByVal shape As Shape)
			MyBase.New()
			m_Document = document
			m_Shape = shape
			Backup(shape)
		End Sub

		#Region "Fields"

		Private m_Document As IDrawingDocument
		Private m_Shape As Shape

		#End Region

		#Region "Methods"

		''' <summary>
		''' Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			' A resource that now has index -1 but has a saved index, and that auto-assigns, keeps
			' AutoAssign off while it is re-added, so Restore brings back the saved index. The
			' finally block turns AutoAssign back on even if re-adding fails.
			Dim unAssignedList As New List(Of ILimitedResource)
			Try
				For Each state As KeyValuePair(Of Blocks.BlockState, Shape) In Me.m_Backup
					If TypeOf state.Value Is ILimitedResource Then
						Dim resource As ILimitedResource = DirectCast(state.Value, ILimitedResource)
						If Not resource.IndexProperty.Index = -1 Then
							Continue For
						End If

						If Not state.Key.ResourceIndex >= 0 Then
							Continue For
						End If

						If Not resource.IndexProperty.AutoAssign Then
							Continue For
						End If

						unAssignedList.Add(resource)
						resource.IndexProperty.AutoAssign = False
					End If
				Next
				m_Document.Shapes.Add(m_Shape)
				Restore()
			Finally
				For Each resource As ILimitedResource In unAssignedList
					resource.IndexProperty.AutoAssign = True
				Next

			End Try
		End Sub

		''' <summary>
		''' Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()
			m_Document.Shapes.Remove(m_Shape)
		End Sub

		Private Sub Backup(ByVal shape As Shape)
			If TypeOf (shape) Is ILimitedResource Then
				m_Backup.Add(New BlockState(shape, Blocks.BlockStateOptions.Links Or Blocks.BlockStateOptions.Resource), shape)
			ElseIf TypeOf shape Is CompositeBlock AndAlso DirectCast(shape, CompositeBlock).UserCustomizable Then
				Dim cmp As CompositeBlock = DirectCast(shape, CompositeBlock)
				m_Backup.Add(New BlockState(cmp, Blocks.BlockStateOptions.PageSetup), cmp)
				For Each s As Shape In cmp.Shapes
					Backup(s)
				Next
			End If
		End Sub

		Private m_Backup As New Dictionary(Of Blocks.BlockState, Shape)

		Private Sub Restore()
			For Each pair As KeyValuePair(Of Blocks.BlockState, Shape) In m_Backup

				If TypeOf pair.Value Is ILimitedResource Then
					Dim resource As ILimitedResource = CType(pair.Value, ILimitedResource)
					' With AutoAssign on, the resource gets a fresh index, so only its links are
					' restored. With AutoAssign off, including resources switched off in Undo, the
					' saved index is restored too.
					If resource.IndexProperty.AutoAssign Then
						pair.Key.Restore(CType(pair.Value, Block), BlockStateOptions.Links)
					Else
						pair.Key.Restore(CType(pair.Value, Block), BlockStateOptions.Links Or BlockStateOptions.Resource)
					End If
				ElseIf TypeOf pair.Value Is CompositeBlock AndAlso DirectCast(pair.Value, CompositeBlock).UserCustomizable Then
					pair.Key.Restore(CType(pair.Value, Block), BlockStateOptions.PageSetup)
				End If
			Next
		End Sub

		#End Region

	End Class

End Namespace
