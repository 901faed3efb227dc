' Mirrors a LogicalTree as a hierarchy of displayable objects and keeps that hierarchy in step
' with changes to the tree and to the resources its nodes refer to. The constructor builds the
' display hierarchy depth-first and records each displayed node in a dictionary from node to
' displayable object. Tree add and remove events, and resource add and remove events, then patch
' that dictionary and the displayable lists in place. Tree events raised off the UI thread are
' re-dispatched through the tree manager's synchronization object. Between
' ChangesCancellationStarted and ChangesCancellationFinished, node sync is off and resource nodes
' with an unresolved reference are refused, unless their reference was already missing when
' InitChanges ran.
Imports System.IO
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.Runtime

Public Class IPDisplayableLogicalTree
    Inherits IPDisplayableLogicalTreeNodeContainer
    '
    Private WithEvents m_Tree As LogicalTree
    ''' <summary>
    ''' Declared WithEvents so OnResourceAdded and OnResourceRemoved are attached through their
    ''' Handles clauses; assigning Nothing in Dispose detaches them.
    ''' </summary>
    Private WithEvents m_ResourceManager As ResourceManager

    ''' <summary>
    ''' Maps each displayed folder or resource node, plus the root tree (mapped to Me), to its
    ''' displayable object. OnLogicalTreeNodeAdded uses it to find a new node's displayable parent,
    ''' and ApplyTreeNodesVisualOrder uses it to read visual order. Lookups go through TryGetValue
    ''' or ContainsKey, so a node that was never displayed simply yields Nothing.
    ''' </summary>
    Private ReadOnly m_DisplayableNodeContainerObjects As New Dictionary(Of ITreeNodeContainer(Of ILogicalTreeNode), DisplayableObject)

    Private m_TreeNodeSyncSuspendedOnCancel As Boolean
    ''' <summary>
    ''' True only between ChangesCancellationStarted and ChangesCancellationFinished;
    ''' OnLogicalTreeNodeAdding refuses nodes only while it is set.
    ''' </summary>
    Private m_TreeNodeOnCanceling As Boolean = False

    ''' <summary>
    ''' Holds container nodes initially missing a resource reference.
    ''' </summary>
    ''' <remarks>
    ''' Also used to control item addition on cancel during an undo.
    ''' </remarks>
    Private ReadOnly m_InitialMissingRef As New HashSet(Of ILogicalTreeNode)

    ''' <summary>
    ''' Holds the container nodes from which children were discarded due to missing object reference on cancel. 
    ''' </summary>
    Private ReadOnly m_CanceledLogicTreeNodeContainers As New HashSet(Of ILogicalTreeNode)

    Public ReadOnly Property Tree As LogicalTree
        Get
            Return m_Tree
        End Get
    End Property

    Public ReadOnly Property ResourceManager As ResourceManager
        Get
            Return m_ResourceManager
        End Get
    End Property

    ''' <summary>
    ''' The base class receives the resource's tree as its node container. The root is registered as
    ''' Me before the children are built, so nodes later added directly under the tree, for example
    ''' by Paste, find Me as their displayable parent.
    ''' </summary>
    Public Sub New(parent As IDisplayableObject, displayName As String, resource As LogicalTreeResource)
        MyBase.New(parent, displayName, resource, resource.Tree.Value)
        Me.m_Tree = resource.Tree.Value
        Me.m_ResourceManager = resource.ResourceManager
        'init displayable node container dictionary
        Me.m_DisplayableNodeContainerObjects.Add(Me.m_Tree, Me)
        Me.AddNodesToDisplayableObjects(Me.m_Tree, Me)
        ' The cancellation handlers are attached only when a tree manager exists; Dispose makes
        ' the same check before detaching them.
        If Not (Me.TreeManager Is Nothing) Then
            AddHandler TreeManager.ChangesCancellationStarted, AddressOf OnTreeManagerChangesCancellationStarted
            AddHandler TreeManager.ChangesCancellationFinished, AddressOf OnTreeManagerChangesCancellationFinished
        End If
        'Register Import/Export/Custom actions
        Me.Actions.Insert(2, New DisplayableObjectAction("ImportFromFile", "Import From File...", GplApplication.GetApplicationImage("Open"), AddressOf Me.OnImportFromFile) With {.BeginGroup = True})
        ' The new actions go in at fixed positions 2 to 5, after the first two actions already in
        ' the list. Clear is appended at the end instead.
        Me.Actions.Insert(3, New DisplayableObjectAction("ExportToFile", "Export To File...", GplApplication.GetApplicationImage("Save"), AddressOf Me.OnExportToFile))
        Me.Actions.Insert(4, New DisplayableObjectAction("ImportFromDevice", "Import From Device", GplApplication.GetApplicationImage("Open"), AddressOf Me.OnImportFromDevice) With {.BeginGroup = True})
        Me.Actions.Insert(5, New DisplayableObjectAction("Paste", "Paste", GplApplication.GetApplicationImage("Paste"), AddressOf Me.OnPaste) With {.BeginGroup = True})

        'Register custom actions
        Me.Actions.Add(New DisplayableObjectAction("Clear", "Clear", GplApplication.GetApplicationImage("Delete"), AddressOf OnClear))
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents fields unhooks every Handles-clause handler for the tree and the
    ''' resource manager. The cancellation handlers are removed explicitly with the same delegates
    ''' they were added with.
    ''' </summary>
    Public Overrides Sub Dispose()
        'free resources
        Me.m_Tree = Nothing
        Me.m_ResourceManager = Nothing
        Me.m_DisplayableNodeContainerObjects.Clear()
        If Not (Me.TreeManager Is Nothing) Then
            RemoveHandler TreeManager.ChangesCancellationStarted, AddressOf OnTreeManagerChangesCancellationStarted
            RemoveHandler TreeManager.ChangesCancellationFinished, AddressOf OnTreeManagerChangesCancellationFinished
        End If
        'call the base class dispose
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Select Case True runs the first branch whose type test holds. Any other node type returns
    ''' Nothing, and AddNodeToDisplayableObjects then skips that node and its whole subtree.
    ''' </summary>
    Private Function CreateDisplayableTreeNode(node As ILogicalTreeNode, parent As DisplayableObject) As DisplayableObject
        Select Case True
            Case TypeOf node Is LogicalTreeFolder
                Return Me.CreateDisplayableTreeFolder(DirectCast(node, LogicalTreeFolder), parent)
            Case TypeOf node Is LogicalTreeObject
                Return Me.CreateDisplayableTreeObject(DirectCast(node, LogicalTreeObject), parent)
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function CreateDisplayableTreeFolder(node As LogicalTreeFolder, parent As DisplayableObject) As DisplayableObject
        Return New IPDisplayableLogicalTreeFolder(parent, Me.TreeResource, node)
    End Function

    ''' <summary>
    ''' Only resource objects are shown. Their resource is looked up through the binding helper, and
    ''' may be Nothing when the reference cannot be resolved.
    ''' </summary>
    Private Function CreateDisplayableTreeObject(node As LogicalTreeObject, parent As DisplayableObject) As DisplayableObject
        If TypeOf node Is LogicalTreeObjectResource Then
            Dim nodeResource As AdvancedConfigurableResource = Me.TreeResource.ResourceBindingHelper.FindResourceReferredByNode(node)
            Return Me.CreateDisplayableTreeObjectResource(node, nodeResource, parent)
        Else
            'NOTE: This is an error case
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A node whose resource cannot be found stays visible as an "unknown" placeholder rather than
    ''' disappearing, so it can later be swapped for a resolved object in place.
    ''' </summary>
    Private Function CreateDisplayableTreeObjectResource(node As LogicalTreeObjectResource, nodeResource As AdvancedConfigurableResource, parent As DisplayableObject) As DisplayableObject
        If Not (nodeResource Is Nothing) Then
            Return New IPDisplayableLogicalTreeObjectResource(parent, Me.TreeResource, node, nodeResource)
        Else
            Return New IPDisplayableLogicalTreeObjectResourceUnknown(parent, Me.TreeResource, node)
        End If
    End Function

    ''' <summary>
    ''' Each node that currently has a displayable first has its descendants' displayables and
    ''' dictionary entries dropped. The node itself is then rebuilt against the given resource, or
    ''' as unknown when the resource is Nothing. The new object is written into the old one's slot,
    ''' so the position is kept: a parent list [A, B, C] with B replaced becomes [A, B', C]. Nodes
    ''' without a displayable are left alone.
    ''' </summary>
    Private Sub UpdateDisplayableTreeResourceObjects(resourceObjectNodes As List(Of LogicalTreeObjectResource), resource As AdvancedConfigurableResource)
        For Each node In resourceObjectNodes
            Dim nodeDisplayableObject As IDisplayableObject = Nothing
            Me.m_DisplayableNodeContainerObjects.TryGetValue(node, nodeDisplayableObject)
            If Not (nodeDisplayableObject Is Nothing) Then
                Me.RemoveNodesFromDisplayableObjects(node)
                Dim displayableNode As DisplayableObject = Me.CreateDisplayableTreeObjectResource(node, resource, nodeDisplayableObject.Parent)
                Dim index As Integer = nodeDisplayableObject.Parent.DisplayableObjects.IndexOf(nodeDisplayableObject)
                nodeDisplayableObject.Parent.DisplayableObjects.Item(index) = displayableNode
                Me.m_DisplayableNodeContainerObjects.Item(node) = displayableNode
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks only the direct children; depth comes from AddNodeToDisplayableObjects calling back
    ''' here for each created object. For folder F holding resource R, F is created under the given
    ''' parent first, then R under F.
    ''' </summary>
    Private Sub AddNodesToDisplayableObjects(container As ITreeNodeContainer(Of ILogicalTreeNode), parent As DisplayableObject)
        For Each node In container.ChildNodes
            Me.AddNodeToDisplayableObjects(node, parent)
        Next
    End Sub

    ''' <summary>
    ''' Item assignment overwrites an existing entry instead of throwing on a duplicate key as Add
    ''' would. The node is registered before its children are built, so the recursion sees a
    ''' complete parent chain.
    ''' </summary>
    Private Sub AddNodeToDisplayableObjects(node As ILogicalTreeNode, parent As DisplayableObject)
        Dim displayableObject As DisplayableObject = Me.CreateDisplayableTreeNode(node, parent)
        If Not (displayableObject Is Nothing) Then
            'register node with displayable parent
            Me.m_DisplayableNodeContainerObjects.Item(node) = displayableObject
            parent.DisplayableObjects.Add(displayableObject)
            Me.AddNodesToDisplayableObjects(node, displayableObject)
        End If
    End Sub

    Private Sub RemoveNodesFromDisplayableObjects(container As ITreeNodeContainer(Of ILogicalTreeNode))
        For Each node In container.ChildNodes
            Me.RemoveNodeFromDisplayableObjects(node)
        Next
    End Sub

    ''' <summary>
    ''' Removes the node's displayable from its parent's list, then recurses into its children, then
    ''' drops its dictionary entry. Children are visited even when the node itself had no
    ''' displayable; Dictionary.Remove on a missing key just returns False.
    ''' </summary>
    Private Sub RemoveNodeFromDisplayableObjects(node As ILogicalTreeNode)
        Dim nodeObject As DisplayableObject = Nothing
        Me.m_DisplayableNodeContainerObjects.TryGetValue(node, nodeObject)
        'NOTE: Only TreeFolder and TreeObjec (Resource Object) nodes are registered as DisplayableObject instances
        If Not (nodeObject Is Nothing) Then
            nodeObject.Parent.DisplayableObjects.Remove(nodeObject)
        End If
        Me.RemoveNodesFromDisplayableObjects(node)
        Me.m_DisplayableNodeContainerObjects.Remove(node)
    End Sub

    Private Sub OnClear(action As DisplayableObjectAction, obj As IDisplayableObject)
        ' An empty tree does nothing, without showing the confirmation prompt.
        If Me.m_Tree.ChildNodes.Count <> 0 Then
            If MessageBox.Show("Do you really want to remove all the nodes from the tree?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                Try
                    Me.TreeResource.ClearTree()
                Finally
                    ' Ends the batch only if one is still open, since handlers reacting to
                    ' ClearTree may already have closed it.
                    If Me.TreeManager.InBatchUpdate Then
                        Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
                    End If
                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' The online check comes before the batch is started. The early Exit Sub still runs Finally,
    ''' which restores the cursor and, thanks to the InBatchUpdate guard, does not finish a batch
    ''' that never began.
    ''' </summary>
    Private Sub OnImportFromDevice(action As DisplayableObjectAction, obj As IDisplayableObject)
        Try
            Cursor.Current = Cursors.WaitCursor
            If Not Me.TreeResource.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("The device must be reachable for this operation to be performed.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If Me.Tree.ChildNodes.Count <> 0 Then
                If MessageBox.Show("Do you really want to reload the entry tree from the current device?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
            End If
            Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
            Me.TreeResource.ReadDataTreeFromDevice()
        Catch ex As Exception
            ' The device state is checked again after a failure, to tell a lost connection apart
            ' from a bad device file.
            If Not Me.TreeResource.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("The tree cannot be imported. The device can no longer be reached.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Else
                MessageBox.Show("The tree cannot be imported. The device file may be missing or corrupted.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
        Finally
            If Me.TreeManager.InBatchUpdate Then
                Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The file is read before the batch starts, so a read failure never leaves a batch open. Any
    ''' exception, whether from reading or from parsing, shows the same invalid-file message, and
    ''' Finally restores the cursor in every case.
    ''' </summary>
    Private Sub OnImportFromFile(action As DisplayableObjectAction, obj As IDisplayableObject)
        Try
            Dim dlg As New OpenFileDialog
            dlg.Filter = "Device Logical Tree (*.json)|*.json"
            dlg.CheckFileExists = True
            dlg.CheckPathExists = True
            If dlg.ShowDialog(Form.ActiveForm) <> DialogResult.OK Then Exit Sub
            Cursor.Current = Cursors.WaitCursor
            'read the file content
            Dim fileContent As String
            Using reader As New StreamReader(dlg.FileName)
                fileContent = reader.ReadToEnd()
            End Using
            'notify start change
            Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
            'load tree from json
            Me.TreeResource.LoadTreeFromJson(fileContent)
        Catch ex As Exception
            'handle exception
            MessageBox.Show("The tree cannot be imported. The specified file may be invalid or corrupted.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            'notify end change (populate new logical tree entries in treeview)
            If Me.TreeManager.InBatchUpdate Then
                Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub OnExportToFile(action As DisplayableObjectAction, obj As IDisplayableObject)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Device Logical Tree (*.json)|*.json"
        dlg.CheckPathExists = True
        dlg.AddExtension = True
        dlg.ValidateNames = True
        ' With AddExtension set, the default name is saved as dynamicTree.json unless the user
        ' changes it.
        dlg.FileName = "dynamicTree"
        If dlg.ShowDialog(Form.ActiveForm) = DialogResult.OK Then
            'applies any ordering by DisplayableObject instances on all tree nodes before saving logical tree
            Me.ApplyTreeNodesVisualOrder()
            'save tree
            Dim json As String = Me.Tree.ToJson()
            'write json to file
            Using writer As New StreamWriter(dlg.FileName)
                writer.Write(json)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Pasted nodes go under the root. Each Add raises NodeAdded, which builds their displayables
    ''' under Me because the root is registered in the dictionary.
    ''' </summary>
    Private Sub OnPaste(action As DisplayableObjectAction, obj As IDisplayableObject)
        If LogicalTreeNodeClipboardHelper.InClipboard Then
            Dim placeholder As LogicalTreeNodeCopyPlaceHolder = LogicalTreeNodeClipboardHelper.FromClipboard
            If Not placeholder Is Nothing Then
                Try
                    Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                    'add pasted nodes to the tree
                    For Each subNode As ILogicalTreeNode In placeholder.Nodes
                        Me.Tree.ChildNodes.Add(subNode)
                    Next
                Finally
                    If Me.TreeManager.InBatchUpdate Then
                        Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' When raised off the UI thread, the handler queues itself asynchronously through BeginInvoke.
    ''' On the UI thread InvokeRequired is false, so the tree's batch start is forwarded as the tree
    ''' manager's notification.
    ''' </summary>
    Private Sub OnLogicalTreeBatchUpdateStarted(sender As Object, e As EventArgs) Handles m_Tree.BatchUpdateStarted
        'ensure update notification is dispatched in the ui thread.
        If Me.TreeManager.SynchronizationObject IsNot Nothing AndAlso Me.TreeManager.SynchronizationObject.InvokeRequired Then
            Me.TreeManager.SynchronizationObject.BeginInvoke(
        Sub(sender2 As Object, e2 As Object) OnLogicalTreeBatchUpdateStarted(sender2, DirectCast(e2, EventArgs)), sender, e)
        Else
            'raise the batch update event as the current object
            Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling as the batch start handler, forwarding the tree's batch end to the tree
    ''' manager.
    ''' </summary>
    Private Sub OnLogicalTreeBatchUpdateFinished(sender As Object, e As EventArgs) Handles m_Tree.BatchUpdateFinished
        'ensure update notification is dispatched in the ui thread.
        If Me.TreeManager.SynchronizationObject IsNot Nothing AndAlso Me.TreeManager.SynchronizationObject.InvokeRequired Then
            Me.TreeManager.SynchronizationObject.BeginInvoke(
        Sub(sender2 As Object, e2 As Object) OnLogicalTreeBatchUpdateFinished(sender2, DirectCast(e2, EventArgs)), sender, e)
        Else
            'raise the batch update event as the current object
            Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' A node gets a displayable only if its container is registered. Nodes added under a container
    ''' that was never displayed are ignored, together with their subtrees.
    ''' </summary>
    Private Sub OnLogicalTreeNodeAdded(sender As Object, e As TreeNodeEventArgs(Of ILogicalTreeNode)) Handles m_Tree.NodeAdded
        'ensure update notification is dispatched in the ui thread.
        If Me.TreeManager.SynchronizationObject IsNot Nothing AndAlso Me.TreeManager.SynchronizationObject.InvokeRequired Then
            Me.TreeManager.SynchronizationObject.BeginInvoke(
        Sub(sender2 As Object, e2 As Object) OnLogicalTreeNodeAdded(sender2, DirectCast(e2, TreeNodeEventArgs(Of ILogicalTreeNode))), sender, e)
        Else
            If Me.m_DisplayableNodeContainerObjects.ContainsKey(e.Container) Then
                Dim displayableParent As IDisplayableObject = Me.m_DisplayableNodeContainerObjects(e.Container)
                Me.AddNodeToDisplayableObjects(e.Node, displayableParent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Not marshalled, because e.Cancel must be set before the handler returns. All four conditions
    ''' must hold: a cancellation is running, the node is a resource object, its reference was not
    ''' already missing at InitChanges, and its resource cannot be found now. The container is
    ''' recorded so that ChangesCancellationFinished can remove folders left empty by refused
    ''' children.
    ''' </summary>
    Private Sub OnLogicalTreeNodeAdding(sender As Object, e As AddingTreeNodeEventArgs(Of ILogicalTreeNode)) Handles m_Tree.NodeAdding
        If Me.m_TreeNodeOnCanceling AndAlso TypeOf e.Node Is LogicalTreeObjectResource AndAlso Not Me.m_InitialMissingRef.Contains(e.Node) AndAlso Me.TreeResource.ResourceBindingHelper.FindResourceReferredByNode(e.Node) Is Nothing Then
            e.Cancel = True 'Avoid adding children that have a missing resource reference during undo. When the reference is re-established the node will added.
            Dim cancelTreeNodeContainer As ILogicalTreeNode = TryCast(e.Container, ILogicalTreeNode)
            If Not (cancelTreeNodeContainer Is Nothing) AndAlso Not Me.m_CanceledLogicTreeNodeContainers.Contains(cancelTreeNodeContainer) Then 'register container (only for diagnostic purpose)
                Me.m_CanceledLogicTreeNodeContainers.Add(cancelTreeNodeContainer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removal takes out the node's whole displayable subtree and its dictionary entries.
    ''' </summary>
    Private Sub OnLogicalTreeNodeRemoved(sender As Object, e As TreeNodeEventArgs(Of ILogicalTreeNode)) Handles m_Tree.NodeRemoved
        'ensure update notification is dispatched in the ui thread.
        If Me.TreeManager.SynchronizationObject IsNot Nothing AndAlso Me.TreeManager.SynchronizationObject.InvokeRequired Then
            Me.TreeManager.SynchronizationObject.BeginInvoke(
        Sub(sender2 As Object, e2 As Object) OnLogicalTreeNodeRemoved(sender2, DirectCast(e2, TreeNodeEventArgs(Of ILogicalTreeNode))), sender, e)
        Else
            Me.RemoveNodeFromDisplayableObjects(e.Node)
        End If
    End Sub

    ''' <summary>
    ''' Only additions to the resource collection of an AdvancedConfigurableResource matter. Every
    ''' resource node referring to it is rebuilt, which turns its "unknown" placeholder into a
    ''' resolved object.
    ''' </summary>
    Private Sub OnResourceAdded(sender As Object, e As ResourceEventArgs) Handles m_ResourceManager.ResourceAdded
        If e.Context = ResourceEventContext.ResourceCollection AndAlso TypeOf e.Resource Is AdvancedConfigurableResource Then
            Dim updateReferences As List(Of LogicalTreeObjectResource) = Linq.Enumerable.ToList(Linq.Enumerable.OfType(Of LogicalTreeObjectResource)(TreeResource.ResourceBindingHelper.FindNodesReferredByResource(e.Resource, Me.Tree)))
            Me.UpdateDisplayableTreeResourceObjects(updateReferences, e.Resource)
        End If
    End Sub

    ''' <summary>
    ''' Each resource node referring to the removed resource is rebuilt with Nothing, which turns it
    ''' into an "unknown" placeholder instead of deleting it.
    ''' </summary>
    Private Sub OnResourceRemoved(sender As Object, e As ResourceEventArgs) Handles m_ResourceManager.ResourceRemoved
        If e.Context = ResourceEventContext.ResourceCollection AndAlso TypeOf e.Resource Is AdvancedConfigurableResource Then
            Dim updateReferences As List(Of LogicalTreeObjectResource) = Linq.Enumerable.ToList(Linq.Enumerable.OfType(Of LogicalTreeObjectResource)(TreeResource.ResourceBindingHelper.FindNodesReferredByResource(e.Resource, Me.Tree)))
            Me.UpdateDisplayableTreeResourceObjects(updateReferences, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Starts each cancellation with an empty set of refused containers, switches node sync off,
    ''' and raises the flag checked by OnLogicalTreeNodeAdding.
    ''' </summary>
    Private Sub OnTreeManagerChangesCancellationStarted(sender As Object, e As EventArgs)
        Me.m_CanceledLogicTreeNodeContainers.Clear()
        Me.TreeResource.NodeSyncEnabled = False
        Me.m_TreeNodeOnCanceling = True
    End Sub

    ''' <summary>
    ''' Tags are refreshed and empty folders pruned while node sync is still off. Only then are sync
    ''' and normal node adding restored.
    ''' </summary>
    Private Sub OnTreeManagerChangesCancellationFinished(sender As Object, e As EventArgs)
        'Forcing Tag update: Fix issue related to undo/redo when tree nodes/resources are rearranged
        Me.TreeResource.RefreshResourceLogicalTreeTags()
        Me.TreeResource.RemoveEmptyLogicalTreeFolders(Me.m_CanceledLogicTreeNodeContainers)
        Me.TreeResource.NodeSyncEnabled = True
        Me.m_TreeNodeOnCanceling = False
    End Sub

    ''' <summary>
    ''' Snapshots which nodes already lack a resource at the start of the edit session. During a
    ''' later undo those nodes are still re-added, because their missing reference is not a result
    ''' of the undone changes.
    ''' </summary>
    Public Overloads Overrides Sub InitChanges(recursive As Boolean)
        MyBase.InitChanges(recursive)
        'Register initially missing reference (avoid object addition during undo)
        Me.m_InitialMissingRef.Clear()
        For Each nodeWithMissingResource As ILogicalTreeNode In TreeResource.ResourceBindingHelper.FindNodesWithMissingResourceReferences(TreeNodeContainer)
            Me.m_InitialMissingRef.Add(nodeWithMissingResource)
        Next
        'Save resource
        Me.SaveResourceChanges()
    End Sub

    ''' <summary>
    ''' A batch is opened only when none is in progress, and only that opened batch is closed.
    ''' Inside an outer batch, for example, no notifications are raised here, so the outer batch is
    ''' not ended early.
    ''' </summary>
    Public Overloads Overrides Sub CancelChanges(recursive As Boolean)
        MyBase.CancelChanges(recursive)
        'cancel resource changes
        If Me.TreeResource.HasChanged Then
            Dim requireBatchUpdateStarted As Boolean = Not Me.TreeManager.InBatchUpdate
            Try
                If requireBatchUpdateStarted Then Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                Me.TreeResource.Cancel()
            Finally
                If requireBatchUpdateStarted AndAlso Me.TreeManager.InBatchUpdate Then Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The base save runs first, then the visual order is written into the tree, and then the
    ''' resource is persisted.
    ''' </summary>
    Public Overloads Overrides Sub SaveChanges(recursive As Boolean)
        MyBase.SaveChanges(recursive)
        'applies any ordering by DisplayableObject instances on all tree nodes before saving logical tree
        Me.ApplyTreeNodesVisualOrder()
        'save changes
        Me.SaveResourceChanges()
    End Sub

    ''' <summary>
    ''' Does nothing unless the resource changed. Otherwise it flags the project as changed, saves
    ''' the resource, and starts pushing the configuration to the device.
    ''' </summary>
    Private Sub SaveResourceChanges()
        If Me.TreeResource.HasChanged Then
            DirectCast(Me.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.NotifyProjectChanged()
            Me.TreeResource.Save()
            Me.TreeResource.ConfigureDeviceAsync(Me.TreeResource.DevicePlatform)
        End If
    End Sub

    Private Sub ApplyTreeNodesVisualOrder()
        'applies any ordering by DisplayableObject instances on all tree nodes before saving logical tree
        Dim nodes As New List(Of ITreeNode(Of ILogicalTreeNode))(Me.Tree.FlattenNodes())
        For Each node As ILogicalTreeNode In nodes
            ' Nodes with zero or one child need no sorting.
            If node.ChildNodes.Count > 1 Then
                node.ChildNodes.Sort(
            Function(node1 As ILogicalTreeNode, node2 As ILogicalTreeNode)
                Dim displayableObject1 As IDisplayableObject = Nothing
                Me.m_DisplayableNodeContainerObjects.TryGetValue(node1, displayableObject1)
                Dim displayableObject2 As IDisplayableObject = Nothing
                Me.m_DisplayableNodeContainerObjects.TryGetValue(node2, displayableObject2)
                ' A pair is ordered by its displayables only when both nodes are displayed; if
                ' either lacks one, the pair compares equal (0).
                If Not (displayableObject1 Is Nothing) AndAlso Not (displayableObject2 Is Nothing) Then
                    Return CompareDisplayableTreeNodeObjects(displayableObject1, displayableObject2)
                Else
                    Return 0
                End If
            End Function)
            End If
        Next
    End Sub

End Class
