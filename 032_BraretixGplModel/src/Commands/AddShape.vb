' Records adding a shape to a drawing document so that the addition can be undone and redone.
' Alongside the shape it snapshots block state: links and resource index for limited-resource
' shapes, and page setup for user-customizable composite blocks and, recursively, their children.
' Execute adds the shape and reapplies the snapshot. Undo retakes the snapshot and then removes
' the shape.
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Collections.Generic
Imports System.Linq

Namespace Commands

	''' <summary> 
	''' <para>Represents an action of adding a <see cref="Shape"/> to a document.</para>
	''' </summary>
	Public Class AddShape
		Inherits Command

		''' <summary>
		''' Creates a new instance of the <see cref="AddShape"/> class.
		''' </summary>
		''' <param name="document">The <see cref="IDrawingDocument"/>.</param>
		''' <param name="shape">The <see cref="Shape"/> to add to the document.</param>
		Public Sub New(ByVal document As IDrawingDocument, ByVal shape As Shape)
			MyBase.New()
			m_Document = document
			m_Shape = shape

			Backup(shape)
		End Sub

		''' <summary>
		''' With hysteresis True, no snapshot is taken here. The first Execute takes it after the
		''' shape is in the document instead of restoring one.
		''' </summary>
		Public Sub New(ByVal document As IDrawingDocument, ByVal shape As Shape, ByVal hysteresis As Boolean)
			MyBase.New()
			m_Document = document
			m_Shape = shape
			m_Hysteresis = hysteresis

			If (Not m_Hysteresis) Then
				Backup(shape)
			End If
		End Sub

		#Region "Fields"

		Private m_Document As IDrawingDocument
		Private m_Shape As Shape
		Private m_Hysteresis As Boolean = False

		#End Region

		#Region "Methods"

		''' <summary>
		''' Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			' The snapshot is retaken while the shape is still in the document. A later redo
			' therefore restores its links and index as they were at undo time, not at
			' construction.
			m_Backup.Clear()
			Backup(m_Shape)
			m_Document.Shapes.Remove(m_Shape)
		End Sub

		''' <summary>
		''' Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()

			' Some resources have an index of -1 now but an index of zero or more in the snapshot,
			' and still auto-assign. These get AutoAssign turned off while the shape is added.
			' Restore then sees AutoAssign off and brings back the saved index instead of leaving
			' room for a new one.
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
				If m_Hysteresis Then
					m_Hysteresis = False
					Backup(m_Shape)
				Else
					Restore()
				End If

			Finally
				' This runs even if adding or restoring throws, and turns auto-assign back on only
				' for the resources switched off above.
				For Each resource As ILimitedResource In unAssignedList
					resource.IndexProperty.AutoAssign = True
				Next
			End Try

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
