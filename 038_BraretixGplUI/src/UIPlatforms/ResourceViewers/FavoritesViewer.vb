' Shows the current project's favorite groups and their favorites as a two-level tree with Number,
' Name, Value and Format columns, and lets the user add, rename, delete and reorder them through
' the context menu, keys and drag and drop. Changes flow one way: commands edit the project's
' favorite lists, those lists raise Inserted, Removed or name-changed events, and the handlers
' hooked in AddHandlersForProject update the nodes, so most commands never touch nodes directly.
' ChangeProject is the entry point, reached from SetApplication or the application's
' ProjectChanged event; it unhooks the old project, then hooks and loads the new one. Each handled
' add, remove or rename restarts a one-shot five-second timer whose expiry raises
' ConfigurationUpdateNeeded once per burst of edits. The same content is copied into a
' DataGridView for quick-report printing and CSV export.
#Region " Imports "

Imports Braretix.Gpl.Model.Configuration

Imports Braretix.Gpl.UI.Helpers
Imports Braretix.Gpl.UI.Reports
Imports Braretix.Gpl.UI.Resources

Imports Braretix.Gpl.Model

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Shared.Runtime
Imports System.IO
Imports System.Text

Imports Braretix.Shared.Collections
Imports System.Globalization
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Infragistics.Win
Imports Braretix.Shared.Properties


#End Region

Namespace UIPlatforms.ResourceViewers

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Favorites viewer.
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Class FavoritesViewer
    Inherits UltraTree
    Implements IResourceViewer, IContextMenuProvider, ISupportsDataExport

#Region " Constructors "

    ''' <summary>
    ''' Initialize runs first, so the column set, draw filter, context menu and timer already exist
    ''' when the customizable property manager is invoked on this tree.
    ''' </summary>
    Public Sub New()
      Me.Initialize()
      CustomizablePropertyManager.InvokeMethod("Tree", Me)
    End Sub

