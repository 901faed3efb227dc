Imports Braretix.Gpl.UI.Utils
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree

Namespace UIPlatforms.Formats
''' <summary>
''' This class represents the favorite format manager form. It lets the user remove
''' items from the favorite list and reorder them.
''' </summary>
''' <remarks></remarks>
Public Class FavoriteFormatManager


    Private m_Application As GplApplication
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Private m_RecentFormatHelper As RecentFormatHelper
    Public ReadOnly Property RecentFormatHelper() As RecentFormatHelper
        Get
            If m_RecentFormatHelper Is Nothing Then
                ' Application must be set before the first read of this property, which happens on
                ' Load. The helper is built once from the project current at that moment and
                ' reused for the life of the form.
                m_RecentFormatHelper = New RecentFormatHelper(Application.ProjectManager.Project)
            End If
            Return m_RecentFormatHelper
        End Get
    End Property

#Region "Loaded"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' The selection stays visible while focus is on the buttons. Extended selection permits
        ' several nodes, but remove and drag act only when one is selected.
        Me.lstFavorites.HideSelection = False
        Me.lstFavorites.ScrollBounds = ScrollBounds.ScrollToLastItem

        Me.lstFavorites.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.False
        Me.lstFavorites.Override.SelectionType = SelectType.Extended

        ' VB field initializers run before this constructor body, so m_DrawFilter already exists
        ' here.
        Me.lstFavorites.DrawFilter = Me.m_DrawFilter
        Me.lstFavorites.AllowDrop = True
    End Sub

#End Region
#Region "Event Handlers"

    Private Sub FormatCreator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadFavorites()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        UpdateFavorites()
        ' If UpdateFavorites throws, these lines are not reached and the dialog stays open.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' A press on an unselected node makes it the only selection. A press on a node that is already
    ''' selected leaves a multi-selection intact. This lets the context menu, Remove and drag act on
    ''' the node under the mouse.
    ''' </summary>
    Private Sub lstFavorites_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstFavorites.MouseDown
        Dim itemUnderMouse As UltraTreeNode = Me.lstFavorites.GetNodeFromPoint(e.Location)
        If itemUnderMouse IsNot Nothing AndAlso Not Me.lstFavorites.SelectedNodes.Contains(itemUnderMouse) Then
            Me.lstFavorites.SelectedNodes.Clear()
            itemUnderMouse.Selected = True
        End If
    End Sub

    Private Sub lstFavorites_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstFavorites.MouseUp
        If (e.Button And MouseButtons.Right) = MouseButtons.Right Then
            ' MousePosition is in screen coordinates and is converted before hit-testing.
            If Me.lstFavorites.GetNodeFromPoint(Me.lstFavorites.PointToClient(MousePosition)) IsNot Nothing Then
                ShowFavoritesContextMenu()
            End If
        End If
    End Sub

    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
        Select Case e.Tool.Key
            Case "RemoveFromFavorites"
                RemoveFromFavorites()
        End Select
    End Sub

#End Region

