' A dialog that lets the user reorder the layout tree by drag and drop. On load it copies the
' model's explorer-bar hierarchy into an UltraTree, tags each tree node with its layout node, and
' skips node types marked to be browsed over. A drag is limited to one selected node within this
' tree. DragOver asks CanDragAndDropNode and drives the draw filter's drop highlight, and DragDrop
' repositions the tree node inside, before or after the highlighted target. Only OK writes back:
' UpdateModel detaches model nodes, rebuilds the child lists in tree order and calls
' EnsureIntegrity on each node.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.Properties

Namespace Views.Forms
Public Class DefaultLayoutReorderForm
    Inherits Form

#Region "Fields (bNOV)"

    ''' <summary>
    ''' DragDrop reads the target and the above/below choice from this filter's DropHightLightNode
    ''' and DropLinePosition, as left by the last DragOver.
    ''' </summary>
    Private WithEvents m_DrawFilter As New TreeViewDrawFilter
    ''' <summary>
    ''' The layout tree being reordered. It is changed only by UpdateModel, when OK is clicked.
    ''' </summary>
    Private m_Model As DefaultLayoutTree

    Private WithEvents m_HelpProvider As New Braretix.Win.Forms.HelpProvider
#End Region

#Region "Construction (bNOV)"

    Public Sub New(ByVal model As DefaultLayoutTree)
        InitializeComponent()

        Me.Icon = Braretix.Shared.Tools.ImageTools.CreateIconFromImage(Braretix.Gpl.UI.GplApplication.GetApplicationImage("ReorderSmall"), New Drawing.Size(16, 16))

        m_Model = model
        Me.utReorder.HideSelection = False
        Me.utReorder.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.None
        Me.utReorder.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.False
        ' Extended selection allows several selected nodes, but SelectionDragStart starts a drag
        ' only when exactly one is selected.
        Me.utReorder.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.utReorder.DrawFilter = m_DrawFilter
        Me.utReorder.AllowDrop = True

        m_HelpProvider.ShowHelpOnHelpButtonClicked = True
        m_HelpProvider.SetHelpKeyword(Me, "2000")
        m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
        m_HelpProvider.HelpNamespace = Braretix.Gpl.UI.GplApplication.GetHelpFileNamePath

    End Sub

#End Region

#Region "Mouse management (bNOV)"

    ''' <summary>
    ''' Pressing an unselected node makes it the only selection, so a drag that starts there carries
    ''' that node. Pressing inside an existing selection keeps that selection.
    ''' </summary>
    Private Sub utReorder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utReorder.MouseDown
        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode

        node = Me.utReorder.GetNodeFromPoint(e.Location)

        If Not node Is Nothing Then
            If Me.utReorder.SelectedNodes.Contains(node) = False Then
                Me.utReorder.SelectedNodes.Clear()
                node.Selected = True
            End If
        End If

    End Sub

    Private Sub utReorder_SelectionDragStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles utReorder.SelectionDragStart
        ' A selection of several nodes never starts a drag. The edge sensitivity is half the row
        ' height; a 17-pixel row gives 8, since CInt rounds 8.5 to even.
        If Me.utReorder.SelectedNodes.Count = 1 Then

            m_DrawFilter.EdgeSensitivity = CInt(Me.utReorder.SelectedNodes(0).Bounds.Height / 2)
            ' The tree node itself is the drag data, and DragOver reads it back by the
            ' UltraTreeNode type.
            Me.DoDragDrop(Me.utReorder.SelectedNodes(0), DragDropEffects.Move Or DragDropEffects.Copy)
        End If
    End Sub

    Private Sub utReorder_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles utReorder.DragOver
        ' Drag data that is not a tree node is refused, and any old highlight is cleared.
        If e.Data.GetDataPresent(GetType(Infragistics.Win.UltraWinTree.UltraTreeNode)) = False Then
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
            Exit Sub
        End If

        Dim draggedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim hightLightedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim point As Point

        draggedTreeNode = CType(e.Data.GetData(GetType(Infragistics.Win.UltraWinTree.UltraTreeNode)), Infragistics.Win.UltraWinTree.UltraTreeNode)

        ' Nodes dragged from another tree control are refused, so only this form's own nodes are
        ' reordered.
        If draggedTreeNode.Control IsNot Me.utReorder Then
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
            Exit Sub
        End If

        ' Drag coordinates arrive in screen space and are converted to client space before
        ' hit-testing. The same client point goes to the draw filter.
        point = Me.utReorder.PointToClient(New Point(e.X, e.Y))
        hightLightedTreeNode = Me.utReorder.GetNodeFromPoint(point)

        If hightLightedTreeNode Is Nothing Then
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
            Exit Sub
        End If

        ' Move is reported only for nodes that accept the drop, and the highlight follows them.
        ' Any other node clears the highlight.
        If Me.CanDragAndDropNode(draggedTreeNode, hightLightedTreeNode) Then
            e.Effect = DragDropEffects.Move
            m_DrawFilter.SetDropHighlightNode(hightLightedTreeNode, point)
        Else
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
        End If
    End Sub

	Private Sub utReorder_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles utReorder.DragDrop
        ' Only a drop that DragOver accepted as Move changes the tree. The highlight is cleared
        ' afterwards in every case.
        If (e.Effect And DragDropEffects.Move) = DragDropEffects.Move Then

            Dim draggedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode
            Dim hightLightedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode
            Dim draggedNode As GenericLayoutNode
            Dim highlightedNode As GenericLayoutNode

            ' The dragged node comes from the selection, not from e.Data. This holds because
            ' SelectionDragStart drags only a single selected node.
            draggedTreeNode = Me.utReorder.SelectedNodes(0)

            ' The target is the node the draw filter last highlighted, not a fresh hit-test at the
            ' drop point.
            hightLightedTreeNode = m_DrawFilter.DropHightLightNode

            ' Dropping a node onto itself does nothing. CanDragAndDropNode is checked again
            ' before any node is moved.
            If hightLightedTreeNode IsNot Nothing AndAlso hightLightedTreeNode IsNot Me.utReorder.SelectedNodes(0) AndAlso CanDragAndDropNode(draggedTreeNode, hightLightedTreeNode) Then
                draggedNode = CType(draggedTreeNode.Tag, GenericLayoutNode)
                highlightedNode = CType(hightLightedTreeNode.Tag, GenericLayoutNode)

                ' A target that can hold the dragged node as a child gets it appended to its
                ' children. Otherwise the node becomes a sibling after or before the target,
                ' following the drop line. For example, a panel dropped on a template node goes
                ' inside, since the template accepts panels.
                If InsertInsideNode(draggedTreeNode, hightLightedTreeNode) Then
                    draggedTreeNode.Reposition(hightLightedTreeNode.Nodes)
                Else
                    If m_DrawFilter.DropLinePosition = DropLinePosition.BelowNode Then
                        draggedTreeNode.Reposition(hightLightedTreeNode, Infragistics.Win.UltraWinTree.NodePosition.Next)
                    Else
                        draggedTreeNode.Reposition(hightLightedTreeNode, Infragistics.Win.UltraWinTree.NodePosition.Previous)
                    End If
                End If
                ' The moved node becomes the active and selected node, so it is ready for the next
                ' drag.
                Me.utReorder.ActiveNode = draggedTreeNode
                draggedTreeNode.Selected = True
            End If
        End If

        m_DrawFilter.ClearDropHighlight()
    End Sub

    ''' <summary>
    ''' Leaving the tree clears the highlight, so no stale target is drawn or used by a later drop.
    ''' </summary>
    Private Sub treeView_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles utReorder.DragLeave
        m_DrawFilter.ClearDropHighlight()

    End Sub