#Region " Styling "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initializes the instance.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub Initialize()

      ' In the designer nothing below runs, so the timer stays Nothing; Dispose and ChangeProject
      ' check for that before using it.
      If Not Me.DesignMode Then

        Me.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.OutlookExpress
        ' Columns are not generated automatically; only the "Favorites" column set built below is
        ' shown, and it is the root set for every node.
        Me.ColumnSettings.AutoGenerateColumnSets = False
        Me.DisplayStyle = UltraTreeDisplayStyle.WindowsVista

        ' Keeps selected rows highlighted while focus is elsewhere, for example while the context
        ' menu is open.
        Me.HideSelection = False

        ' The draw filter paints the drop line or drop highlight during drag and drop; its events
        ' are handled in the drag and drop region.
        Me.DrawFilter = m_DrawFilter

        Me.AllowDrop = True
        ' Extended selection allows several nodes to be selected, and dragging a selection
        ' triggers OnSelectionDragStart.
        Me.Override.SelectionType = SelectType.ExtendedAutoDrag

        Dim columnSet As New UltraTreeColumnSet()
        columnSet.AllowColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
        columnSet.AllowSorting = DefaultableBoolean.False
        columnSet.Key = "Favorites"

        ' UpdateFavoriteNode and OnGroupNameChanged address these columns by key or by index.
        ' Index 0 is "Number", which on group nodes holds the group name.
        columnSet.Columns.Add("Number")
        columnSet.Columns.Add("Name")
        columnSet.Columns.Add("Value")
        ' The Value cell neither trims its text nor clips it without notice; a tooltip shows the
        ' full value or error message.
        columnSet.Columns("Value").CellAppearance.TextTrimming = TextTrimming.None
        columnSet.Columns("Value").TipStyleCell = TipStyleCell.Show
        columnSet.Columns("Value").AutoSizeMode = ColumnAutoSizeMode.None
        columnSet.Columns.Add("Format")
        columnSet.Columns(0).CanShowExpansionIndicator = DefaultableBoolean.True
        ' Each column gets a preferred label width of 200, and all four reuse the label height of
        ' the first column.
        columnSet.Columns(0).LayoutInfo.PreferredLabelSize = New Size(200, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        columnSet.Columns(1).LayoutInfo.PreferredLabelSize = New Size(200, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        columnSet.Columns(2).LayoutInfo.PreferredLabelSize = New Size(200, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        columnSet.Columns(3).LayoutInfo.PreferredLabelSize = New Size(200, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        Me.ColumnSettings.RootColumnSet = columnSet

        ' The tools are created once; UpdateToolsVisibility only toggles them.
        BuildContextMenu()

        ' The timer fires once, 5000 ms after its last restart, because AutoReset is False;
        ' UpdateNotificationTimer restarts it.
        m_ConfigurationChangeNotificationTimer = New Timers.Timer(5000)
        m_ConfigurationChangeNotificationTimer.AutoReset = False
      End If
    End Sub

#End Region

#End Region

#Region " Dispose "

    ''' <summary>
    ''' The base control is disposed first, then the timer is stopped and released. The Nothing
    ''' check covers design-mode instances, which never create it.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)

      If m_ConfigurationChangeNotificationTimer IsNot Nothing Then
        m_ConfigurationChangeNotificationTimer.Stop()
        m_ConfigurationChangeNotificationTimer.Dispose()
        m_ConfigurationChangeNotificationTimer = Nothing
      End If
    End Sub

#End Region

#Region " Properties "

#Region " Application "

    ''' <summary>
    ''' Declared WithEvents so that m_Application_ProjectChanged follows whichever application is
    ''' assigned. Setting it through this property does not load the current project; SetApplication
    ''' does.
    ''' </summary>
    Private WithEvents m_Application As GplApplication

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the Application.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Public Property Application() As GplApplication
      Get
        Return Me.m_Application
      End Get
      Set(ByVal value As GplApplication)
        Me.m_Application = value
      End Set
    End Property

#End Region

#Region " Other "

#End Region

#Region " Overrides "

#End Region

#End Region

#Region " Methods "

#Region " Public "

#End Region

#Region " Protected "

#End Region

#Region " Private "

    ''' <summary>
    ''' The project whose favorites are displayed, or Nothing. Set only by ChangeProject and read by
    ''' most model operations below.
    ''' </summary>
    Private m_CurrentProject As Project

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Loads favorites from project resources.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub LoadFavorites()
      ' Rebuilds the whole tree; drag and drop of groups also uses this method to resynchronize
      ' node order with the model.
      Me.Nodes.Clear()

      If m_CurrentProject IsNot Nothing Then
        ' Groups are added in list order, so each IndexOf used in AddGroupInView equals the
        ' current node count and nodes are appended 0, 1, 2, and so on.
        For Each group As FavoriteGroup In m_CurrentProject.ResourceManager.Favorites.Groups
          Me.AddGroupInView(group)
        Next
      End If
    End Sub

#Region " Favorite Resource handling "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds group help in the view.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddGroupInView(ByVal group As FavoriteGroup)
      ' The group must already be in the project's group list. Its list index becomes the node
      ' position, which keeps the tree order equal to the model order when a group is inserted in
      ' the middle.
      Dim groupNode As UltraTreeNode = Me.Nodes.Insert(m_CurrentProject.ResourceManager.Favorites.Groups.IndexOf(group), "", group.Name.Value)
      groupNode.Tag = group
      groupNode.Cells(0).Value = group.Name.Value

      ' Group rows use a larger blue font to stand apart from favorite rows.
      groupNode.Override.NodeAppearance.FontData.SizeInPoints = 11.5F
      groupNode.Override.NodeAppearance.FontData.Name = "Segoe UI"
      groupNode.Override.NodeAppearance.ForeColor = Color.FromArgb(0, 51, 153)

      ' The group node is created and tagged first because AddFavoriteInView finds the parent by
      ' tag.
      For Each fav As Favorite In group.Favorites
        Me.AddFavoriteInView(fav)
      Next
    End Sub

    ''' <summary>
    ''' Reference count of favorites per resource, so each resource's PropertyChanged is subscribed
    ''' exactly once. With two favorites on the same resource there is one handler and a list of
    ''' two; removing one keeps the handler, and removing the second unsubscribes it.
    ''' </summary>
    Private m_RegisteredFavorites As New Dictionary(Of Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource, List(Of Favorite))

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds favorite to the list of favorites with handled resources.
    ''' </summary>
    ''' <param name="fav">Favorite to add.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddFavoriteResourceHandler(ByVal fav As Favorite)
      ' The first favorite for a resource subscribes its PropertyChanged and creates the list.
      ' Later ones only join the list.
      If m_RegisteredFavorites.ContainsKey(fav.Resource.Value) = False Then
        AddHandler fav.Resource.Value.PropertyChanged, AddressOf OnResourcePropertyChanged
        m_RegisteredFavorites(fav.Resource.Value) = New List(Of Favorite)
      End If

      ' A favorite added twice is listed twice, so it must also be removed twice before the
      ' handler goes away.
      m_RegisteredFavorites(fav.Resource.Value).Add(fav)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes favorite from the list of favorites with handled resources.
    ''' </summary>
    ''' <param name="fav">Favorite to be removed.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RemoveFavoriteResourceHandler(ByVal fav As Favorite)
      ' A favorite whose resource was never registered is ignored.
      If m_RegisteredFavorites.ContainsKey(fav.Resource.Value) Then
        If m_RegisteredFavorites(fav.Resource.Value).Contains(fav) Then
          m_RegisteredFavorites(fav.Resource.Value).Remove(fav)
        End If

        ' The handler is detached only when no favorite for this resource remains; the count is
        ' checked even if this favorite was not in the list.
        If m_RegisteredFavorites(fav.Resource.Value).Count = 0 Then
          RemoveHandler fav.Resource.Value.PropertyChanged, AddressOf OnResourcePropertyChanged
          m_RegisteredFavorites.Remove(fav.Resource.Value)
        End If
      End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes group help from the view.
    ''' </summary>
    ''' <param name="group"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RemoveGroupFromView(ByVal group As FavoriteGroup)
      ' A group that has no node is ignored. Removing the group node also removes its favorite
      ' nodes.
      Dim groupNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(group, Me.Nodes)

      If groupNode Is Nothing = False Then
        groupNode.Remove()
      End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds favorite to the view.
    ''' </summary>
    ''' <param name="fav">Favorite to be added to the view.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddFavoriteInView(ByVal fav As Favorite)
      ' The parent is found by tag, so a favorite whose group is not shown gets no node and is
      ' silently skipped.
      Dim parentGroupNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(fav.Group, Me.Nodes)

      If parentGroupNode IsNot Nothing Then
        ' The favorite's index in its group list becomes the child position, so a favorite
        ' inserted at index 2 appears third under its group.
        Dim node As UltraTreeNode = parentGroupNode.Nodes.Insert(fav.Group.Favorites.IndexOf(fav), "", fav.GetName())
        node.Tag = fav

        ' Fills Number, Name and Format. Value is left empty until RefreshView or
        ' RefreshSelectedResources reads it from the device.
        Me.UpdateFavoriteNode(New List(Of Favorite)(New Favorite() {fav}))
      End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Updates favorite node text.
    ''' </summary>
    ''' <param name="favs">Favorites to be updated.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub UpdateFavoriteNode(ByVal favs As List(Of Favorite))
      ' Each favorite is located by a full tree search. A favorite without a node, for example one
      ' in a group not shown, is skipped.
      For Each fav As Favorite In favs
        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = Me.GetTreeViewNodeFromTag(fav, Me.Nodes)

        If node IsNot Nothing Then
          ' The Number column shows the default display name and the Name column the symbolic name
          ' returned by GetName.
          node.Cells("Number").Value = fav.GetDefaultNameToDisplay()
          node.Cells("Name").Value = fav.GetName()

          ' Cleared first so that a favorite whose format is now Nothing does not keep an old
          ' format text.
          node.Cells("Format").Value = String.Empty
          Try
            Dim favFormat As PortFormat = fav.GetFormat()
            If favFormat IsNot Nothing Then
              node.Cells("Format").Value = favFormat.ToString(m_CurrentProject)
            End If
          Catch ex As Exception
            ' A failing format lookup is shown as its message in the cell instead of stopping the
            ' update of the remaining favorites.
            node.Cells("Format").Value = ex.Message
          End Try
        End If
      Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Updates only favorite value.
    ''' </summary>
    ''' <param name="fav">Favorite to be updated.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub UpdateFavoriteNodeValue(ByVal fav As Favorite)
      ' Reads a live value, so it is called only from the explicit refresh paths, not on every
      ' model change.
      Dim node As UltraTreeNode = Me.GetTreeViewNodeFromTag(fav, Me.Nodes)

      ' Device access is skipped while offline and the cell gets a fixed text. Read errors while
      ' online are shown as the exception message.
      If Application.DevicePlatform.DeviceIsOnline = False Then
        node.Cells("Value").Value = "Device is offline"
      Else
        Try
          node.Cells("Value").Value = fav.GetValue()
        Catch ex As Exception
          node.Cells("Value").Value = ex.Message
        End Try
      End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes favorite from the view.
    ''' </summary>
    ''' <param name="fav">Favorite to be removed.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RemoveFavoriteFromView(ByVal fav As Favorite)
      ' A favorite without a node is ignored, which makes the repeated removals in ChangeProject
      ' harmless.
      Dim favNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(fav, Me.Nodes)

      If favNode IsNot Nothing Then
        favNode.Remove()
      End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the node which is linked to the given tag.
    ''' </summary>
    ''' <param name="tagObject">Linked object.</param>
    ''' <param name="fromCollection">Collection which should contain the node.</param>
    ''' <returns>The node found or nothing if no node could be found.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetTreeViewNodeFromTag(ByVal tagObject As Object, ByVal fromCollection As Infragistics.Win.UltraWinTree.TreeNodesCollection) As Infragistics.Win.UltraWinTree.UltraTreeNode
      ' Depth-first search by reference identity: the first node whose Tag is the same object
      ' wins, and Nothing means no node carries it. The cost grows with the node count, and
      ' callers run it once per favorite.
      For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In fromCollection
        If node.Tag Is tagObject Then
          Return node

        Else
          Dim returnedNode As Infragistics.Win.UltraWinTree.UltraTreeNode = Me.GetTreeViewNodeFromTag(tagObject, node.Nodes)

          If returnedNode IsNot Nothing Then
            Return returnedNode
          End If
        End If
      Next

      Return Nothing
    End Function

#End Region

#End Region

#End Region

#Region " Event handling "

#Region " Context menu "

    ''' <summary>
    ''' Tools keyed by their Key string; the same keys are used in HandleToolClicked and
    ''' UpdateToolsVisibility.
    ''' </summary>
    Private m_ContextMenuItems As New Dictionary(Of String, ToolBase)

#Region " General "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds new group to project resource manager and displays it to tree view.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddGroup()
      ' Adding to the model raises Inserted, and OnFavoriteGroupAdded creates the node at the
      ' group's index, which is the last one after an Add.
      m_CurrentProject.ResourceManager.Favorites.Groups.Add(New FavoriteGroup())

      ' Relies on the node having just been appended by the Inserted handler above.
      Dim newGroupNode As UltraTreeNode = Me.Nodes(Me.Nodes.Count - 1)
      ' Cells are editable only on demand. OnAfterCellExitEditMode writes the edited text back to
      ' the group name and locks the cell again.
      newGroupNode.Cells(0).AllowEdit = AllowCellEdit.Full
      newGroupNode.Cells(0).BeginEdit()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Shows the selected favorite in the resource viewer.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub ShowInResourceViewer()
      ' Acts only on a single selected favorite; groups and multiple selections do nothing.
      If Me.SelectedNodes.Count = 1 AndAlso TypeOf Me.SelectedNodes(0).Tag Is Favorite Then
        Me.Application.ResourcesViewer.SelectResource(DirectCast(Me.SelectedNodes(0).Tag, Favorite).Resource.Value)
      End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Deletes selected objects.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub DeleteSelectedObjects()
      ' The selection is copied first because each model removal raises Removed, whose handler
      ' removes nodes and so changes SelectedNodes during the loop. With nothing selected the
      ' array is empty.
      Dim nodesToDelete(Me.SelectedNodes.Count - 1) As Infragistics.Win.UltraWinTree.UltraTreeNode
      Me.SelectedNodes.CopyTo(nodesToDelete, 0)

      For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In nodesToDelete
        ' Only the model is edited here; the Removed handlers remove the nodes and unhook the
        ' handlers.
        If TypeOf node.Tag Is FavoriteGroup Then
          m_CurrentProject.ResourceManager.Favorites.Groups.Remove(DirectCast(node.Tag, FavoriteGroup))

        ElseIf TypeOf node.Tag Is Favorite Then
          DirectCast(node.Tag, Favorite).Group.Favorites.Remove(DirectCast(node.Tag, Favorite))
        End If
      Next
    End Sub

#End Region

#Region " Groups "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Renames the selected group.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RenameGroup()
      ' Same edit sequence as the F2 key; it needs exactly one selected group.
      If Me.SelectedNodes.Count = 1 AndAlso TypeOf Me.SelectedNodes(0).Tag Is FavoriteGroup Then
        Me.SelectedNodes(0).Cells(0).AllowEdit = AllowCellEdit.Full
        Me.SelectedNodes(0).Cells(0).BeginEdit()
      End If
    End Sub

#End Region

#End Region

#Region " Other event handlers "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' handles the project changed event raised by Application instance.
    ''' </summary>
    ''' <param name="sender">Application instance where the event is raised from.</param>
    ''' <param name="e">Event description.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub m_Application_ProjectChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.UI.Documents.ProjectChangedEventArgs) Handles m_Application.ProjectChanged
      ' Either side of the change may be Nothing; the unwrapped projects are passed on unchanged,
      ' Nothing included.
      Me.ChangeProject(If(e.OldProject Is Nothing, Nothing, e.OldProject.Project), If(e.NewProject Is Nothing, Nothing, e.NewProject.Project))
    End Sub

#Region " Handlers for new favorite}s management "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles the project changed event.
    ''' </summary>
    ''' <param name="oldProject">Project before change.</param>
    ''' <param name="newProject">Project after change.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub ChangeProject(ByVal oldProject As Project, ByVal newProject As Project)

      ' Stopping the timer drops a pending notification that was started by edits to the old
      ' project.
      If m_ConfigurationChangeNotificationTimer IsNot Nothing Then
        m_ConfigurationChangeNotificationTimer.Stop()
      End If

      ' Handlers are removed before the nodes, so the old project's lists no longer drive this
      ' tree.
      If oldProject Is Nothing = False Then
        Me.RemoveHandlersForProject(oldProject)

        ' Favorite nodes are removed before their group node; the group node removal would remove
        ' them as well.
        For Each group As FavoriteGroup In oldProject.ResourceManager.Favorites.Groups
          For Each fav As Favorite In group.Favorites
            Me.RemoveFavoriteFromView(fav)
          Next

          Me.RemoveGroupFromView(group)
        Next
      End If

      ' With no new project the tree keeps whatever nodes remain and every model-dependent command
      ' works against Nothing.
      If newProject Is Nothing Then
        m_CurrentProject = Nothing
      Else
        m_CurrentProject = newProject
        ' Handlers are hooked before loading so that changes made from here on reach the tree.
        ' LoadFavorites clears the nodes anyway, so leftovers from the old project disappear.
        Me.AddHandlersForProject(newProject)

        Me.LoadFavorites()
      End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds handlers for project relative modifications.
    ''' </summary>
    ''' <param name="targetProject">Project for which the handlers are added.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddHandlersForProject(ByVal targetProject As Project)
      ' Group-level list events of the project; matching RemoveHandler calls are in
      ' RemoveHandlersForProject.
      AddHandler targetProject.ResourceManager.Favorites.Groups.Inserted, AddressOf OnFavoriteGroupAdded
      AddHandler targetProject.ResourceManager.Favorites.Groups.Removed, AddressOf OnFavoriteGroupRemoved
      ' Groups that already exist need their handlers here because Inserted fires only for later
      ' additions.
      For Each grp As FavoriteGroup In targetProject.ResourceManager.Favorites.Groups
        AddGroupHandlers(grp)
      Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds needed handlers to the given group.
    ''' </summary>
    ''' <param name="group">Group to which the handlers will be added.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddGroupHandlers(ByVal group As FavoriteGroup)
      ' The three handlers keep the favorite nodes and the group caption in step with this group.
      AddHandler group.Favorites.Inserted, AddressOf OnFavoriteAdded
      AddHandler group.Favorites.Removed, AddressOf OnFavoriteRemoved
      AddHandler group.Name.ValueChanged, AddressOf OnGroupNameChanged

      ' Existing favorites register their resources; favorites added later do so in
      ' OnFavoriteAdded.
      For Each fav As Favorite In group.Favorites
        Me.AddFavoriteResourceHandler(fav)
      Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes event handlers from the given group.
    ''' </summary>
    ''' <param name="group">Group from which the event handlers will be removed.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RemoveGroupHandlers(ByVal group As FavoriteGroup)
      ' Mirror of AddGroupHandlers, so that a removed group no longer updates the tree and its
      ' resources are released from m_RegisteredFavorites.
      RemoveHandler group.Favorites.Inserted, AddressOf OnFavoriteAdded
      RemoveHandler group.Favorites.Removed, AddressOf OnFavoriteRemoved
      RemoveHandler group.Name.ValueChanged, AddressOf OnGroupNameChanged

      ' Each favorite lowers its resource's count, which may detach PropertyChanged from that
      ' resource.
      For Each fav As Favorite In group.Favorites
        Me.RemoveFavoriteResourceHandler(fav)
      Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes handlers for given project.
    ''' </summary>
    ''' <param name="targetProject">Project from which the event handler will be removed.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RemoveHandlersForProject(ByVal targetProject As Project)
      ' Called with the old project before its nodes are removed; the removals must use the same
      ' handler delegates that were added.
      RemoveHandler targetProject.ResourceManager.Favorites.Groups.Inserted, AddressOf OnFavoriteGroupAdded
      RemoveHandler targetProject.ResourceManager.Favorites.Groups.Removed, AddressOf OnFavoriteGroupRemoved

      For Each grp As FavoriteGroup In targetProject.ResourceManager.Favorites.Groups
        Me.RemoveGroupHandlers(grp)
      Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles the favorite group added to project resource manager.
    ''' </summary>
    ''' <param name="sender">Group collection.</param>
    ''' <param name="e">Event args.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnFavoriteGroupAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of FavoriteGroup))
      ' Handlers are hooked before the view is built, so the group's favorites are registered as
      ' the node and its children appear.
      Me.AddGroupHandlers(e.Element)
      Me.AddGroupInView(e.Element)
      ' Restarts the five-second countdown; several quick edits raise only one
      ' ConfigurationUpdateNeeded.
      UpdateNotificationTimer()
      ' Marks the application's current project as changed; the notification goes through the
      ' project manager, not m_CurrentProject.
      Application.ProjectManager.Project.NotifyProjectChanged()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles the favorite group removed form project resource manager.
    ''' </summary>
    ''' <param name="sender">Group collection.</param>
    ''' <param name="e">Event args.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnFavoriteGroupRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of FavoriteGroup))
      ' Unhooking also releases the resource handlers of every favorite still in the removed
      ' group.
      Me.RemoveGroupHandlers(e.Element)
      Me.RemoveGroupFromView(e.Element)
      UpdateNotificationTimer()
      Application.ProjectManager.Project.NotifyProjectChanged()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles favorite added in group collection.
    ''' </summary>
    ''' <param name="sender">Favorites collection.</param>
    ''' <param name="e">Event args.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnFavoriteAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Favorite))
      ' The resource is registered first so that its property changes update the node created
      ' next.
      Me.AddFavoriteResourceHandler(e.Element)
      Me.AddFavoriteInView(e.Element)
      UpdateNotificationTimer()
      Application.ProjectManager.Project.NotifyProjectChanged()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles favorite removed from a group collection.
    ''' </summary>
    ''' <param name="sender">Favorites collection.</param>
    ''' <param name="e">Event args.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnFavoriteRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Favorite))
      ' Also runs during drag and drop, where a favorite is removed and inserted again; the count
      ' in m_RegisteredFavorites falls and rises, so the handler may be detached and attached
      ' again.
      Me.RemoveFavoriteResourceHandler(e.Element)
      Me.RemoveFavoriteFromView(e.Element)
      UpdateNotificationTimer()
      Application.ProjectManager.Project.NotifyProjectChanged()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles property changed event for favorite resource.
    ''' </summary>
    ''' <param name="sender">Changed object.</param>
    ''' <param name="e">Event description.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs)
      ' All favorites of the changed resource are refreshed, looked up through the model rather
      ' than through m_RegisteredFavorites. Only Number, Name and Format change; Value is not
      ' re-read.
      If TypeOf e.ModifiedObject Is AdvancedConfigurableResource Then
        Dim favs As List(Of Favorite) = m_CurrentProject.ResourceManager.Favorites.GetAllTheFavoritesFromResource(DirectCast(e.ModifiedObject, AdvancedConfigurableResource))
        Me.UpdateFavoriteNode(favs)
      End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles favorite group name.
    ''' </summary>
    ''' <param name="sender">Name object which holds the new group name.</param>
    ''' <param name="e">Event description.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnGroupNameChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      ' The owner of the changed name property is the group, so it is used as the tag to search.
      Dim groupNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(e.Property.Owner, Me.Nodes)

      If groupNode Is Nothing = False Then
        ' The caption is read back from the model, so a name that the setter normalised is shown
        ' as stored.
        groupNode.Cells(0).Value = DirectCast(groupNode.Tag, FavoriteGroup).Name.Value

        Me.UpdateNotificationTimer()
        Me.Application.ProjectManager.Project.NotifyProjectChanged()
      End If
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the notification timer.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub UpdateNotificationTimer()
      ' Stop then Start resets the countdown: edits made 1 s apart keep pushing the event back
      ' until 5 s pass with no edit.
      m_ConfigurationChangeNotificationTimer.Stop()
      m_ConfigurationChangeNotificationTimer.Start()
    End Sub

    ''' <summary>
    ''' Runs after any cell edit ends, including one ended by Return or a focus change.
    ''' </summary>
    Protected Overrides Sub OnAfterCellExitEditMode(ByVal e As Infragistics.Win.UltraWinTree.AfterCellExitEditModeEventArgs)
      MyBase.OnAfterCellExitEditMode(e)

      ' Only group nodes are renamed here; favorite cells are never made editable.
      If TypeOf e.Node.Tag Is FavoriteGroup Then
        Try
          ' Writing the name raises ValueChanged, which refreshes the cell and restarts the timer.
          ' The cell is then locked again and deactivated.
          DirectCast(e.Node.Tag, FavoriteGroup).Name.Value = e.Node.Text
          e.Node.Cells(0).AllowEdit = AllowCellEdit.Default
          Me.ActiveCell = Nothing
        Catch ex As Exception
          ' A rejected name is reported and the cell reverts to the stored name, while the cell
          ' stays editable.
          MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
          e.Cell.Value = DirectCast(e.Node.Tag, FavoriteGroup).Name.Value
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Double-clicking a favorite with the left button selects it in the resource viewer.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.OnMouseDoubleClick(e)

      If e.Button = MouseButtons.Left Then
        Dim clikedNode As UltraTreeNode = Me.GetNodeFromPoint(e.Location)

        ' ShowInResourceViewer acts on the selection, which the click has already set to this
        ' node.
        If clikedNode IsNot Nothing AndAlso TypeOf clikedNode.Tag Is Favorite Then
          Me.ShowInResourceViewer()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Right-click selection is adjusted before the base handler so that UpdateToolsVisibility sees
    ''' the right selection when the context menu opens.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
      If e.Button = Windows.Forms.MouseButtons.Right Then
        Dim clickedNode As UltraTreeNode = Me.GetNodeFromPoint(e.Location)

        ' A right-click on empty space clears the selection, which makes "Add Group..." the only
        ' visible tool.
        If clickedNode Is Nothing Then
          Me.SelectedNodes.Clear()
        Else
          ' Right-clicking a node that is already selected keeps the multi-selection, so Delete
          ' can act on all of it.
          If clickedNode.Selected = False Then
            Me.SelectedNodes.Clear()
          End If

          clickedNode.Selected = True
          Me.ActiveNode = clickedNode
        End If
      End If

      ' The base call comes last for every button, so left-click selection and drag start work as
      ' usual.
      MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' F2 and Return apply only when the first selected node is a group.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      MyBase.OnKeyDown(e)

      ' F2 starts editing the group caption, as RenameGroup does.
      If Me.SelectedNodes.Count > 0 AndAlso TypeOf Me.SelectedNodes(0).Tag Is FavoriteGroup AndAlso e.KeyCode = Keys.F2 Then
        Me.SelectedNodes(0).Cells(0).AllowEdit = AllowCellEdit.Full
        Me.SelectedNodes(0).Cells(0).BeginEdit()

      ElseIf Me.SelectedNodes.Count > 0 AndAlso TypeOf Me.SelectedNodes(0).Tag Is FavoriteGroup AndAlso e.KeyCode = Keys.Return Then
        ' Passing False commits the edit rather than cancelling it, which triggers
        ' OnAfterCellExitEditMode.
        Me.SelectedNodes(0).EndCellEdit(False)
      End If
    End Sub

    ''' <summary>
    ''' Builds the four tools once. Their keys are the contract with HandleToolClicked and
    ''' UpdateToolsVisibility.
    ''' </summary>
    Private Sub BuildContextMenu()
      Dim addGroupTool As New ButtonTool("Favorites_AddGroup")
      addGroupTool.SharedProps.Caption = "Add Group..."
      m_ContextMenuItems.Add(addGroupTool.Key, addGroupTool)

      Dim deleteTool As New ButtonTool("Favorites_Delete")
      deleteTool.SharedProps.Caption = "Delete"
      deleteTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Delete")
      m_ContextMenuItems.Add(deleteTool.Key, deleteTool)

      Dim renameTool As New ButtonTool("Favorites_Rename")
      renameTool.SharedProps.Caption = "Rename"
      renameTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Rename")
      m_ContextMenuItems.Add(renameTool.Key, renameTool)

      Dim showInViewerTool As New ButtonTool("Favorites_ShowInResourceViewer")
      showInViewerTool.SharedProps.Caption = "Show in Resource Viewer"
      m_ContextMenuItems.Add(showInViewerTool.Key, showInViewerTool)
    End Sub

#End Region

#End Region

#Region " IResourceViewer "

    ''' <summary>
    ''' The viewer is itself the control to host.
    ''' </summary>
    Private ReadOnly Property Control As System.Windows.Forms.Control Implements IResourceViewer.Control
      Get
        Return Me
      End Get
    End Property

    ''' <summary>
    ''' Indices 0 through the root column count, which is 0 to 4 for four tree columns; that matches
    ''' the five columns (Group plus four) built by GetDataGridView.
    ''' </summary>
    Private ReadOnly Property PrintableColumns As System.Collections.Generic.List(Of Integer) Implements IResourceViewer.PrintableColumns
      Get
        Dim columns As New List(Of Integer)
        columns.Add(0)
        For i As Integer = 0 To Me.ColumnSettings.RootColumnSet.Columns.Count - 1
          columns.Add(i + 1)
        Next

        Return columns
      End Get
    End Property

    Private ReadOnly Property ViewerName As String Implements IResourceViewer.ViewerName
      Get
        Return "Favorites"
      End Get
    End Property

    ''' <summary>
    ''' The view mode is fixed; assignments are ignored and CanChangeViewMode reports False.
    ''' </summary>
    Private Property ViewMode As ResourceViewMode Implements IResourceViewer.ViewMode
      Get
        Return ResourceViewMode.UsedOnly
      End Get
      Set(ByVal value As ResourceViewMode)
      End Set
    End Property

    Private Event ResourceSelectionChanged As IResourceViewer.ResourceSelectionChangedEventHandler Implements IResourceViewer.ResourceSelectionChanged

    Private Event ViewModeChanged As IResourceViewer.ViewModeChangedEventHandler Implements IResourceViewer.ViewModeChanged

#Region " Public "

    Private Sub Activate() Implements IResourceViewer.Activate
    End Sub

    Private Function CanChangeViewMode() As Boolean Implements IResourceViewer.CanChangeViewMode
      Return False
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Refreshes selected resources.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RefreshSelectedResources() Implements IResourceViewer.RefreshSelectedResources
      ' Re-reads names, format and the live value for each selected favorite. Selected groups are
      ' skipped.
      For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.SelectedNodes
        If TypeOf node.Tag Is Favorite Then
          Me.UpdateFavoriteNode(New List(Of Favorite)(New Favorite() {DirectCast(node.Tag, Favorite)}))
          Me.UpdateFavoriteNodeValue(DirectCast(node.Tag, Favorite))
        End If
      Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Refresh favorite value in viewer.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RefreshView() Implements IResourceViewer.RefreshView
      ' Walks exactly two levels, groups and their direct children, which is the only depth this
      ' tree builds.
      For Each parentNode As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.Nodes
        For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In parentNode.Nodes
          If TypeOf node.Tag Is Favorite Then
            Me.UpdateFavoriteNode(New List(Of Favorite)(New Favorite() {DirectCast(node.Tag, Favorite)}))
            Me.UpdateFavoriteNodeValue(DirectCast(node.Tag, Favorite))
          End If
        Next
      Next
    End Sub

    Private Sub SelectResource(ByVal resource As Braretix.Gpl.Model.Configuration.ResourceUsageInfo) Implements IResourceViewer.SelectResource
    End Sub

    ''' <summary>
    ''' Unlike the Application property setter, this loads the application's current project
    ''' straight away, with Nothing as the old project.
    ''' </summary>
    Private Sub SetApplication(ByVal newApplication As GplApplication) Implements IResourceViewer.SetApplication
      Me.m_Application = newApplication

      ' Any missing link in the application, manager or project chain leaves the tree as it is.
      If m_Application IsNot Nothing AndAlso m_Application.ProjectManager IsNot Nothing AndAlso m_Application.ProjectManager.Project IsNot Nothing Then
        Me.ChangeProject(Nothing, m_Application.ProjectManager.Project)
      End If
    End Sub

    Private Function SupportsResourceType(ByVal resourceType As System.Type) As Boolean Implements IResourceViewer.SupportsResourceType
      Return False
    End Function

    ''' <summary>
    ''' Prints a snapshot of the tree as a one-table quick report through the application's report
    ''' objects.
    ''' </summary>
    Private Sub PrintQuickReport() Implements IResourceViewer.PrintQuickReport
      ' The grid is built afresh on each call, so values are read from the device at print time.
      Dim subreport As New SubreportDataGridViewTable(Me.GetDataGridView())

      subreport.Title = Me.ViewerName
      ' Selects which grid columns appear in the report; see PrintableColumns.
      subreport.PrintableColumns = Me.PrintableColumns

      Dim reportConfiguration As New QuickReportConfiguration
      reportConfiguration.Report = Me.Application.Report
      reportConfiguration.PrintDocument = Me.Application.ReportPrintDocument
      reportConfiguration.Subreport = subreport

      reportConfiguration.Print()
    End Sub

    ''' <summary>
    ''' Flattens the tree into a read-only grid: one gray-labelled row per group with only its name,
    ''' then one row per favorite with an empty Group cell.
    ''' </summary>
    Private Function GetDataGridView() As System.Windows.Forms.DataGridView
      Dim grid As New DataGridView

      grid.ReadOnly = True
      grid.RowHeadersVisible = False
      grid.RowTemplate.Height = 18
      grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
      grid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
      grid.CellBorderStyle = DataGridViewCellBorderStyle.None
      grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
      grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
      grid.AllowUserToAddRows = False
      grid.AllowUserToDeleteRows = False
      grid.AllowUserToOrderColumns = False

      Dim columnStyle As New DataGridViewCellStyle()
      columnStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      columnStyle.BackColor = SystemColors.Control
      columnStyle.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
      columnStyle.ForeColor = SystemColors.WindowText
      columnStyle.SelectionBackColor = SystemColors.Highlight
      columnStyle.SelectionForeColor = SystemColors.HighlightText
      columnStyle.WrapMode = DataGridViewTriState.True
      grid.ColumnHeadersDefaultCellStyle = columnStyle

      ' The column order Group, Number, Name, Value, Format is the order in which row values are
      ' supplied below.
      For Each columnName As String In New String() {"Group", "Number", "Name", "Value", "Format"}
        Dim col As New DataGridViewTextBoxColumn
        col.Name = columnName
        col.HeaderText = columnName
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        col.SortMode = DataGridViewColumnSortMode.NotSortable

        grid.Columns.Add(col)
      Next

      ' Every top-level node is assumed to carry a FavoriteGroup tag.
      For Each groupNode As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.Nodes
        ' Group rows fill only the first cell; its style copies the grid default with a light gray
        ' background.
        Dim rowIndex As Integer = grid.Rows.Add(New Object() {DirectCast(groupNode.Tag, FavoriteGroup).Name.Value, String.Empty, String.Empty, String.Empty, String.Empty})
        Dim groupStyle As DataGridViewCellStyle = New DataGridViewCellStyle(grid.DefaultCellStyle)
        groupStyle.BackColor = Color.LightGray
        grid.Rows(rowIndex).Cells(0).Style = groupStyle

        ' Child nodes without a Favorite tag produce no row.
        For Each favoriteNode As Infragistics.Win.UltraWinTree.UltraTreeNode In groupNode.Nodes
          If TypeOf favoriteNode.Tag Is Favorite Then
            Dim favoriteItem As Favorite = DirectCast(favoriteNode.Tag, Favorite)

            Dim symbolicName As String = favoriteItem.GetName()
            Dim defaultDispayedName As String = favoriteItem.GetDefaultNameToDisplay()
            Dim formatText As String
            ' A failing format lookup, like a failing value read, becomes the message text in its
            ' cell instead of aborting the export.
            Try
              formatText = If(favoriteItem.GetFormat() Is Nothing = False, favoriteItem.GetFormat.ToString(), String.Empty)
            Catch ex As Exception
              formatText = ex.Message
            End Try
            Dim fav_value As String

            ' Values are read directly here without the online check that UpdateFavoriteNodeValue
            ' makes.
            Try
              fav_value = favoriteItem.GetValue
            Catch ex As Exception
              fav_value = ex.Message
            End Try

            ' Cells are in grid column order: empty group, default name, symbolic name, value,
            ' format.
            rowIndex = grid.Rows.Add(New Object() {String.Empty, defaultDispayedName, String.Format("{0}", symbolicName), fav_value, formatText})
          End If
        Next
      Next

      ' Sized to its content so that the report can lay it out without scrolling.
      grid.Size = grid.PreferredSize
      grid.PerformLayout()

      Return grid
    End Function

#End Region

#End Region

#Region " IContextMenuProvider "

    ''' <summary>
    ''' Returns a new list on each call, so callers cannot change the stored tool set.
    ''' </summary>
    Public ReadOnly Property MenuItems As System.Collections.Generic.List(Of Infragistics.Win.UltraWinToolbars.ToolBase)
      Get
        Return New List(Of ToolBase)(Me.m_ContextMenuItems.Values)
      End Get
    End Property

    ''' <summary>
    ''' Dispatches on the tool key; a key that does not match is ignored.
    ''' </summary>
    Public Sub HandleToolClicked(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase) Implements IContextMenuProvider.HandleToolClicked
      Select Case tool.Key
        Case "Favorites_AddGroup"
          Me.AddGroup()

        Case "Favorites_Delete"
          Me.DeleteSelectedObjects()

        Case "Favorites_ShowInResourceViewer"
          Me.ShowInResourceViewer()

        Case "Favorites_Rename"
          Me.RenameGroup()

      End Select
    End Sub

    ''' <summary>
    ''' The menu is always offered; individual tools are shown or hidden in UpdateToolsVisibility.
    ''' </summary>
    Public Function IsContextMenuVisible() As Boolean Implements IContextMenuProvider.IsContextMenuVisible
      Return True
    End Function

    ''' <summary>
    ''' Add Group needs an empty selection, Delete any selection, Rename one group, and Show in
    ''' Resource Viewer one favorite.
    ''' </summary>
    Public Sub UpdateToolsVisibility() Implements IContextMenuProvider.UpdateToolsVisibility
      Me.m_ContextMenuItems("Favorites_AddGroup").SharedProps.Visible = (Me.SelectedNodes.Count = 0)
      Me.m_ContextMenuItems("Favorites_Delete").SharedProps.Visible = (Me.SelectedNodes.Count > 0)
      Me.m_ContextMenuItems("Favorites_Rename").SharedProps.Visible = (Me.SelectedNodes.Count = 1 AndAlso TypeOf Me.SelectedNodes(0).Tag Is FavoriteGroup)
      Me.m_ContextMenuItems("Favorites_ShowInResourceViewer").SharedProps.Visible = (Me.SelectedNodes.Count = 1 AndAlso TypeOf Me.SelectedNodes(0).Tag Is Favorite)

    End Sub

