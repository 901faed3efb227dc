' Runs a resource configuration dialog: a tree shows one root node per configurable resource type,
' with each resource, and the resources related to it, nested below. Every node that can act
' carries a ResourceActionCollection in its Tag, holding either a resource Type (dynamic root
' nodes) or a ResourceUsageInfo (resource nodes) plus its actions. That collection drives the
' right-click menu, the editing control shown in ogbConfiguration and the tree-wide save, cancel
' and validation walks. Load starts a batch update on the active document and Disposed finishes
' it. m_IsLocked stops the model's add and remove events from changing the tree while the dialog
' creates or deletes a resource itself.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Runtime

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree

Imports Braretix.Network.Win

Namespace UIPlatforms.Common
Public Class ResourceConfigurator

#Region "Properties"

    ''' <summary>
    ''' Must be set before the form loads, because Load subscribes to its events and builds the
    ''' whole tree from it.
    ''' </summary>
    Public Property ResourceConfiguratorManager As ResourceConfiguratorManager

    ''' <summary>
    ''' Optional resource to select at load. When it is Nothing, the first root node is expanded
    ''' instead.
    ''' </summary>
    Public Property ResourceToSelect As ResourceUsageInfo

    ''' <summary>
    ''' True only while OnCreateResource or OnDeleteResource call into the manager, so
    ''' OnResourceAdded and OnResourceRemoved do not add or remove a node that these methods already
    ''' handle directly.
    ''' </summary>
    Private m_IsLocked As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' Handlers are attached before the tree is filled, and the batch update starts only after
    ''' selection is set. FinishBatchUpdate in the Disposed handler is its matching call.
    ''' </summary>
    Private Sub ResourceConfigurationManager_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' Set the error provider used to display errors in the property grid.
        Me.ogbConfiguration.ErrorProvider = Me.errProvider

        ' Listen to resource events.
        AddHandler ResourceConfiguratorManager.Application.ProjectManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
        AddHandler ResourceConfiguratorManager.Application.ProjectManager.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
        AddHandler ResourceConfiguratorManager.LearnFinished, AddressOf OnLearnFinished

        ' Load all configurable resources into the treeview.
        Me.LoadManageableResources()

        ' With no resource to select, the first root is expanded. Its Nodes.Count guard covers a
        ' manager that returns no configurable types.
        If Me.ResourceToSelect Is Nothing Then
            ' Set the first node with content to expanded.
            If Me.utvResources.Nodes.Count > 0 Then
                Me.utvResources.Nodes(0).Expanded = True
            End If
        Else
            ' Searches the whole tree from the roots, matching by reference. If the resource has
            ' no node, nothing is selected.
            Dim treeViewNode As UltraTreeNode = Me.GetAssociatedTreeNode(Nothing, Me.ResourceToSelect)

            If treeViewNode IsNot Nothing Then

                ' Select the parent node if the resource is a dynamic resource that can not be created automatically.
                If ResourceConfiguratorManager.IsDynamicResource(Me.ResourceToSelect.GetType()) AndAlso treeViewNode.Parent IsNot Nothing Then
                    treeViewNode = treeViewNode.Parent
                End If

                ' Clearing the selection and then selecting the node raises AfterSelect, which
                ' shows the node's editing control. ActiveNode also moves the focus there.
                Me.utvResources.SelectedNodes.Clear()
                treeViewNode.Selected = True
                Me.utvResources.ActiveNode = treeViewNode

            End If
        End If
        ' Set the document into the batch update mode.
        ResourceConfiguratorManager.Application.ProjectManager.ActiveDocument.BeginBatchUpdate()

        ' Runs last, once the tree and the initial selection are in place.
        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    ''' <summary>
    ''' Ends the batch update begun in Load. The handlers are removed because the project's resource
    ''' manager and the configurator manager would otherwise keep calling into this disposed form.
    ''' </summary>
    Private Sub ResourceConfigurationManager_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        ResourceConfiguratorManager.Application.ProjectManager.ActiveDocument.FinishBatchUpdate()

        RemoveHandler ResourceConfiguratorManager.Application.ProjectManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
        RemoveHandler ResourceConfiguratorManager.Application.ProjectManager.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
        RemoveHandler ResourceConfiguratorManager.LearnFinished, AddressOf OnLearnFinished
    End Sub

    Private Sub utmMain_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
        ' Uses the node under the mouse only to check that the click hit a node. The menu itself
        ' is built for SelectedNodes(0), which MouseDown has already set to the clicked node.
        Dim targetNode As UltraTreeNode = Me.utvResources.GetNodeFromPoint(Me.utvResources.PointToClient(Control.MousePosition))

        ' Ensure that there is a target node or only on selected node.
        If targetNode Is Nothing OrElse Me.utvResources.SelectedNodes.Count <> 1 Then

            ' Nothing is shown when the click missed every node or when several nodes are
            ' selected.
            e.Cancel = True

        Else
            ' Root nodes of non-dynamic types have no Tag, so this yields Nothing and the menu is
            ' cancelled.
            Dim resourceActions As ResourceActionCollection = DirectCast(Me.utvResources.SelectedNodes(0).Tag, ResourceActionCollection)

            ' Ensure that there is an action collection associated to the target node.
            If resourceActions Is Nothing Then

                e.Cancel = True

            Else

                ' Rebuild the action popup menu based on the selected node.
                Me.BuildContextMenuActions(resourceActions)

                ' Cancel the context menu display if there are no actions registered.
                If resourceActions.RegisteredActions.Count = 0 Then
                    ' The count tested is the registered actions, not the tools that
                    ' BuildContextMenuActions actually added.
                    e.Cancel = True
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the action stored in the clicked tool's Tag. The action receives the node's
    ''' ResourceInfo, which is a Type for root nodes and a ResourceUsageInfo for resource nodes.
    ''' </summary>
    Private Sub utmMain_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick

        ' Ensure that the selected node has an action collection.
        If TypeOf Me.utvResources.SelectedNodes(0).Tag Is ResourceActionCollection Then
            Dim resourceActions As ResourceActionCollection = DirectCast(Me.utvResources.SelectedNodes(0).Tag, ResourceActionCollection)

            ' Retreive the associated action.
            Dim action As ObjectActionInfo = DirectCast(e.Tool.SharedProps.Tag, ObjectActionInfo)

            If action IsNot Nothing Then

                ' Tree painting is suspended while the action may add, remove or rename nodes. The
                ' Finally block resumes painting even if the action throws.
                Me.utvResources.BeginUpdate()

                Try
                    action.InvokeAction(resourceActions.ResourceInfo)
                Finally
                    Me.utvResources.EndUpdate()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires for any mouse button. A click on a node outside the current selection makes that node
    ''' the only selected one, so a right-click menu always acts on the node clicked. A click inside
    ''' a multi-selection keeps that selection.
    ''' </summary>
    Private Sub utvResources_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utvResources.MouseDown
        Dim targetNode As UltraTreeNode = Me.utvResources.GetNodeFromPoint(e.Location)

        If targetNode IsNot Nothing AndAlso Not Me.utvResources.SelectedNodes.Contains(targetNode) Then
            Me.utvResources.SelectedNodes.Clear()
            targetNode.Selected = True
        End If
    End Sub

    Private Sub utvResources_AfterSelect(sender As Object, e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles utvResources.AfterSelect
        ' The panel is emptied on every selection change. The cached controls are detached but not
        ' disposed, so they can be shown again later.
        Me.ogbConfiguration.Controls.Clear()

        ' Display the properties of the first selected node.
        If e.NewSelections.Count = 1 AndAlso TypeOf e.NewSelections(0).Tag Is ResourceActionCollection Then
            Dim resourceActions As ResourceActionCollection = DirectCast(e.NewSelections(0).Tag, ResourceActionCollection)

            ' Root nodes hold a Type, so the panel stays empty for them.
            If TypeOf resourceActions.ResourceInfo Is ResourceUsageInfo Then

                ' Each resource's control is created once, on its first selection, and cached in
                ' the collection. Later selections reuse it. Validation and the save or cancel
                ' walk check only these cached controls.
                If resourceActions.ResourceControl Is Nothing Then

                    resourceActions.ResourceControl = Me.ResourceConfiguratorManager.GetResourceControl(DirectCast(resourceActions.ResourceInfo, ResourceUsageInfo))

                    If resourceActions.ResourceControl IsNot Nothing Then
                        ' Layout is suspended while the control is added and bound, then resumed.
                        Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me.ogbConfiguration)
                        Me.ogbConfiguration.Controls.Add(resourceActions.ResourceControl)
                        Me.ogbConfiguration.ObjectToBind = resourceActions.ResourceInfo
                        Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me.ogbConfiguration)
                    End If
                Else
                    ' The cached control is re-added without rebinding, because it was bound when
                    ' it was created.
                    Me.ogbConfiguration.Controls.Add(resourceActions.ResourceControl)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Only an empty name is rejected; it is replaced by the previous name. The comparison is
    ''' case-sensitive, so renaming "Pump" to "pump" updates the resource name to match the node.
    ''' Only resource nodes offer Rename.
    ''' </summary>
    Private Sub utvResources_AfterLabelEdit(sender As Object, e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles utvResources.AfterLabelEdit
        ' Ensure that the resource name does not contain any dots and bad characters.
        If TypeOf e.TreeNode.Tag Is ResourceActionCollection Then
            Dim resourceActions As ResourceActionCollection = DirectCast(e.TreeNode.Tag, ResourceActionCollection)

            If resourceActions.ResourceInfo IsNot Nothing Then
                If String.IsNullOrEmpty(e.TreeNode.Text) Then
                    MessageBox.Show("The object name cannot be empty.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                    ' Restores the node text from the model, so the tree and the resource name
                    ' stay in step.
                    e.TreeNode.Text = DirectCast(resourceActions.ResourceInfo, ResourceUsageInfo).Name
                ElseIf Not String.Equals(e.TreeNode.Text, DirectCast(resourceActions.ResourceInfo, ResourceUsageInfo).Name, StringComparison.Ordinal) Then
                    DirectCast(resourceActions.ResourceInfo, ResourceUsageInfo).Name = e.TreeNode.Text
                End If
            End If
        End If
    End Sub

    Private Sub utvResources_MouseEnterElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles utvResources.MouseEnterElement
        ' Finds the tree node, if any, that owns the UI element the mouse entered.
        Dim uiNode As UltraTreeNode = DirectCast(e.Element.GetContext(GetType(UltraTreeNode)), UltraTreeNode)

        ' Ensure that a node is under the mouse.
        If uiNode Is Nothing Then
            ' Hovering over empty tree space hides the tooltip and clears its information.
            Me.UltraToolTipManager.HideToolTip()
            Me.UltraToolTipManager.SetUltraToolTip(Me.utvResources, Nothing)
            Return
        End If

        If TypeOf uiNode.Tag Is ResourceActionCollection Then
            Dim resourceActions As ResourceActionCollection = DirectCast(uiNode.Tag, ResourceActionCollection)

            If TypeOf resourceActions.ResourceInfo Is ResourceUsageInfo Then
                Dim resource As ResourceUsageInfo = DirectCast(resourceActions.ResourceInfo, ResourceUsageInfo)

                ' The tooltip shows the node text followed by the resource's default name. For
                ' example, node "Pump1" with default name "Pump" shows "Pump1 (Pump)".
                Me.UltraToolTipManager.GetUltraToolTip(Me.utvResources).ToolTipText = String.Format("{0} ({1})", uiNode.Text, resource.GetDefaultNameToDisplay())
            End If
        End If
    End Sub

    Private Sub utvResources_MouseLeaveElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles utvResources.MouseLeaveElement
        Me.UltraToolTipManager.HideToolTip()
        Me.UltraToolTipManager.SetUltraToolTip(Me.utvResources, Nothing)
    End Sub

    ''' <summary>
    ''' Nothing happens when validation fails, and PerformValidation has already selected the
    ''' failing node.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.PerformValidation() Then

            Try

                ' The wait cursor is reset in Finally on success and on failure.
                Me.Cursor = Cursors.WaitCursor

                ' Save all modifiable properties from resource that could have been configured from
                ' the property grids.
                Me.ogbConfiguration.Save()

                ' Runs after ogbConfiguration.Save, so values edited in the grid are already in
                ' the resources when each resource is saved and sent to the device.
                Me.Save()

                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()

            Catch ex As Exception
                ' On failure the error is logged and Close is never reached, so the dialog stays
                ' open.
                ErrorManager.LogError(ex, "Unable to send the configuration data to the device. The error was: ")
            Finally
                Me.Cursor = Cursors.Default
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Rolls back the manager and every resource before closing with a Cancel result.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Cancel()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#Region "RClick Action-Related Functions"

    ''' <summary>
    ''' Rebuilds the menu from scratch each time it drops down. Tools are removed from the end of
    ''' the list so RemoveAt does not shift the indexes still to be visited. Only tools whose key
    ''' has the command prefix are removed.
    ''' </summary>
    Private Sub BuildContextMenuActions(ByVal resourceActions As ResourceActionCollection)
        ' Remove all actions from the popup menu.
        For index As Integer = Me.utmMain.Tools.Count - 1 To 0 Step -1
            If Me.utmMain.Tools(index).Key.StartsWith("ResourceConfiguratorCmd#") Then
                Me.utmMain.Tools.RemoveAt(index)
            End If
        Next

        ' Add all actions to the popup menu.
        Dim popupMenuToolIndex As Integer = 0
        ' Passed ByRef through the recursion, so every tool, nested ones included, gets a key
        ' number not yet used in this build.
        Dim toolUniqueIndex As Integer = 0

        For i As Integer = 0 To resourceActions.RegisteredActions.Count - 1
            ' The insertion index advances only when a tool was really added, so top-level items
            ' stay contiguous. For example, if valid actions A and B surround an invalid one, A
            ' goes in at 0 and B at 1.
            If Me.AddActionPopupMenuTool(resourceActions.ResourceInfo, DirectCast(Me.utmMain.Tools("PopupMenuTool"), PopupMenuTool), resourceActions.RegisteredActions(i), popupMenuToolIndex, toolUniqueIndex) Then
                popupMenuToolIndex += 1
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns True when a tool for the action stayed in the menu. An insertionIndex of
    ''' Int32.MaxValue means append, which is how sub-actions are added.
    ''' </summary>
    Private Function AddActionPopupMenuTool(forObject As Object, parentTool As PopupMenuTool, action As ObjectActionInfo, insertionIndex As Integer, ByRef toolUniqueIndex As Integer) As Boolean
        ' Ensure that the action is valid.
        If Not action.IsActionValid(forObject) Then
            ' An action not valid for this object adds no tool and uses no key number.
            Return False
        End If

        Dim actionTool As ToolBase

        ' Add the associated tool.
        If action.HasSubActions Then
            ' Actions with sub-actions become submenus. The others become buttons. Both use the
            ' shared prefix so BuildContextMenuActions can remove them later.
            actionTool = New PopupMenuTool("ResourceConfiguratorCmd#" & toolUniqueIndex)
        Else
            actionTool = New ButtonTool("ResourceConfiguratorCmd#" & toolUniqueIndex)
        End If

        actionTool.SharedProps.Caption = action.Text
        actionTool.SharedProps.AppearancesSmall.Appearance.Image = action.SmallImage
        ' utmMain_ToolClick reads the action back from this Tag.
        actionTool.SharedProps.Tag = action
        actionTool.SharedProps.Category = "ResourceConfiguratorCmds"
        actionTool.SharedProps.ShowInCustomizer = False

        Me.utmMain.Tools.Add(actionTool)

        If insertionIndex = Int32.MaxValue Then
            parentTool.Tools.AddTool(actionTool.Key)
        Else
            parentTool.Tools.InsertTool(insertionIndex, actionTool.Key)
        End If

        ' The number is consumed before the sub-actions recurse, so a child can never reuse its
        ' parent's key.
        toolUniqueIndex += 1

        Dim isToolAdded = True

        ' Register childs actions.
        If action.HasSubActions Then
            For Each subAction As ObjectActionInfo In action.SubActions
                Me.AddActionPopupMenuTool(forObject, DirectCast(actionTool, PopupMenuTool), subAction, Int32.MaxValue, toolUniqueIndex)
            Next

            ' Make the tool invisible if no elements fits the minimum criterias.
            If DirectCast(actionTool, PopupMenuTool).Tools.Count = 0 Then
                ' A submenu left with no valid sub-actions is removed from its parent and from the
                ' manager. Its key number is not reused, so keys can skip numbers but stay unique.
                parentTool.Tools.Remove(actionTool)
                Me.utmMain.Tools.Remove(actionTool)
                isToolAdded = False
            End If
        End If

        Return isToolAdded
    End Function


#End Region

#Region "Load"

    ''' <summary>
    ''' Adds one root per type, in the order the manager returns them, and fills each root with that
    ''' type's resources.
    ''' </summary>
    Private Sub LoadManageableResources()
        ' Create all root nodes of manageable resources.
        Dim configurableResources As List(Of Type) = Me.ResourceConfiguratorManager.GetConfigurableResourceTypes()

        For Each resourceType As Type In configurableResources

            ' Create root node.
            Dim rootResourcesNode As UltraTreeNode = New UltraTreeNode()
            ' The root caption is the type's display name plus "s". For example, "Pump" becomes
            ' "Pumps".
            rootResourcesNode.Text = String.Format("{0}{1}", ResourceManager.GetResourceDisplayName(resourceType), "s")
            rootResourcesNode.Override.NodeAppearance.Image = GplApplication.GetApplicationImage("Folder")

            ' Only dynamic types get an action collection on their root, holding "Add" and any
            ' group actions the manager adds. Other roots keep an empty Tag and offer no menu.
            If Me.ResourceConfiguratorManager.IsDynamicResource(resourceType) Then

                ' Attach an action collection depending on the current resource type.
                Dim resourceActionsColl As ResourceActionCollection = New ResourceActionCollection()
                resourceActionsColl.ResourceInfo = resourceType
                resourceActionsColl.RegisterAction(New ObjectActionInfo("Add", GplApplication.GetApplicationImage("AutoIncrementNumber"), AddressOf Me.OnCreateResource, String.Empty, 0))

                ' Ask the resource configurator ot add more actions.
                Me.ResourceConfiguratorManager.RegisterSpecialGroupActions(resourceActionsColl, resourceType)
                rootResourcesNode.Tag = resourceActionsColl

            End If

            Me.utvResources.Nodes.Add(rootResourcesNode)

            ' Add child nodes.
            Dim resources As List(Of ResourceUsageInfo) = Me.ResourceConfiguratorManager.Application.ProjectManager.Project.ResourceManager.GetResources(resourceType, True)

            For Each resource As ResourceUsageInfo In resources
                AddResourceNode(resource, rootResourcesNode)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Each resource node offers Rename and any special actions the manager registers. Delete is
    ''' added only for dynamic types whose relations the manager can handle. The node is attached to
    ''' the tree before any related nodes are nested under it.
    ''' </summary>
    Private Sub AddResourceNode(resource As ResourceUsageInfo, parentNode As UltraTreeNode)
        Dim resourceNode As UltraTreeNode = New UltraTreeNode()
        resourceNode.Text = resource.Name
        resourceNode.Override.NodeAppearance.Image = resource.GetImage()

        Dim resourceActionsColl As ResourceActionCollection = New ResourceActionCollection()
        resourceActionsColl.ResourceInfo = resource
        resourceActionsColl.RegisterAction(New ObjectActionInfo("Rename", GplApplication.GetApplicationImage("Rename"), AddressOf Me.OnRenameResource, String.Empty, 0))

        ' Ask the resource configurator ot add more actions.
        Me.ResourceConfiguratorManager.RegisterSpecialResourceActions(resourceActionsColl, resource.GetType())

        resourceNode.Tag = resourceActionsColl

        parentNode.Nodes.Add(resourceNode)

        If Me.ResourceConfiguratorManager.CanManageResourceRelations(resource.GetType()) Then

            If Me.ResourceConfiguratorManager.IsDynamicResource(resource.GetType()) Then
                resourceActionsColl.RegisterAction(New ObjectActionInfo("Delete", GplApplication.GetApplicationImage("Delete"), AddressOf Me.OnDeleteResource, String.Empty, 0))
            End If

            ' For each relation the node gets a child for the resource at the other end. Each
            ' child recurses through its own relations, so one resource can appear as several
            ' nodes.
            For Each relation As ResourceRelationship In resource.GetAllRelations
                If relation.FromResource IsNot resource Then AddResourceNode(relation.FromResource, resourceNode)
                If relation.ToResource IsNot resource Then AddResourceNode(relation.ToResource, resourceNode)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first, each node before its children, from fromNode or from the roots
    ''' when it is Nothing. It returns the first node whose ResourceInfo is the same object as the
    ''' resource, or Nothing if none matches.
    ''' </summary>
    Private Function GetAssociatedTreeNode(fromNode As UltraTreeNode, resource As ResourceUsageInfo) As UltraTreeNode
        Dim treeNodesToBrowse As TreeNodesCollection

        If fromNode Is Nothing Then
            treeNodesToBrowse = Me.utvResources.Nodes
        Else
            treeNodesToBrowse = fromNode.Nodes
        End If

        For Each treeNode As UltraTreeNode In treeNodesToBrowse

            If TypeOf treeNode.Tag Is ResourceActionCollection AndAlso DirectCast(treeNode.Tag, ResourceActionCollection).ResourceInfo Is resource Then
                Return treeNode
            Else
                Dim associatedTreeNode As UltraTreeNode = Me.GetAssociatedTreeNode(treeNode, resource)

                If associatedTreeNode IsNot Nothing Then
                    Return associatedTreeNode
                End If
            End If
        Next

        Return Nothing
    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' Resources are saved and sent to the device before the manager's own Save.
    ''' </summary>
    Private Sub Save()
        ' Save all modified resources.
        Me.SaveModifiedResources()

        Me.ResourceConfiguratorManager.Save()

    End Sub

    ''' <summary>
    ''' The manager is cancelled first, then each resource in the tree is rolled back with painting
    ''' suspended.
    ''' </summary>
    Private Sub Cancel()
        ' Ask the resource to cancel the edition of resources.
        Me.utvResources.BeginUpdate()

        Me.ResourceConfiguratorManager.Cancel()

        ' Undo all resource changes.
        Me.CancelModifiedResources()

        Me.utvResources.EndUpdate()
    End Sub

    Private Sub SaveModifiedResources()
        Me.InternalSaveOrCancelModifiedResources(Nothing, True)
    End Sub

    Private Sub CancelModifiedResources()
        Me.InternalSaveOrCancelModifiedResources(Nothing, False)
    End Sub

    ''' <summary>
    ''' Visits every node depth-first. Each resource node's ResourceInfo is expected to be an
    ''' AdvancedConfigurableResource. A resource shown in several places is processed once for each
    ''' node.
    ''' </summary>
    Private Sub InternalSaveOrCancelModifiedResources(fromNode As UltraTreeNode, saveResource As Boolean)
        Dim treeNodesToBrowse As TreeNodesCollection

        If fromNode Is Nothing Then
            treeNodesToBrowse = Me.utvResources.Nodes
        Else
            treeNodesToBrowse = fromNode.Nodes
        End If

        For Each treeNode As UltraTreeNode In treeNodesToBrowse

            ' If the node is a resource node then save the state
            ' of the associated resource.
            If TypeOf treeNode.Tag Is ResourceActionCollection AndAlso TypeOf DirectCast(treeNode.Tag, ResourceActionCollection).ResourceInfo Is ResourceUsageInfo Then

                Dim resource As AdvancedConfigurableResource = DirectCast(DirectCast(treeNode.Tag, ResourceActionCollection).ResourceInfo, AdvancedConfigurableResource)

                If saveResource Then
                    resource.Save()

                    ' NotifyProjectChanged is called only while the project is not yet flagged as
                    ' changed.
                    If Not Me.ResourceConfiguratorManager.Application.ProjectManager.Project.HasChanged Then
                        Me.ResourceConfiguratorManager.Application.ProjectManager.Project.NotifyProjectChanged()
                    End If

                    ' Ensure we deploy only the master resource of a dynamic resource.
                    If Not ResourceConfiguratorManager.IsDynamicResource(resource.GetType) OrElse DirectCast(resource, ResourceUsageInfo).GetRelationsAsTarget.Count = 0 Then
                        resource.ConfigureDeviceAsync(ResourceConfiguratorManager.Application.DevicePlatform)
                    End If
                Else
                    resource.Cancel()
                End If

                ' Cached editing controls are disposed after either a save or a cancel.
                If DirectCast(treeNode.Tag, ResourceActionCollection).ResourceControl IsNot Nothing Then
                    DirectCast(treeNode.Tag, ResourceActionCollection).ResourceControl.Dispose()
                End If

            End If

            ' Recursion also runs through root nodes, which have no resource of their own.
            Me.InternalSaveOrCancelModifiedResources(treeNode, saveResource)
        Next
    End Sub

#End Region

#Region "Resource Actions"

#Region "PopupMenuTool Actions"

    ''' <summary>
    ''' Receives the Type stored on a dynamic root node. The lock stops OnResourceAdded from adding
    ''' a second node for the same resource. The Finally block clears the lock even if creation
    ''' throws.
    ''' </summary>
    Private Sub OnCreateResource(ByVal action As Braretix.Gpl.Model.ObjectActionInfo, ByVal obj As Object)
        If TypeOf obj Is Type Then

            ' Create and add the new resource.
            Me.m_IsLocked = True
            Try
                Dim newResource As ResourceUsageInfo = Me.ResourceConfiguratorManager.CreateResource(DirectCast(obj, Type))

                ' Add and select the newly added resource in the treeview.
                If Me.utvResources.SelectedNodes.Count > 0 Then
                    ' The selected node is the root the menu was opened on. The new node goes
                    ' under it, and selecting that node shows its editing control through
                    ' AfterSelect.
                    Me.AddResourceNode(newResource, Me.utvResources.SelectedNodes(0))
                    Me.utvResources.SelectedNodes(0).Expanded = True

                    Dim newResourceTreeNode As UltraTreeNode = Me.GetAssociatedTreeNode(Me.utvResources.SelectedNodes(0), newResource)

                    If newResourceTreeNode IsNot Nothing Then
                        Me.utvResources.SelectedNodes.Clear()
                        newResourceTreeNode.Selected = True
                        Me.utvResources.ActiveNode = newResourceTreeNode
                    End If
                End If
            Finally
                Me.m_IsLocked = False
            End Try

        End If
    End Sub

    Private Sub OnDeleteResource(ByVal action As Braretix.Gpl.Model.ObjectActionInfo, ByVal obj As Object)
        If TypeOf obj Is ResourceUsageInfo Then
            Dim resourceToDelete As ResourceUsageInfo = DirectCast(obj, ResourceUsageInfo)

            ' The default button is No, so pressing Enter does not delete.
            If MessageBox.Show(String.Format("Are you sure you want to delete the resource {0}?", resourceToDelete.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                ' Remove the node in the treeview immediately in order
                ' to release the associated control (if any).
                Dim resourceNode As UltraTreeNode = Me.GetAssociatedTreeNode(Nothing, resourceToDelete)

                If resourceNode IsNot Nothing Then
                    resourceNode.Remove()
                End If

                ' Locked because the node is already gone. OnResourceRemoved would otherwise
                ' search the tree again.
                Me.m_IsLocked = True
                Try
                    Me.ResourceConfiguratorManager.DeleteResource(resourceToDelete)
                Finally
                    Me.m_IsLocked = False
                End Try

            End If
        End If
    End Sub

    Private Sub OnRenameResource(ByVal action As Braretix.Gpl.Model.ObjectActionInfo, ByVal obj As Object)
        If Me.utvResources.SelectedNodes.Count > 0 Then
            ' Starts in-place editing. The new name is committed in utvResources_AfterLabelEdit.
            Me.utvResources.SelectedNodes(0).BeginEdit()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the children of the selected node from the project. The selected node must be a
    ''' root whose ResourceInfo is a Type, because the cast below requires it.
    ''' </summary>
    Private Sub OnLearnFinished(sender As Object, e As EventArgs)

        ' Reload the learned node.
        Me.utvResources.SelectedNodes(0).Nodes.Clear()

        Dim resourceType As Type = DirectCast(DirectCast(Me.utvResources.SelectedNodes(0).Tag, ResourceActionCollection).ResourceInfo, Type)

        Dim resources As List(Of ResourceUsageInfo) = Me.ResourceConfiguratorManager.Application.ProjectManager.Project.ResourceManager.GetResources(resourceType, True)

        For Each resource As ResourceUsageInfo In resources
            AddResourceNode(resource, Me.utvResources.SelectedNodes(0))
        Next

        Me.utvResources.SelectedNodes(0).ExpandAll()

    End Sub

#End Region

#End Region

#Region "Resource Model Event Handlers"

    Private Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
        ' Check the flag to see if the events was raised from the saving process.
        ' This flag allows to reduce the number of tree updates.
        If Not Me.m_IsLocked AndAlso Me.ResourceConfiguratorManager.IsResourceAddedEligible(e.Resource) AndAlso Me.utvResources.SelectedNodes.Count > 0 Then

            ' Add the new node.
            Me.AddResourceNode(e.Resource, Me.utvResources.SelectedNodes(0))
            Me.utvResources.SelectedNodes(0).Expanded = True

        End If
    End Sub

    Private Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)
        ' Check the flag to see if the events was raised from the saving process.
        ' This flag allows to reduce the number of tree updates.
        If Not Me.m_IsLocked Then

            ' Remove the node.
            Dim resourceNode As UltraTreeNode = Me.GetAssociatedTreeNode(Nothing, e.Resource)

            If resourceNode IsNot Nothing Then
                resourceNode.Remove()
            End If

        End If
    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Checks the tree's editing controls first and runs the manager's validation only when none of
    ''' them is in error. A failing node is selected so its control, with the error marks, is shown.
    ''' </summary>
    Private Function PerformValidation() As Boolean

        Dim errorNodeWithHasError As UltraTreeNode = Me.PerformTreeViewValidation(Nothing)

        If errorNodeWithHasError Is Nothing Then
            Return Me.ResourceConfiguratorManager.ValidationConfiguration()

        End If

        Me.utvResources.SelectedNodes.Clear()
        errorNodeWithHasError.Selected = True
        Me.utvResources.ActiveNode = errorNodeWithHasError

        Return False
    End Function

    ''' <summary>
    ''' Returns the first resource node, depth-first, whose cached control contains a control in
    ''' error, or Nothing. Resources never selected have no control and are not checked.
    ''' </summary>
    Private Function PerformTreeViewValidation(fromNode As UltraTreeNode) As UltraTreeNode

        Dim treeNodesToBrowse As TreeNodesCollection

        If fromNode Is Nothing Then
            treeNodesToBrowse = Me.utvResources.Nodes
        Else
            treeNodesToBrowse = fromNode.Nodes
        End If

        For Each treeNode As UltraTreeNode In treeNodesToBrowse

            ' Test if the node is a resource node.
            If TypeOf treeNode.Tag Is ResourceActionCollection AndAlso TypeOf DirectCast(treeNode.Tag, ResourceActionCollection).ResourceInfo Is ResourceUsageInfo Then

                ' Detect the error on the object group box.
                Dim controlObject As Control = DirectCast(treeNode.Tag, ResourceActionCollection).ResourceControl

                If controlObject IsNot Nothing AndAlso ObjectBindingHelper.GetFirstControlInError(controlObject, True) IsNot Nothing Then
                    Return treeNode
                End If

            End If

            ' Recurse the search.
            Dim errorNodeWithHasError As UltraTreeNode = Me.PerformTreeViewValidation(treeNode)

            If errorNodeWithHasError IsNot Nothing Then
                Return errorNodeWithHasError
            End If
        Next

        Return Nothing
    End Function

#End Region

#End Region

End Class
End Namespace