#End Region

#Region "DrawFilter management (bNOV)"

    ''' <summary>
    ''' Each Invalidate from the draw filter repaints the whole tree so that highlight changes
    ''' appear.
    ''' </summary>
    Private Sub m_DrawFilter_Invalidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DrawFilter.Invalidate
        Me.utReorder.Invalidate()
    End Sub

#End Region

#Region "Drag and drop management"

    ''' <summary>
    ''' A drop is allowed when both layout nodes have exactly the same runtime type, in which case
    ''' the node goes beside the target, or when InsertInsideNode accepts the target as a parent.
    ''' The type check uses GetType, so a subclass and its base do not match.
    ''' </summary>
    Private Function CanDragAndDropNode(ByVal draggedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal highlightedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim draggedNode As GenericLayoutNode
        Dim highlightedNode As GenericLayoutNode

        draggedNode = CType(draggedTreeNode.Tag, GenericLayoutNode)
        highlightedNode = CType(highlightedTreeNode.Tag, GenericLayoutNode)

        If draggedNode.GetType Is highlightedNode.GetType Then
            Return True
        ElseIf Me.InsertInsideNode(draggedTreeNode, highlightedTreeNode) Then
            Return True
		Else
			Return False
        End If

    End Function

    ''' <summary>
    ''' The target's own CanInsertChildNode decides first. An editor group is also accepted inside a
    ''' tab container, whatever the container's own rule says.
    ''' </summary>
    Private Function InsertInsideNode(ByVal draggedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal highlightedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim draggedNode As GenericLayoutNode
        Dim highlightedNode As GenericLayoutNode

        draggedNode = CType(draggedTreeNode.Tag, GenericLayoutNode)
        highlightedNode = CType(highlightedTreeNode.Tag, GenericLayoutNode)

        If highlightedNode.CanInsertChildNode(draggedNode) Then
            Return True
        ElseIf TypeOf draggedNode Is DefaultLayoutEditorGroupNode AndAlso TypeOf highlightedNode Is DefaultLayoutTabContainerNode Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Window management"

    ''' <summary>
    ''' Expanding everything makes all drop targets visible and reachable.
    ''' </summary>
    Private Sub DefaultLayoutReorderForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadTreeNode(m_Model.ExplorerBar, Me.utReorder.Nodes)
        Me.utReorder.ExpandAll()
    End Sub

    ''' <summary>
    ''' The model is changed only here. Cancel or closing the window leaves it as it was.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        UpdateModel()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Mirrors the model recursively. A browsed-over node gets no tree node of its own, and its
    ''' children are added to the current collection, one level up. Each created tree node's Nodes
    ''' collection becomes the target for that node's children.
    ''' </summary>
    Private Sub LoadTreeNode(ByVal modelNode As IDefaultLayoutTreeNode, ByVal treeNodes As Infragistics.Win.UltraWinTree.TreeNodesCollection)
        Dim newTreeNodes As Infragistics.Win.UltraWinTree.TreeNodesCollection

        newTreeNodes = treeNodes
        If Me.BrowseOverNode(modelNode) = False Then
            newTreeNodes = CreateTreeNode(modelNode, modelNode.DisplayName, modelNode.GetImage, newTreeNodes).Nodes
        End If

        If modelNode.HasChildren Then
            For Each node As IDefaultLayoutTreeNode In modelNode.ChildNodes
                LoadTreeNode(node, newTreeNodes)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads BrowseOver from a BrowseOverAttribute on the node's runtime type, inherited ones
    ''' included. Only the exact attribute type matches, and the first one found wins. Types without
    ''' it are shown.
    ''' </summary>
    Private Function BrowseOverNode(ByVal node As IDefaultLayoutTreeNode) As Boolean
        Dim attribs As List(Of Object)

        attribs = node.GetType.GetCustomAttributes(True).Where(Function(member As Object) member.GetType() Is GetType(BrowseOverAttribute)).ToList

        If attribs.Count > 0 Then
            Return CType(attribs(0), BrowseOverAttribute).BrowseOver
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The layout node kept in Tag is how the drag checks and UpdateModel get from tree nodes back
    ''' to the model.
    ''' </summary>
    Private Function CreateTreeNode(ByVal owner As IDefaultLayoutTreeNode, ByVal name As String, _
        ByVal image As Bitmap, ByVal treeNodes As Infragistics.Win.UltraWinTree.TreeNodesCollection) As Infragistics.Win.UltraWinTree.UltraTreeNode

        Dim result As Infragistics.Win.UltraWinTree.UltraTreeNode
        result = New Infragistics.Win.UltraWinTree.UltraTreeNode

        result.Tag = owner
        result.Text = name
        result.LeftImages.Add(image)

        treeNodes.Add(result)

        Return result
    End Function