#End Region

#Region "ISupportsDataExport"

    ''' <summary>
    ''' Writes the same rows as GetDataGridView to a CSV file chosen by the user; cancelling the
    ''' dialog writes nothing.
    ''' </summary>
    Private Sub ExportData() Implements ISupportsDataExport.ExportData
      Using sfd As New SaveFileDialog
        sfd.Title = "Save File As"
        sfd.Filter = "Csv Files (*.csv)|*.csv"

        If sfd.ShowDialog = DialogResult.OK Then
          Dim builder As New StringBuilder
          Dim dt As DataGridView = Me.GetDataGridView()

          Dim cell_con As ResourceGridColumn

          ' Each grid row becomes one line, with cells joined by the current culture's list
          ' separator.
          For Each row As DataGridViewRow In dt.Rows
            For Each col As DataGridViewColumn In dt.Columns
              ' GetDataGridView sets no column Tag, so every column passes the test below and all
              ' five are written.
              cell_con = TryCast(col.Tag, ResourceGridColumn)

              If cell_con Is Nothing OrElse cell_con.Printable Then
                builder.Append(row.Cells(col.Index).Value)
                ' The separator follows the user's culture, for example "," in en-US and ";" in
                ' many European cultures.
                builder.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
              End If
            Next

            ' Drops the trailing separator: a group row "Motors" becomes "Motors,,,,," and then
            ' "Motors,,,," with a one-character separator.
            builder.Remove(builder.Length - 1, 1)
            builder.Append(Environment.NewLine)
          Next

          Try
            ' Trim removes the final line break. Write errors are logged and shown to the user.
            System.IO.File.WriteAllText(sfd.FileName, builder.ToString().Trim())
          Catch ex As Exception
            ErrorManager.LogError(ex)
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
          End Try
        End If
      End Using
    End Sub

