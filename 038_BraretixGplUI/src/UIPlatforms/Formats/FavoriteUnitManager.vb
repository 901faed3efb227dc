' This dialog shows the favorite unit configuration elements supplied by the assigned
' RecentUnitManager in a flat tree. The user can reorder them by dragging within the tree and
' remove one through a right-click popup. Edits stay in the tree until OK, which passes the node
' order back to the manager; Cancel leaves the manager untouched. During a drag, DragOver records
' the target in the shared TreeViewDrawFilter, and DragDrop then reads that target and its
' drop-line position to place the node.
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.UI.Utils
Namespace UIPlatforms.Formats
Public Class FavoriteUnitManager

    ''' <summary>
    ''' Must be assigned before the form loads, because the Load handler reads the favorites through
    ''' it.
    ''' </summary>
    Private m_RecentUnitManager As RecentUnitManager

    ''' <summary>
    ''' Declared WithEvents so its Invalidate and QueryStateAllowedForNode handlers below bind. The
    ''' constructor makes this same instance the tree's DrawFilter, so the drag handlers and the
    ''' painting share one drop target.
    ''' </summary>
    Private WithEvents m_DrawFilter As TreeViewDrawFilter = New TreeViewDrawFilter()
	
	Public Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call.
		lstFavorites.HideSelection = False
		' HideSelection is False so the selection stays visible when focus leaves the tree.
		lstFavorites.ScrollBounds = ScrollBounds.ScrollToFill
		lstFavorites.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.False
		' Several nodes can be selected, but drag and removal act only when exactly one is.
		lstFavorites.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
		lstFavorites.DrawFilter = m_DrawFilter
		' Without AllowDrop the tree raises no DragOver or DragDrop events.
		lstFavorites.AllowDrop = True

	End Sub

	Public Property RecentUnitManager As RecentUnitManager
		Get
			Return m_RecentUnitManager
		End Get
		Set(ByVal value As RecentUnitManager)
			m_RecentUnitManager = value
		End Set
	End Property

	Private Sub FormatCreator_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		LoadFavorites()
	End Sub

	''' <summary>
	''' Favorites are written back only here, so edits are discarded when the dialog closes any
	''' other way.
	''' </summary>
	Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
		UpdateFavorites()
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub
	
	Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub


	Private Sub lstFavorites_MouseDown(sender As Object, e As MouseEventArgs) Handles lstFavorites.MouseDown
		Dim clickedNode As UltraTreeNode = lstFavorites.GetNodeFromPoint(e.Location)
		' A press outside the current selection replaces it with the clicked node, so the popup
		' and a drag act on that node. A press inside the selection leaves it unchanged.
		If (Not clickedNode Is Nothing) AndAlso (Not lstFavorites.SelectedNodes.Contains(clickedNode)) Then
			lstFavorites.SelectedNodes.Clear()
			clickedNode.Selected = True
		End If
	End Sub

	Private Sub lstFavorites_MouseUp(sender As Object, e As MouseEventArgs) Handles lstFavorites.MouseUp
		If ((e.Button And System.Windows.Forms.MouseButtons.Right) = System.Windows.Forms.MouseButtons.Right) Then
			' The popup opens only when the cursor is over a node.
			If (Not lstFavorites.GetNodeFromPoint(lstFavorites.PointToClient(Control.MousePosition)) Is Nothing) Then
				ShowFavoritesContextMenu()
			End If
		End If
	End Sub

	Private Sub utmMain_ToolClick(sender As Object, e As ToolClickEventArgs) Handles utmMain.ToolClick
		Select Case e.Tool.Key
			Case "RemoveFromFavorites" : RemoveFromFavorites()
		End Select
	End Sub

	Private Sub LoadFavorites()
		lstFavorites.Nodes.Clear()
        For Each uce As UnitConfigurationElement In Me.RecentUnitManager.GetFavoriteConfigurationElements()
            Dim node As UltraTreeNode = New UltraTreeNode
            ' The Tag holds the element itself, and saving, removal and dragging all read it back
            ' from there.
            node.Tag = uce
            node.Text = uce.UnitText
            With node
                .LeftImages.Add(GplApplication.GetApplicationImage("Format"))
                .Override.NodeDoubleClickAction = NodeDoubleClickAction.ToggleExpansion
            End With
            lstFavorites.Nodes.Add(node)
        Next uce
	End Sub

	Private Sub UpdateFavorites()
		Dim uceList As List(Of UnitConfigurationElement) = New List(Of UnitConfigurationElement)()
		' The tree's node order after any drags becomes the new favorites order, and removed nodes
		' are simply left out.
		For Each node As UltraTreeNode In lstFavorites.Nodes
			uceList.Add(CType(node.Tag, UnitConfigurationElement))
		Next node
        Me.RecentUnitManager.UpdateFavoriteConfigurationElements(uceList)
	End Sub
	
	Private Sub ShowFavoritesContextMenu()
		If (lstFavorites.SelectedNodes.Count = 1) AndAlso (TypeOf (lstFavorites.SelectedNodes(0).Tag) Is UnitConfigurationElement) Then
			utmMain.Tools("RemoveFromFavorites").SharedProps.Enabled = True
			utmMain.ShowPopup("FavoritePopup")
		End If
	End Sub
	
	Private Sub RemoveFromFavorites()
		If (lstFavorites.SelectedNodes.Count = 1) AndAlso (TypeOf (lstFavorites.SelectedNodes(0).Tag) Is UnitConfigurationElement) Then
			' The index is taken before removal so that selection moves to the node that took its
			' place. With three nodes, removing index 2 clamps the index to 1, the new last node.
			' Removing the only node gives -1, so nothing is selected.
			Dim index As Integer = lstFavorites.Nodes.IndexOf(lstFavorites.SelectedNodes(0))
			lstFavorites.Nodes.Remove(lstFavorites.SelectedNodes(0))
			If index >= lstFavorites.Nodes.Count Then index = (lstFavorites.Nodes.Count - 1)
			If index >= 0 Then lstFavorites.Nodes(index).Selected = True
		End If
	End Sub

	Private Sub treeView_SelectionDragStart(ByVal sender As Object, ByVal e As EventArgs) Handles lstFavorites.SelectionDragStart
		If (lstFavorites.SelectedNodes.Count = 1) AndAlso (TypeOf (lstFavorites.SelectedNodes(0).Tag) Is UnitConfigurationElement) Then
			' The draw filter gets half the dragged row's height, so a 20-pixel row gives 10.
			m_DrawFilter.EdgeSensitivity = CInt(lstFavorites.SelectedNodes(0).Bounds.Height / 2)
			' The dragged data is the node itself, which DragOver checks for its type and owning
			' tree.
			DoDragDrop(lstFavorites.SelectedNodes(0), DragDropEffects.Copy Or DragDropEffects.Move)
		End If
	End Sub

	Private Sub treeView_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles lstFavorites.DragOver

		' The object being dragged must be an UltraTreeNode
		If Not e.Data.GetDataPresent(GetType(UltraTreeNode)) Then
			e.Effect = DragDropEffects.None
			' Clearing the highlight on every rejection matters because DragDrop ignores the drop
			' only when no highlight node remains.
			m_DrawFilter.ClearDropHighlight()
			Return
		End If

		' The object being dragged must come from this tree
		Dim draggedNode As UltraTreeNode = CType(e.Data.GetData(GetType(UltraTreeNode)), UltraTreeNode)
		If draggedNode.Control IsNot lstFavorites Then
			e.Effect = DragDropEffects.None
			m_DrawFilter.ClearDropHighlight()
			Return
		End If

		' There must be a node beneath the given Point
		Dim locPoint As Point = lstFavorites.PointToClient(New Point(e.X, e.Y))
		Dim targetNode As UltraTreeNode = lstFavorites.GetNodeFromPoint(locPoint)
		If targetNode Is Nothing Then
			e.Effect = DragDropEffects.None
			m_DrawFilter.ClearDropHighlight()
			Return
		End If

		' Move is offered even though the drag also allows Copy, because DragDrop acts only when
		' the Move bit is set.
		e.Effect = DragDropEffects.Move
		m_DrawFilter.SetDropHighlightNode(targetNode, locPoint)
	End Sub

	Private Sub treeView_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles lstFavorites.DragDrop

		' The dragged node is read from the selection rather than from e.Data. A drop onto the
		' dragged node itself does nothing.
		If ((e.Effect And DragDropEffects.Move) = DragDropEffects.Move) AndAlso (CType(lstFavorites.SelectedNodes(0).Tag, UnitConfigurationElement) IsNot Nothing) AndAlso (m_DrawFilter.DropHightLightNode IsNot Nothing) AndAlso (m_DrawFilter.DropHightLightNode IsNot lstFavorites.SelectedNodes(0)) Then
			Dim draggedNode As UltraTreeNode = lstFavorites.SelectedNodes(0)
			' AboveNode places the dragged node before the target; any other position places it
			' after the target.
			If (m_DrawFilter.DropLinePosition = DropLinePosition.AboveNode) Then
				draggedNode.Reposition(m_DrawFilter.DropHightLightNode, NodePosition.Previous)
			Else
				draggedNode.Reposition(m_DrawFilter.DropHightLightNode, NodePosition.Next)
			End If

			lstFavorites.ActiveNode = draggedNode
			draggedNode.Selected = True
		End If

		' The highlight is cleared whether or not a move happened.
		m_DrawFilter.ClearDropHighlight()
	End Sub

	Private Sub treeView_DragLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lstFavorites.DragLeave
		m_DrawFilter.ClearDropHighlight()
	End Sub

	''' <summary>
	''' The tree is repainted whenever the draw filter reports a change, so drop lines appear and
	''' disappear.
	''' </summary>
	Private Sub m_DrawFilter_Invalidate(ByVal sender As Object, ByVal e As EventArgs) Handles m_DrawFilter.Invalidate
		lstFavorites.Invalidate()
	End Sub

	Private Sub m_DrawFilter_QueryStateAllowedForNode(ByVal sender As Object, ByVal e As TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode
		' Only nodes holding an element accept a drop line above or below them. Any other node
		' allows none.
		If (TypeOf (e.Node.Tag) Is UnitConfigurationElement) Then
			e.StatesAllowed = (DropLinePosition.AboveNode Or DropLinePosition.BelowNode)
		Else
			e.StatesAllowed = DropLinePosition.None
		End If
	End Sub

	Private Sub btnExport_Click(sender As System.Object, e As System.EventArgs) Handles btnExport.Click
		Throw New NotImplementedException("Favorite format export not implemented yet")
	End Sub

	Private Sub btnImport_Click(sender As System.Object, e As System.EventArgs) Handles btnImport.Click
		Throw New NotImplementedException("Favorite format import not implemented yet")
	End Sub
End Class
End Namespace