#Region "Favorites Support"
    Private Sub LoadFavorites()
        Me.lstFavorites.Nodes.Clear()
        For Each config As FormatConfigurationElement In Me.RecentFormatHelper.GetFavoriteConfigurationElements()
            Dim newNode As New Infragistics.Win.UltraWinTree.UltraTreeNode
            newNode.Tag = config
            newNode.Text = config.FormatText

            With newNode
                .LeftImages.Add(GplApplication.GetApplicationImage("Format"))
                .Override.NodeDoubleClickAction = NodeDoubleClickAction.ToggleExpansion
            End With

            Me.lstFavorites.Nodes.Add(newNode)
        Next
    End Sub
    ''' <summary>
    ''' The top-to-bottom node order becomes the saved favorite order, and removed nodes are left
    ''' out. This runs only from OK, so Cancel drops every move and removal.
    ''' </summary>
    Private Sub UpdateFavorites()
        Dim fav As New List(Of FormatConfigurationElement)
        Dim nodeEnum As NodeEnumerator = Me.lstFavorites.Nodes.GetEnumerator()
        While nodeEnum.MoveNext()
            Dim node As UltraTreeNode = nodeEnum.Current
            fav.Add(DirectCast(node.Tag, FormatConfigurationElement))
        End While
        Me.RecentFormatHelper.UpdateFavoriteConfigurationElements(fav)
    End Sub

    Private Sub ShowFavoritesContextMenu()
        ' The menu appears only when exactly one format node is selected. Otherwise a right-click
        ' does nothing.
        If Me.lstFavorites.SelectedNodes.Count = 1 AndAlso TypeOf Me.lstFavorites.SelectedNodes(0).Tag Is FormatConfigurationElement Then
            Me.utmMain.Tools("RemoveFromFavorites").SharedProps.Enabled = True
            Me.utmMain.ShowPopup("FavoritePopup")
        End If
    End Sub

#End Region

#Region "Add/Remove"
    Private Sub RemoveFromFavorites()
        If Me.lstFavorites.SelectedNodes.Count = 1 AndAlso TypeOf Me.lstFavorites.SelectedNodes(0).Tag Is FormatConfigurationElement Then
            ' The index is taken before removal so that the node which moves into that slot can be
            ' selected. For example, removing index 2 of 3 leaves a count of 2, so index 1 is
            ' selected. Emptying the list gives -1, and nothing is selected.
            Dim index As Integer = Me.lstFavorites.Nodes.IndexOf(Me.lstFavorites.SelectedNodes(0))
            Me.lstFavorites.Nodes.Remove(Me.lstFavorites.SelectedNodes(0))
            If index >= Me.lstFavorites.Nodes.Count Then
                index = Me.lstFavorites.Nodes.Count - 1
            End If
            If index >= 0 Then
                Me.lstFavorites.Nodes(index).Selected = True
            End If
        End If

    End Sub
#End Region