#End Region

#Region " DragDrop Support "

    ''' <summary>
    ''' The draw filter tracks the drop target node and line position; its Invalidate and
    ''' QueryStateAllowedForNode events are handled below.
    ''' </summary>
    Private WithEvents m_DrawFilter As New Utils.TreeViewDrawFilter
    ''' <summary>
    ''' Holds either a List(Of Favorite) or a List(Of FavoriteGroup) during a drag. Drag-over and
    ''' drop test its type, and OnDragDrop resets it to Nothing.
    ''' </summary>
    Private m_ObjectsBeingDragged As Object


    ''' <summary>
    ''' Splits the selection into favorites and groups when a drag starts.
    ''' </summary>
    Protected Overrides Sub OnSelectionDragStart()

      MyBase.OnSelectionDragStart()

      Dim droppedFavorites As New List(Of Favorite)
      Dim droppedFavoriteGroups As New List(Of FavoriteGroup)

      For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.SelectedNodes

        ' Any node that is not a favorite is taken to be a group.
        If TypeOf node.Tag Is Favorite Then
          droppedFavorites.Add(DirectCast(node.Tag, Favorite))

        Else
          droppedFavoriteGroups.Add(DirectCast(node.Tag, FavoriteGroup))

        End If

      Next

      ' Favorites take priority: if the selection mixes both kinds, only the favorites are
      ' dragged.
      m_ObjectsBeingDragged = If(droppedFavorites.Count > 0, DirectCast(droppedFavorites, Object), DirectCast(droppedFavoriteGroups, Object))

      ' DoDragDrop blocks until the drop ends. The same list is kept in m_ObjectsBeingDragged, so
      ' drop handling reads the field, not the data object.
      Me.DoDragDrop(m_ObjectsBeingDragged, DragDropEffects.Move Or DragDropEffects.Copy)

    End Sub


    ''' <summary>
    ''' Decides on each move whether the node under the cursor can take the dragged items, and
    ''' updates the highlight.
    ''' </summary>
    Protected Overrides Sub OnDragOver(ByVal e As System.Windows.Forms.DragEventArgs)

      MyBase.OnDragOver(e)

      ' Drag coordinates are in screen space and must be converted before hit-testing.
      Dim dropPoint As Point = Me.PointToClient(New Point(e.X, e.Y))

      Dim targetNode As UltraTreeNode = Me.GetNodeFromPoint(dropPoint)

      ' Without a drag started from this tree both flags are False, so foreign drags are refused.
      Dim canDropFavorites As Boolean = TypeOf m_ObjectsBeingDragged Is List(Of Favorite)
      Dim canDropFavoriteGroups As Boolean = TypeOf m_ObjectsBeingDragged Is List(Of FavoriteGroup)

      If targetNode IsNot Nothing Then

        ' Favorites may be dropped on any node; groups only on another group node.
        If (canDropFavorites = True) OrElse (canDropFavoriteGroups = True AndAlso TypeOf targetNode.Tag Is FavoriteGroup) Then
          e.Effect = DragDropEffects.Move
          m_DrawFilter.SetDropHighlightNode(targetNode, dropPoint)
        Else
          e.Effect = DragDropEffects.None
          m_DrawFilter.ClearDropHighlight()
        End If

      Else 'If your drop target is not always on a node, you might need to restore the drop
        'hightlight node to the LastNodeOver in the ClearDropHighlight() method 
        'since mEffect = none does not fire DragLeave

        e.Effect = DragDropEffects.None
        m_DrawFilter.ClearDropHighlight()

      End If

    End Sub


    ''' <summary>
    ''' Clears the highlight when the cursor leaves the tree during a drag.
    ''' </summary>
    Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)

      MyBase.OnDragLeave(e)

      m_DrawFilter.ClearDropHighlight()

    End Sub


    ''' <summary>
    ''' Dispatches on the type of the dragged list, then clears the drag state and the highlight in
    ''' every case.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal e As System.Windows.Forms.DragEventArgs)

      MyBase.OnDragDrop(e)

      Dim canDropFavorites As Boolean = TypeOf m_ObjectsBeingDragged Is List(Of Favorite)
      Dim canDropFavoriteGroups As Boolean = TypeOf m_ObjectsBeingDragged Is List(Of FavoriteGroup)

      If canDropFavorites = True Then
        ProcessDraggedFavorites(e)

      ElseIf canDropFavoriteGroups = True Then
        ProcessDraggedFavoriteGroups(e)
      End If

      m_ObjectsBeingDragged = Nothing
      m_DrawFilter.ClearDropHighlight()

    End Sub

    ''' <summary>
    ''' Moves the dragged favorites into the target group at the drop position. Each move is a
    ''' Remove plus an Insert on the model lists, and the Removed and Inserted handlers rebuild the
    ''' affected nodes.
    ''' </summary>
    Private Sub ProcessDraggedFavorites(ByVal e As System.Windows.Forms.DragEventArgs)

      Dim droppedFavorites As List(Of Favorite) = DirectCast(m_ObjectsBeingDragged, List(Of Favorite))
      ' Sorted by descending index within their own groups, so removing one item does not shift
      ' the indexes of the items still to be moved.
      droppedFavorites.Sort(Function(x As Favorite, y As Favorite) Collections.Comparer.Default.Compare(y.Group.Favorites.IndexOf(y), x.Group.Favorites.IndexOf(x)))

      ' The target is the node last highlighted by the draw filter, not the node under the drop
      ' point.
      Dim targetNode As UltraTreeNode = m_DrawFilter.DropHightLightNode
      Dim targetGroup As FavoriteGroup

      Dim targetIndex As Integer

      ' A favorite target means inserting next to it, and a group target means appending to that
      ' group.
      If TypeOf targetNode.Tag Is Favorite Then

        targetGroup = DirectCast(targetNode.Tag, Favorite).Group
        targetIndex = targetGroup.Favorites.IndexOf(DirectCast(targetNode.Tag, Favorite))
        ' BelowNode inserts after the target favorite. Above, and any other position, inserts
        ' before it.
        targetIndex = If(m_DrawFilter.DropLinePosition = Utils.DropLinePosition.BelowNode, targetIndex + 1, targetIndex)

      Else
        ' Dropping on a group appends at the end of its favorite list.
        targetGroup = DirectCast(targetNode.Tag, FavoriteGroup)
        targetIndex = targetGroup.Favorites.Count
      End If


      ' Example: group [A,B,C,D,E,F], drag B and D below E gives targetIndex 5. D (3) lowers it to
      ' 4 and gives [A,B,C,E,D,F]; B (1) lowers it to 3 and gives [A,C,E,B,D,F]. The dragged order
      ' is preserved.
      For Each droppedFavorite As Favorite In droppedFavorites
        If droppedFavorite.Group Is targetGroup AndAlso _
           targetIndex > targetGroup.Favorites.IndexOf(droppedFavorite) Then
          targetIndex -= 1
        End If

        ' Removing from the same group before the insert is why the target index was lowered
        ' above.
        droppedFavorite.Group.Favorites.Remove(droppedFavorite)

        ' Clamped so that an index past the end appends instead of failing.
        targetGroup.Favorites.Insert(Math.Min(targetGroup.Favorites.Count, targetIndex), droppedFavorite)
      Next

      ' Restore selection
      Me.SelectedNodes.Clear()
      ' Nodes were re-created by the list events, so the new nodes are found by tag and
      ' reselected; the last one becomes active.
      For Each droppedFavorite As Favorite In droppedFavorites
        Me.GetTreeViewNodeFromTag(droppedFavorite, Me.Nodes).Selected = True
      Next
      Me.ActiveNode = Me.SelectedNodes(Me.SelectedNodes.Count - 1)

    End Sub

    ''' <summary>
    ''' Reorders whole groups within the project's group list, then rebuilds the tree.
    ''' </summary>
    Private Sub ProcessDraggedFavoriteGroups(ByVal e As System.Windows.Forms.DragEventArgs)

      Dim droppedFavoriteGroups As List(Of FavoriteGroup) = DirectCast(m_ObjectsBeingDragged, List(Of FavoriteGroup))
      ' Descending by current index, for the same reason as with favorites: earlier groups keep
      ' their indexes while later ones move.
      droppedFavoriteGroups.Sort(Function(x, y) Collections.Comparer.Default.Compare(m_CurrentProject.ResourceManager.Favorites.Groups.IndexOf(y), m_CurrentProject.ResourceManager.Favorites.Groups.IndexOf(x)))

      ' Groups are top-level nodes, so the node index is the list index; BelowNode means the
      ' position after it.
      Dim targetIndex As Integer = m_DrawFilter.DropHightLightNode.Index
      targetIndex = If(m_DrawFilter.DropLinePosition = Utils.DropLinePosition.BelowNode, targetIndex + 1, targetIndex)

      Dim positionsChanged As Boolean = False

      ' Example: groups [G0,G1,G2,G3], drag G0 and G1 below G3 gives target 4. G1 (1) lowers it to
      ' 3 and is moved there, then G0 (0) lowers it to 2 and is moved there.
      For Each grp As FavoriteGroup In droppedFavoriteGroups
        Dim oldIndex As Integer = m_CurrentProject.ResourceManager.Favorites.Groups.IndexOf(grp)

        If targetIndex > oldIndex Then
          targetIndex -= 1
        End If

        ' A group already at its target is left alone, so a drop in place does not rebuild the
        ' tree.
        If oldIndex <> targetIndex Then
          m_CurrentProject.ResourceManager.Favorites.Groups.MoveItemToIndex(oldIndex, targetIndex)
          positionsChanged = True
        End If

      Next

      ' The tree is rebuilt from the model so that group node order matches the new list order.
      If positionsChanged Then
        Me.LoadFavorites()
      End If

      ' Restore selection
      Me.SelectedNodes.Clear()
      ' LoadFavorites created new nodes, so groups are found again by tag before being reselected.
      For Each grp As FavoriteGroup In droppedFavoriteGroups
        Me.GetTreeViewNodeFromTag(grp, Me.Nodes).Selected = True
      Next
      Me.ActiveNode = Me.SelectedNodes(Me.SelectedNodes.Count - 1)

    End Sub

    ''' <summary>
    ''' The draw filter asks for a repaint whenever the drop highlight changes.
    ''' </summary>
    Private Sub m_DrawFilter_Invalidate() Handles m_DrawFilter.Invalidate

      Me.Invalidate()

    End Sub


    ''' <summary>
    ''' Tells the draw filter which drop positions a node offers for the current drag, and how much
    ''' of the node's height counts as an edge.
    ''' </summary>
    Private Sub m_DrawFilter_QueryStateAllowedForNode(ByVal sender As System.Object, ByVal e As Utils.TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode

      Dim canDropFavorites As Boolean = TypeOf m_ObjectsBeingDragged Is List(Of Favorite)
      Dim canDropFavoriteGroups As Boolean = TypeOf m_ObjectsBeingDragged Is List(Of FavoriteGroup)

      Dim isGroupNode As Boolean = TypeOf e.Node.Tag Is FavoriteGroup

      If canDropFavorites = True Then

        ' For favorites a group node accepts only OnNode, meaning append to that group. A
        ' favorite node splits at half its height into above and below.
        m_DrawFilter.EdgeSensitivity = If(isGroupNode = True, 0, e.Node.Bounds.Height / 2)
        e.StatesAllowed = If(isGroupNode = True, Utils.DropLinePosition.OnNode, Utils.DropLinePosition.AboveNode Or Utils.DropLinePosition.BelowNode)

      ElseIf canDropFavoriteGroups = True Then

        ' For groups a group node splits at half its height into above and below, while favorite
        ' nodes offer no position, so a group can never be dropped inside another group.
        m_DrawFilter.EdgeSensitivity = If(isGroupNode = True, e.Node.Bounds.Height / 2, 0)
        e.StatesAllowed = If(isGroupNode = True, Utils.DropLinePosition.AboveNode Or Utils.DropLinePosition.BelowNode, 0)

      End If

    End Sub

#End Region

#Region " Timer for resource config changes notifications "

    ''' <summary>
    ''' Declared WithEvents so its Elapsed event reaches the handler below. Since no
    ''' SynchronizingObject is set, System.Timers.Timer raises Elapsed on a thread-pool thread.
    ''' </summary>
    Private WithEvents m_ConfigurationChangeNotificationTimer As System.Timers.Timer

    ''' <summary>
    ''' Raised at most once per burst of handled favorite edits, five seconds after the last one.
    ''' </summary>
    Public Event ConfigurationUpdateNeeded(ByVal sender As Object, ByVal e As EventArgs)

    Protected Overridable Sub OnConfigurationUpdateNeeded(ByVal e As EventArgs)
      RaiseEvent ConfigurationUpdateNeeded(Me, e)
    End Sub

    ''' <summary>
    ''' The event is raised from the timer's Elapsed callback, so subscribers run on that thread.
    ''' </summary>
    Private Sub OnConfigurationChangeNotificationTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_ConfigurationChangeNotificationTimer.Elapsed
      Me.OnConfigurationUpdateNeeded(EventArgs.Empty)
    End Sub

#End Region

  End Class

End Namespace