#End Region

#Region "Model control (bNOV)"

    ''' <summary>
    ''' First detaches every model node except children of tab containers, which stay attached. Then
    ''' it rebuilds the child lists in the tree's order and lets each node in the rebuilt tree check
    ''' its integrity. The integrity pass walks a ToList snapshot, so changes made by
    ''' EnsureIntegrity do not alter the sequence being looped over.
    ''' </summary>
    Private Sub UpdateModel()
        For Each layoutnode As IDefaultLayoutTreeNode In m_Model.ExplorerBar.FlattenNodes
            If TypeOf layoutnode.ParentNode IsNot DefaultLayoutTabContainerNode Then
                layoutnode.Remove()
            End If
        Next

        InsertTreeNodeIntoModel(Me.utReorder.Nodes, m_Model.ExplorerBar)
        For Each layoutnode As IDefaultLayoutTreeNode In m_Model.ExplorerBar.FlattenNodes.ToList
            layoutnode.EnsureIntegrity()
        Next

    End Sub

    ''' <summary>
    ''' Appends each tree node's layout node to the model parent in tree order, then recurses.
    ''' Indexing model.ChildNodes(i) relies on the parent having had no children before this call,
    ''' so that index i is the node just added. For a tab container, the recursion targets its first
    ''' child, which kept its place because UpdateModel does not detach children of tab containers.
    ''' </summary>
    Private Sub InsertTreeNodeIntoModel(ByVal treeNodes As Infragistics.Win.UltraWinTree.TreeNodesCollection, ByVal model As IDefaultLayoutTreeNode)
        Dim nodeTag As Object
        Dim modelNode As IDefaultLayoutTreeNode
        Dim treeNode As Infragistics.Win.UltraWinTree.UltraTreeNode

        For i As Integer = 0 To treeNodes.Count - 1
            treeNode = treeNodes(i)
            nodeTag = treeNode.Tag

            modelNode = CType(nodeTag, IDefaultLayoutTreeNode)

            model.ChildNodes.Add(modelNode)

            'We have to skip the Editor tabs
            If TypeOf (nodeTag) Is DefaultLayoutTabContainerNode Then
                InsertTreeNodeIntoModel(treeNodes(i).Nodes, model.ChildNodes(i).ChildNodes(0))
            Else
                InsertTreeNodeIntoModel(treeNodes(i).Nodes, model.ChildNodes(i))
            End If
        Next

    End Sub

#End Region

End Class
End Namespace