#Region "RearrangeMenu"
    Private WithEvents m_DrawFilter As New TreeViewDrawFilter

    Private Sub treeView_SelectionDragStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFavorites.SelectionDragStart
        If Me.lstFavorites.SelectedNodes.Count = 1 AndAlso TypeOf Me.lstFavorites.SelectedNodes(0).Tag Is FormatConfigurationElement Then
            ' The draw filter's edge sensitivity is half the dragged node's height. For a 17 px
            ' node, CInt(8.5) rounds to even and gives 8.
            m_DrawFilter.EdgeSensitivity = CInt(Me.lstFavorites.SelectedNodes(0).Bounds.Height / 2)

            ' Start the drag and drop operation and alow the both the Move
            ' and Copy Operations. 
            Me.DoDragDrop(Me.lstFavorites.SelectedNodes(0), DragDropEffects.Copy Or DragDropEffects.Move)
        End If
    End Sub

    Private Sub treeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstFavorites.DragOver

        ' Check to see if the dragged data is a tree node. 
        If Not e.Data.GetDataPresent(GetType(UltraTreeNode)) Then

            ' This format cannot be drag and drop'ed to here. 
            e.Effect = DragDropEffects.None
            Me.m_DrawFilter.ClearDropHighlight()
            Exit Sub
        End If

        ' Check to see if we are dragging between two trees. 
        Dim sourceNode As UltraTreeNode = CType(e.Data.GetData(GetType(UltraTreeNode)), UltraTreeNode)
        ' Only nodes dragged from this same tree are accepted.
        If sourceNode.Control IsNot Me.lstFavorites Then
            e.Effect = DragDropEffects.None
            Me.m_DrawFilter.ClearDropHighlight()
            Exit Sub
        End If

        ' Retreive the node which the mouse is currently hovering over. 

        ' First, we must convert the drop coordinate to client coordinates. 
        Dim clientPoint As Point = Me.lstFavorites.PointToClient(New System.Drawing.Point(e.X, e.Y))

        ' Secondly, we obtain the node which the mouse is hovering over.  We can
        ' do this by passing the client coordinates directly to the tree control.
        Dim nodeAtDropPoint As UltraTreeNode = Me.lstFavorites.GetNodeFromPoint(clientPoint)
        ' Over empty space no drop is allowed and the drop line is removed.
        If nodeAtDropPoint Is Nothing Then
            e.Effect = DragDropEffects.None
            Me.m_DrawFilter.ClearDropHighlight()
            Exit Sub
        End If

        ' This is were we set cursor drop effects to the e.Effect property. Here
        ' the only permitted dragging operation is 'move'.
        e.Effect = DragDropEffects.Move

        ' Here we use out custom draw filter to draw a line on top of any nodes 
        ' we drag over. This shows the user where they can drop to.
        Me.m_DrawFilter.SetDropHighlightNode(nodeAtDropPoint, clientPoint)

    End Sub

    Private Sub treeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstFavorites.DragDrop
        ' Here we must evaluate weather the data is being moved. 
        If (e.Effect And DragDropEffects.Move) = DragDropEffects.Move Then

            ' Only favorite format nodes can be moved. 
            If CType(Me.lstFavorites.SelectedNodes(0).Tag, FormatConfigurationElement) IsNot Nothing Then

                ' Here we test to see weather the user is dragging the node to the
                ' same location. If so, we do not need to update the tree control.
                If Me.m_DrawFilter.DropHightLightNode IsNot Nothing AndAlso Me.m_DrawFilter.DropHightLightNode IsNot Me.lstFavorites.SelectedNodes(0) Then
                    Dim dt As UltraTreeNode
                    dt = Me.lstFavorites.SelectedNodes(0)

                    ' Above-node drops insert before the target. Every other position inserts
                    ' after it.
                    If Me.m_DrawFilter.DropLinePosition = DropLinePosition.AboveNode Then
                        dt.Reposition(Me.m_DrawFilter.DropHightLightNode, NodePosition.Previous)
                    Else
                        dt.Reposition(Me.m_DrawFilter.DropHightLightNode, NodePosition.Next)
                    End If

                    Me.lstFavorites.ActiveNode = dt
                    dt.Selected = True
                End If
            End If
        End If

        ' The drop line is cleared on every drop, including drops that move nothing.
        Me.m_DrawFilter.ClearDropHighlight()
    End Sub

    Private Sub treeView_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFavorites.DragLeave
        Me.m_DrawFilter.ClearDropHighlight()
    End Sub

    ''' <summary>
    ''' The draw filter raises this event when the drop line changes, and the tree must repaint to
    ''' show it.
    ''' </summary>
    Private Sub m_DrawFilter_Invalidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DrawFilter.Invalidate
        Me.lstFavorites.Invalidate()
    End Sub

    ''' <summary>
    ''' Format nodes accept only above and below positions, never onto the node, so drops reorder
    ''' the list without nesting.
    ''' </summary>
    Private Sub m_DrawFilter_QueryStateAllowedForNode(ByVal sender As Object, ByVal e As TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode

        ' Set the allowed states for objects dropped on this particular node. 
        If TypeOf e.Node.Tag Is FormatConfigurationElement Then

            ' Set the allowed states. 
            e.StatesAllowed = DropLinePosition.AboveNode Or DropLinePosition.BelowNode
        Else

            ' Nothing can be dropped here. 
            e.StatesAllowed = DropLinePosition.None
        End If
    End Sub
#End Region

#Region "Import/Export"
    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Throw New NotImplementedException("Favorite format export not implemented yet")
    End Sub

    Private Sub btnImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Throw New NotImplementedException("Favorite format import not implemented yet")
    End Sub

#End Region

End Class
End Namespace
