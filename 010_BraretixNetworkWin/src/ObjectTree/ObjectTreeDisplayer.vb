Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls
Imports Braretix.Win.Forms
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.Runtime

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars

Namespace ObjectTree
Public Class ObjectTreeDisplayer

#Region "-- Member variables --"

    Private Const MaximumElementsInHistory As Integer = 30
    Private m_TreeManager As DisplayableObjectTreeManager
    Private m_CurrentMultipleSelection As MultipleDisplayableObject
    Private m_ObjectNodes As New Dictionary(Of IDisplayableObject, UltraTreeNode)
    Private m_ObjectsInError As New Dictionary(Of IDisplayableObject, Control)
    Private m_InBatchOperation As Boolean
    Private m_SplitterXPositionBeforeMove As Integer
    Private m_CurrentSplitterXPosition As Integer
    Private m_StandardActions As New Dictionary(Of String, Action)
    Private m_NavigationHistory As New List(Of List(Of IDisplayableObject))
    Private m_CurrentNavigationHistoryIndex As Integer = -1
    Private m_AllowNavigationHistoryModification As Boolean = True
    Private m_ModifyingNodeText As Boolean
    Private m_TreeSortComparerSet As Boolean
    Private m_IsClosed As Boolean = True

#End Region

#Region "-- Constructor --"

    ''' <summary>
    ''' Initializes the form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Add standard actions.
        m_StandardActions.Add("GoBack", AddressOf GoToPreviousView)
        m_StandardActions.Add("GoForward", AddressOf GoToNextView)
        m_StandardActions.Add("ShowHideTree", AddressOf ShowHideTree)
        m_StandardActions.Add("CollapseAll", AddressOf CollapseAll)
        m_StandardActions.Add("ExpandAll", AddressOf ExpandAll)
        m_StandardActions.Add("Search", AddressOf ShowHideSearch)
        m_StandardActions.Add("ShowHideDetails", AddressOf ShowHideDetails)

        ' The details panel is shown or hidden like the tree, from a checked tool of the main toolbar.
        Dim showHideDetailsTool As New StateButtonTool("ShowHideDetails", "")
        showHideDetailsTool.SharedProps.Caption = "Show/Hide Details"
        utmMain.Tools.Add(showHideDetailsTool)
        utmMain.Toolbars("Main").Tools.AddTool("ShowHideDetails")
        showHideDetailsTool.Checked = True

        ' Update which toolbuttons are enabled or disabled.
        utmMain.Tools("GoBack").SharedProps.Enabled = False
        utmMain.Tools("GoForward").SharedProps.Enabled = False

        CustomizablePropertyManager.InvokeMethod("Window", Me)

        ' Derived displayers set the initial state of the standard tools.
        InitializeStandardActions()

    End Sub

    ''' <summary>
    ''' Sets the initial state of the standard tools; the base keeps the designer's state.
    ''' </summary>
    Protected Overridable Sub InitializeStandardActions()
    End Sub

#End Region

#Region "-- Form overrides --"

    Protected Overridable Sub ObjectTreeDisplayer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    ''' <summary>
    ''' Derived displayers may cancel the closing.
    ''' </summary>
    Protected Overridable Sub ObjectTreeDisplayer_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
    End Sub

    Protected Overridable Sub ObjectTreeDisplayer_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Set first, so the selection changes made while closing do not rebuild the right panel.
        m_IsClosed = True

        ' Cancel current multiple display object.
        If m_CurrentMultipleSelection IsNot Nothing Then
            m_CurrentMultipleSelection.EndSelection()
            m_CurrentMultipleSelection = Nothing
        End If

        ' Dispose of all right side controls.
        For i As Integer = pnlRightSide.Controls.Count - 1 To 0 Step -1
            ' Loops backwards because disposing a control removes it from the collection.
            pnlRightSide.Controls(i).Dispose()
        Next

        ' Cancel all changes in the tree manager.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
            ' Any result other than OK, including closing with the window button, throws away all
            ' changes.
            Me.TreeManager.CancelChanges(True)
        End If

        ' Dispose of all controls in error.
        Dim objectNode As UltraTreeNode
        For Each de As KeyValuePair(Of IDisplayableObject, Control) In m_ObjectsInError
            If de.Value IsNot Nothing AndAlso Not de.Value.IsDisposed Then
                ' Disposes the error controls that DisplayObjects detached from the panel; nothing
                ' else owns them.
                de.Value.Dispose()
            End If

            objectNode = GetNodeFromObject(de.Key)

            If objectNode IsNot Nothing AndAlso objectNode.RightImages.Count > 0 Then
                ' RefreshNode always puts the error icon at index 0 of RightImages.
                objectNode.RightImages.RemoveAt(0)
            End If
        Next

        ' Clear up the filter.
        txtFilter.Clear()

        ' Clear the errors.
        m_ObjectsInError.Clear()

    End Sub

    Private Sub ObjectTreeDisplayer_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ' Nothing to release if no manager was ever assigned.
        If Me.TreeManager Is Nothing Then
            Return
        End If

        ' Cancel current multiple display object.
        If m_CurrentMultipleSelection IsNot Nothing Then
            m_CurrentMultipleSelection.EndSelection()
        End If

        ' Dispose of the tree manager.  It will be responsible for disposing of its children.
        Me.TreeManager.Dispose()

        ' Dispose of the icon if it's a created one.
        If Me.TreeManager.Image IsNot Nothing Then
            ' The icon is only created from TreeManager.Image in LoadTree, so the designer icon is
            ' never disposed here.
            Me.Icon.Dispose()
        End If

        ' Clear the object nodes.
        m_ObjectNodes.Clear()

        ' Reset the tree manager.
        AssignTreeManager(Nothing)

    End Sub

    Protected Overridable Sub ObjectTreeDisplayer_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Initiate display.
        m_IsClosed = False

        ' LoadTree skips sorting when the form is not yet visible, so the comparers are set here
        ' on first show.
        Me.SetTreeNodesSortComparers()
        Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)

        utvObjects.SelectedNodes.Clear()

        Dim nodeToBringIntoView As UltraTreeNode = Nothing
        Dim objectNode, ancestorNode As UltraTreeNode
        For Each obj As IDisplayableObject In Me.TreeManager.SelectedObjects
            objectNode = GetNodeFromObject(obj)

            If objectNode Is Nothing Then 'm_ObjectNodes does not contain key.
                Continue For
            End If

            ' Expand all ancestor nodes.
            ancestorNode = objectNode.Parent
            While ancestorNode IsNot Nothing
                ' Expands every ancestor so the selected node can actually be shown.
                ancestorNode.Expanded = True
                ancestorNode = ancestorNode.Parent
            End While

            objectNode.Selected = True
            nodeToBringIntoView = objectNode
        Next
        If nodeToBringIntoView IsNot Nothing Then nodeToBringIntoView.BringIntoView()

        If Me.utvObjects.SelectedNodes.Count > 0 Then
            Me.utvObjects.ActiveNode = Me.utvObjects.SelectedNodes(0)
        End If
        ' The right panel is filled once here, after all nodes are selected, not once per node.
        Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
        Me.TreeManager.InitChanges(True)

        Me.utvObjects.Focus()

    End Sub

#End Region

#Region "-- Properties --"

    ''' <summary>
    ''' Gets or sets the tree manager to display.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property TreeManager() As DisplayableObjectTreeManager
        Get
            Return m_TreeManager
        End Get
        Set(ByVal value As DisplayableObjectTreeManager)
            AssignTreeManager(value)
            LoadTree()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a collection of selected displayable objects.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedObjects() As List(Of IDisplayableObject)
        Get
            Dim objects As New List(Of IDisplayableObject)
            For Each treeNode As UltraTreeNode In utvObjects.SelectedNodes
                objects.Add(DirectCast(treeNode.Tag, IDisplayableObject))
            Next
            Return objects
        End Get
        Set(ByVal value As List(Of IDisplayableObject))

            ' Disable layout.
            LayoutLogic.SuspendLayout(Me.SplitContainer1)
            utvObjects.BeginUpdate()
            ' Add all nodes.
            Dim nodeCollectionToAdd As New List(Of UltraTreeNode)
            Dim node As UltraTreeNode
            For Each obj As IDisplayableObject In value
                node = Me.GetNodeFromObject(obj)
                ' Objects without a node are skipped.
                If node IsNot Nothing Then
                    nodeCollectionToAdd.Add(node)
                End If
            Next
            utvObjects.SelectedNodes.AddRange(nodeCollectionToAdd, True)

            ' Make sure all nodes are in view.
            For Each selectedNode As UltraTreeNode In utvObjects.SelectedNodes
                selectedNode.BringIntoView()
            Next
            utvObjects.EndUpdate()
            If nodeCollectionToAdd.Count > 0 Then
                utvObjects.ActiveNode = nodeCollectionToAdd(0)
                nodeCollectionToAdd(0).BringIntoView()
            End If

            ' Reenable layout.
            LayoutLogic.ResumeLayout(Me.SplitContainer1)
        End Set
    End Property

    ''' <summary>
    ''' Returns the currently displayed control, if any.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CurrentDisplayControl() As Control
        Get
            ' DisplayObjects keeps at most one control in the panel, so index 0 is the current
            ' one.
            If pnlRightSide.Controls.Count > 0 Then
                Return pnlRightSide.Controls(0)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the standard actions, by the key of the tool that runs them.
    ''' </summary>
    Protected ReadOnly Property StandardActions() As Dictionary(Of String, Action)
        Get
            Return m_StandardActions
        End Get
    End Property

    ''' <summary>
    ''' Returns the panel holding the OK and Cancel buttons.
    ''' </summary>
    Protected ReadOnly Property BottomPanel() As Panel
        Get
            Return Me.Panel1
        End Get
    End Property

    ''' <summary>
    ''' Returns the toolbars manager holding the standard tools.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Protected ReadOnly Property Toolbars() As UltraToolbarsManager
        Get
            Return Me.utmMain
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="HelpProvider"/> used for this instance.
    ''' </summary>
    ''' <remarks>Use this help provider to specify the help for each of the objects as they will be displayed.</remarks>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HelpProvider() As Braretix.Win.Forms.HelpProvider
        Get
            Return Me.HelpProvider1
        End Get
    End Property

#End Region

#Region "-- Tree manager --"

    ''' <summary>
    ''' Assigns the given tree manager to the display.
    ''' </summary>
    ''' <param name="manager">The <see cref="DisplayableObjectTreeManager"/> to assign.</param>
    Protected Overridable Sub AssignTreeManager(ByVal manager As DisplayableObjectTreeManager)

        'Remove handlers from current manager.
        If m_TreeManager IsNot Nothing Then
            ' Handlers are removed from the old manager before switching, so it can no longer
            ' change this tree.
            RemoveHandler Me.TreeManager.ObjectAdded, AddressOf OnDisplayedObjectAdded
            RemoveHandler Me.TreeManager.ObjectRemoved, AddressOf OnDisplayedObjectRemoved
            RemoveHandler Me.TreeManager.ObjectChanged, AddressOf OnDisplayedObjectChanged
            RemoveHandler Me.TreeManager.RenameRequested, AddressOf OnDisplayedObjectRequestedRename
            RemoveHandler Me.TreeManager.SelectionRequested, AddressOf OnTreeManagerSelectionRequested
            RemoveHandler Me.TreeManager.BatchUpdateStarted, AddressOf OnTreeManagerBatchUpdateStarted
            RemoveHandler Me.TreeManager.BatchUpdateFinished, AddressOf OnTreeManagerBatchUpdateFinished
            RemoveHandler Me.TreeManager.RefreshTreeRequested, AddressOf OnTreeManagerRefreshTreeRequested
            RemoveHandler Me.TreeManager.RefreshSortRequested, AddressOf OnTreeManagerRefreshSortRequested
            RemoveHandler Me.TreeManager.ExpansionRequested, AddressOf OnTreeManagerExpansionRequested
            RemoveHandler Me.TreeManager.ValidateRequested, AddressOf OnTreeManagerValidateRequested
            Me.TreeManager.SynchronizationObject = Nothing
        End If

        m_TreeManager = manager

        ' Clear the object nodes.
        m_ObjectNodes.Clear()
        ' Nodes, errors and history all belong to the old tree and would be stale.
        m_ObjectsInError.Clear()
        m_NavigationHistory.Clear()

        m_CurrentMultipleSelection = Nothing

        ' Add handlers to new manager
        If m_TreeManager IsNot Nothing Then
            AddHandler Me.TreeManager.ObjectAdded, AddressOf OnDisplayedObjectAdded
            AddHandler Me.TreeManager.ObjectRemoved, AddressOf OnDisplayedObjectRemoved
            AddHandler Me.TreeManager.ObjectChanged, AddressOf OnDisplayedObjectChanged
            AddHandler Me.TreeManager.RenameRequested, AddressOf OnDisplayedObjectRequestedRename
            AddHandler Me.TreeManager.SelectionRequested, AddressOf OnTreeManagerSelectionRequested
            AddHandler Me.TreeManager.BatchUpdateStarted, AddressOf OnTreeManagerBatchUpdateStarted
            AddHandler Me.TreeManager.BatchUpdateFinished, AddressOf OnTreeManagerBatchUpdateFinished
            AddHandler Me.TreeManager.RefreshTreeRequested, AddressOf OnTreeManagerRefreshTreeRequested
            AddHandler Me.TreeManager.RefreshSortRequested, AddressOf OnTreeManagerRefreshSortRequested
            AddHandler Me.TreeManager.ExpansionRequested, AddressOf OnTreeManagerExpansionRequested
            AddHandler Me.TreeManager.ValidateRequested, AddressOf OnTreeManagerValidateRequested
            Me.TreeManager.SynchronizationObject = Me
        End If

        OnTreeManagerChanged()

    End Sub

    ''' <summary>
    ''' Called once a new tree manager (or none) is assigned.
    ''' </summary>
    Protected Overridable Sub OnTreeManagerChanged()
    End Sub


    Private Sub ClearTree()

        'Reset TreeSortComparer flag.
        m_TreeSortComparerSet = False

        ' Clear out the tree.
        utvObjects.Nodes.Clear()
        ' ClearTree resets the comparer flag, so the next load or show sets comparers again on the
        ' new nodes.
        utvObjects.TopNode = Nothing

    End Sub

    Private Sub LoadTree()

        If Me.TreeManager Is Nothing Then
            Return
        End If
        Me.Text = Me.TreeManager.DisplayName

        ' Clear the current tree.
        Me.ClearTree()

        ' Setup the tree.
        utvObjects.Override.SelectionType = IIf(Me.TreeManager.AllowMultipleSelection, SelectType.Extended, SelectType.SingleAutoDrag)
        ' Full-row selection goes with multiple selection; single selection allows drag.
        utvObjects.SelectionBehavior = IIf(Me.TreeManager.AllowMultipleSelection, SelectionBehavior.FullRow, SelectionBehavior.Default)

        ' Add the icon.
        If Me.TreeManager.Image IsNot Nothing Then
            Me.ShowIcon = True
            ' This icon is disposed in the Disposed handler.
            Me.Icon = ImageTools.CreateIconFromImage(Me.TreeManager.Image, New Size(16, 16))
        Else
            Me.ShowIcon = False
        End If

        ' Add all objects
        For Each obj As IDisplayableObject In Me.TreeManager.DisplayableObjects
            AddObjectNode(obj, utvObjects.Nodes, False)
        Next

        If Me.Visible Then
            Me.SetTreeNodesSortComparers()
        End If

        ' Add all actions of the tree manager.
        Dim beginsGroup As Boolean = True
        For Each action As DisplayableObjectAction In Me.TreeManager.Actions
            ' The manager's own actions go on the toolbar; only the first one starts a group.
            AddActionTool(Me.TreeManager, Nothing, action, beginsGroup)
            beginsGroup = False
        Next

    End Sub

#End Region

#Region "-- Tree --"

    Private Sub AddObjectNode(ByVal obj As IDisplayableObject, ByVal parentNodeCollection As TreeNodesCollection)
        ' For nodes added after the tree is loaded, the parent's sort comparer is set at once.
        ' LoadTree passes False and sets all comparers together.
        AddObjectNode(obj, parentNodeCollection, True)
    End Sub
    Protected Overridable Function AddObjectNode(ByVal obj As IDisplayableObject, ByVal parentNodeCollection As TreeNodesCollection, ByVal setSort As Boolean) As UltraTreeNode

        ' Create the node.
        Dim node As New UltraTreeNode(String.Empty, obj.DisplayName)
        ' Every node's Tag is its object; SelectedObjects, RefreshNode and validation all cast it
        ' back.
        node.Tag = obj
        parentNodeCollection.Add(node)

        'Add sort for previous nodes if defined.
        If node.Parent IsNot Nothing AndAlso setSort = True Then
            Dim parentTopNode As UltraTreeNode = Nothing
            ' Remembers the top node before the comparer re-sorts the siblings, and puts it back
            ' if it changed, so the view does not jump.
            If node.Parent.Control IsNot Nothing AndAlso node.Parent.Control.TopNode IsNot Nothing AndAlso node.Parent.Control.TopNode.Control Is node.Parent.Control Then
                parentTopNode = node.Parent.Control.TopNode
            End If
            SetTreeNodeSortComparer(node.Parent)
            If parentTopNode IsNot Nothing AndAlso parentTopNode.Control.TopNode IsNot parentTopNode Then
                parentTopNode.Control.TopNode = parentTopNode
            End If
        End If

        ' Add the first image if any. If multiple images, let the RefreshNode figure it out.
        If obj.Image IsNot Nothing Then
            ' Only the first image goes on the left; RefreshNode builds the right-hand images.
            node.LeftImages.Add(obj.Image)
        End If
        Me.RefreshNode(node, False)

        ' Add it to our cache.
        m_ObjectNodes.Add(obj, node)

        ' Add all subnodes.
        For Each subObj As IDisplayableObject In obj.DisplayableObjects
            ' Every object in the subtree is cached. Adding an object already in m_ObjectNodes
            ' makes Dictionary.Add throw, so callers check GetNodeFromObject first.
            AddObjectNode(subObj, node.Nodes, setSort)
        Next

        Return node

    End Function

    Private Sub SetTreeNodesSortComparers()
        ' If already set, then exit.
        If m_TreeSortComparerSet Then
            Return
        End If

        Try
            Me.Cursor = Cursors.WaitCursor

            For Each n As UltraTreeNode In m_ObjectNodes.Values
                ' Only nodes with children need a comparer.
                If n.Nodes.Count > 0 Then
                    SetTreeNodeSortComparer(n)
                End If
            Next

            ' Set sort comparer flag.
            m_TreeSortComparerSet = True
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub SetTreeNodeSortComparer(ByVal node As UltraTreeNode)
        If node.Nodes.Override.SortComparer Is Nothing AndAlso TypeOf node.Tag Is IDisplayableObjectSortComparisonProvider Then
            ' Children are sorted by the parent object's Comparison, applied to the child objects.
            ' Only a parent that provides a comparison gets a comparer, and an existing comparer
            ' is never replaced.
            node.Nodes.Override.SortComparer = New ComparisonComparer(Of UltraTreeNode)(Function(node1 As UltraTreeNode, node2 As UltraTreeNode) DirectCast(node.Tag, IDisplayableObjectSortComparisonProvider).Comparison.Invoke(DirectCast(node1.Tag, IDisplayableObject), DirectCast(node2.Tag, IDisplayableObject)))
            node.Nodes.Override.Sort = SortType.Ascending
        End If
    End Sub
#End Region

#Region "-- Tree toolbar --"

    Private Sub utmMain_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown

        ' Check if the popup is indeed over a tree node.
        Dim nodeTreeOver As UltraTreeNode = utvObjects.GetNodeFromPoint(utvObjects.PointToClient(Form.MousePosition))
        ' No context menu over empty space or when the selected object has no valid actions.
        If nodeTreeOver Is Nothing Then
            e.Cancel = True

            ' It is over a tree node, but the tool collection is empty.
        ElseIf CType(e.Tool, PopupMenuTool).Tools.Count = 0 Then
            e.Cancel = True
        End If


    End Sub

    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick

        ' Check if it is a standard action.
        If m_StandardActions.ContainsKey(e.Tool.Key) Then
            ' Standard actions are matched by tool key, so the keys in m_StandardActions must be
            ' the same as the designer's tool keys.
            m_StandardActions(e.Tool.Key).Invoke()
            Return
        End If

        ' Get the displayable object action.
        Dim action As DisplayableObjectAction = TryCast(e.Tool.SharedProps.Tag, DisplayableObjectAction)
        If action Is Nothing Then
            Return
        End If

        ' Invoke the action.
        Try
            If Not (m_CurrentMultipleSelection Is Nothing) Then
                action.InvokeAction(m_CurrentMultipleSelection)
            ElseIf utvObjects.SelectedNodes.Count > 0 Then
                ' An action on a single object runs only when a node is selected.
                action.InvokeAction(DirectCast(utvObjects.SelectedNodes(0).Tag, IDisplayableObject))
            End If
        Finally
        End Try

    End Sub
#End Region

#Region "-- Context menu --"

    Private Sub utvObjects_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles utvObjects.DoubleClick

        ' The object under the mouse gets the tree manager's default action.
        Dim node As UltraTreeNode = utvObjects.GetNodeFromPoint(utvObjects.PointToClient(Control.MousePosition))
        If node IsNot Nothing AndAlso Me.TreeManager IsNot Nothing Then
            Me.TreeManager.NotifyDefaultActionInvoking(DirectCast(node.Tag, IDisplayableObject))
        End If

    End Sub

    Private Sub utvObjects_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utvObjects.MouseDown

        ' Only handle right mouse click.
        If e.Button <> MouseButtons.Right Then
            Return
        End If

        ' Get the node.
        Dim node As UltraTreeNode = utvObjects.GetNodeFromPoint(e.Location)

        ' Select the node if it is not already
        If (node IsNot Nothing) AndAlso (Not Me.utvObjects.SelectedNodes.Contains(node)) Then
            ' Right-clicking inside an existing multiple selection keeps it, so the context menu
            ' acts on all the selected objects.
            utvObjects.SelectedNodes.Clear()
            node.Selected = True
            utvObjects.ActiveNode = node
        End If

    End Sub

    Private Sub BuildContextMenuForObject(ByVal obj As IDisplayableObject, ByVal popupTool As PopupMenuTool)

        ' Remove any previous tools.
        For i As Integer = popupTool.Tools.Count - 1 To 0 Step -1
            ' Removes the previous object's action tools from the manager, going backwards because
            ' the collection shrinks.
            Me.utmMain.Tools.Remove(popupTool.Tools(i))
        Next

        ' If all is fine, add the actions.
        If (obj IsNot Nothing) Then
            Dim beginsGroup As Boolean = True
            For Each action As DisplayableObjectAction In obj.Actions
                AddActionTool(obj, popupTool, action, beginsGroup)
                beginsGroup = False
            Next
        End If

    End Sub
#End Region

#Region "-- Tools --"

    ''' <summary>
    ''' Adds the given action tool to the list of tools and to the given popup menu tool.
    ''' </summary>
    ''' <param name="forObject">The active object for the action tool. Used to determine if it is valid.</param>
    ''' <param name="popupTool">The popup menu tool where to add this action.</param>
    ''' <param name="action">The action to add.</param>
    Private Sub AddActionTool(ByVal forObject As Object, ByVal popupTool As PopupMenuTool, ByVal action As DisplayableObjectAction, _
                              ByVal beginAGroupInToolbar As Boolean)

        ' If this action is not valid for this object, don't add it.
        If Not action.IsActionValid(DirectCast(forObject, IDisplayableObject)) Then
            Return
        End If

        ' Create the tool.
        Dim actionKey As String = "Action#" & System.Guid.NewGuid().ToString()
        Dim tool As Object
        If Not action.HasSubActions Then
            tool = New ButtonTool(actionKey)
        Else
            tool = New PopupMenuTool(actionKey)
        End If

        ' Setup the tool.
        Dim newTool As ToolBase = DirectCast(tool, ToolBase)
        newTool.SharedProps.Caption = action.Text
        newTool.SharedProps.AppearancesSmall.Appearance.Image = action.Image
        newTool.SharedProps.Shortcut = action.Shortcut
        newTool.SharedProps.Tag = action

        ' Add it to the tree.
        utmMain.Tools.Add(newTool)
        If popupTool IsNot Nothing Then
            popupTool.Tools.AddTool(newTool.Key).InstanceProps.IsFirstInGroup = action.BeginGroup
        End If
        ' An action is always added to the Main toolbar as well. The first action of a set starts
        ' a group there, to set it apart from the standard buttons.
        utmMain.Toolbars("Main").Tools.AddTool(newTool.Key).InstanceProps.IsFirstInGroup = beginAGroupInToolbar Or action.BeginGroup

        ' If it has sub actions,
        If action.HasSubActions Then

            ' Add all child tools.
            For Each subAction As DisplayableObjectAction In action.SubActions
                AddActionTool(forObject, DirectCast(newTool, PopupMenuTool), subAction, False)
            Next

            ' If all children tools were invalid, remove this tool.
            If DirectCast(newTool, PopupMenuTool).Tools.Count = 0 Then
                ' A submenu whose sub-actions are all invalid for the object is removed, so an
                ' empty menu is never shown.
                If popupTool IsNot Nothing Then
                    popupTool.Tools.Remove(newTool)
                End If
                utmMain.Tools.Remove(newTool)
            End If
        End If

    End Sub
#End Region

#Region "-- Tree view --"

    Private Sub ShowHideTree()
        ' Toggle the tree panel.
        LayoutLogic.SuspendLayout(SplitContainer1)
        SplitContainer1.Panel1Collapsed = Not (SplitContainer1.Panel1Collapsed)
        LayoutLogic.ResumeLayout(SplitContainer1)
    End Sub

    Private Sub ShowHideDetails()
        ' The details panel follows the state of its tool.
        LayoutLogic.SuspendLayout(SplitContainer1)
        SplitContainer1.Panel2Collapsed = Not DirectCast(utmMain.Tools("ShowHideDetails"), StateButtonTool).Checked
        LayoutLogic.ResumeLayout(SplitContainer1)
    End Sub

    Private Sub ShowHideSearch()
        txtFilter.Visible = Not (txtFilter.Visible)
        ' Hiding the search box clears the filter, so no hidden filter keeps nodes hidden.
        If Not (txtFilter.Visible) Then
            txtFilter.Clear()
        End If
    End Sub

    Private Sub CollapseAll()
        ' Bug in Infragistics control, that does not commit changes when collapsing all the nodes while editing one.
        If utvObjects.ActiveNode IsNot Nothing AndAlso utvObjects.ActiveNode.IsEditing Then
            utvObjects.ActiveNode.EndEdit(False)
        End If
        utvObjects.CollapseAll()
    End Sub

    Protected Overridable Sub ExpandAll()
        ' Bug in Infragistics control, that does not commit changes when expanding all the nodes while editing one.
        If utvObjects.ActiveNode IsNot Nothing AndAlso utvObjects.ActiveNode.IsEditing Then
            utvObjects.ActiveNode.EndEdit(False)
        End If
        utvObjects.ExpandAll()
    End Sub

    Protected Sub ExpandAll(ByVal expandType As ExpandAllType)
        If utvObjects.ActiveNode IsNot Nothing AndAlso utvObjects.ActiveNode.IsEditing Then
            utvObjects.ActiveNode.EndEdit(False)
        End If
        For Each node As UltraTreeNode In utvObjects.Nodes
            node.ExpandAll(expandType)
        Next
    End Sub

    Private Sub GoToPreviousView()
        ' If there is text in the search filter, this goes to last view.
        If Not (String.IsNullOrEmpty(txtFilter.Text)) Then
            m_CurrentNavigationHistoryIndex += 1
        End If

        ' Clear the filter.
        txtFilter.Clear()

        ' See if there are items to unpile in the history.
        While m_CurrentNavigationHistoryIndex > 0
            m_CurrentNavigationHistoryIndex -= 1
            ' Blocks AfterSelect from recording the selection being replayed as a new history
            ' entry.
            m_AllowNavigationHistoryModification = False
            Me.SelectedObjects = m_NavigationHistory(m_CurrentNavigationHistoryIndex)
            m_AllowNavigationHistoryModification = True
            If Me.SelectedObjects.Count > 0 Then
                Exit While
            End If
            ' An entry none of whose objects still has a node selects nothing; it is removed and
            ' the loop steps on.
            m_NavigationHistory.RemoveAt(m_CurrentNavigationHistoryIndex)
        End While

        ' Adjust buttons.
        AdjustViewButtons()
    End Sub

    Private Sub GoToNextView()

        ' Clear the filter.
        txtFilter.Clear()

        ' See if there are items to unpile in the next items of the history.
        While m_CurrentNavigationHistoryIndex < m_NavigationHistory.Count - 1
            m_CurrentNavigationHistoryIndex += 1
            m_AllowNavigationHistoryModification = False
            Me.SelectedObjects = m_NavigationHistory(m_CurrentNavigationHistoryIndex)
            m_AllowNavigationHistoryModification = True
            If Me.SelectedObjects.Count > 0 Then
                Exit While
            End If
            m_NavigationHistory.RemoveAt(m_CurrentNavigationHistoryIndex)
            m_CurrentNavigationHistoryIndex -= 1
        End While

        ' Adjust buttons.
        AdjustViewButtons()
    End Sub

    Protected Overridable Sub AdjustViewButtons()
        ' Index 0 is the oldest entry, so Back is enabled only when something older than the
        ' current entry exists.
        utmMain.Tools("GoBack").SharedProps.Enabled = (m_CurrentNavigationHistoryIndex > 0)
        utmMain.Tools("GoForward").SharedProps.Enabled = (m_CurrentNavigationHistoryIndex < (m_NavigationHistory.Count - 1))
    End Sub

    Private Sub utvObjects_BeforeSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.BeforeSelectEventArgs) Handles utvObjects.BeforeSelect

        ' Validate old object before passing to the next.
        If utvObjects.SelectedNodes.Count < 1 Then Return
        If pnlRightSide.Controls.Count = 0 Then Return
        For Each node As UltraTreeNode In utvObjects.SelectedNodes
            ValidateObjectNode(node)
        Next

    End Sub

    Protected Overridable Sub utvObjects_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles utvObjects.AfterSelect

        ' Update navigation history.
        If Me.m_AllowNavigationHistoryModification AndAlso utvObjects.SelectedNodes.Count > 0 Then

            ' If the current index is in the middle of the history, remove all elements that come after and add this new element.
            If (m_CurrentNavigationHistoryIndex > -1) AndAlso (m_CurrentNavigationHistoryIndex < (m_NavigationHistory.Count - 1)) Then
                ' Selecting after going back drops the forward entries. Example: 5 entries at
                ' index 2 removes entries 3 and 4 before the new one is added.
                m_NavigationHistory.RemoveRange(m_CurrentNavigationHistoryIndex + 1, m_NavigationHistory.Count - m_CurrentNavigationHistoryIndex - 1)
            End If

            ' A selection with more than one object overwrites the last entry instead of adding
            ' one, so growing a selection click by click stays a single history step.
            If Me.SelectedObjects.Count > 1 AndAlso m_NavigationHistory.Count > 0 Then
                ' If there are multiple selected objects, only save to history the current one.  Go back to this
                ' selection in history by going back to this last one.
                m_NavigationHistory(m_NavigationHistory.Count - 1).Clear()
                m_NavigationHistory(m_NavigationHistory.Count - 1).AddRange(Me.SelectedObjects)
            Else
                m_NavigationHistory.Add(Me.SelectedObjects)
            End If

            ' If we passed the maximum items in the history, remove the oldest one.
            If m_NavigationHistory.Count > MaximumElementsInHistory Then
                ' Caps the history at 30 entries; adding a 31st drops entry 0.
                m_NavigationHistory.RemoveAt(0)
            End If

            ' Adjust index to empty levels
            m_CurrentNavigationHistoryIndex = m_NavigationHistory.Count - 1

            ' Adjust navigation buttons.
            AdjustViewButtons()
        End If


        ' If we are in a BatchOperation we won't change anything on the right.
        If Not m_InBatchOperation Then
            DisplayObjects(SelectedObjects.ToArray)
        End If

    End Sub

    Private Sub utvObjects_BeforeLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs) Handles utvObjects.BeforeLabelEdit

        ' If anything other than one item, don't edit.
        If Me.SelectedObjects.Count <> 1 Then
            e.Cancel = True
            Return
        End If

        ' If we are allowed to rename the selected object, go ahead.
        e.Cancel = Not (Me.SelectedObjects(0).AllowRename)

        ' Set the text to the old name in case it is translated.
        If Not (e.Cancel) AndAlso (TypeOf (Me.SelectedObjects(0)) Is ISummarizedObjectIdentification) Then
            ' It is translated. Put back the object display name and cancel prefix.
            m_ModifyingNodeText = True
            ' A summarized node shows "prefix: name", so the editor is given only DisplayName;
            ' otherwise the prefix would end up inside the new name. The flag keeps this write
            ' from triggering a rename.
            e.TreeNode.Text = Me.SelectedObjects(0).DisplayName
            m_ModifyingNodeText = False
        End If

    End Sub

    Private Sub utvObjects_AfterLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles utvObjects.AfterLabelEdit

        ' Rebuild the node.
        If e.TreeNode IsNot Nothing Then
            e.TreeNode.BringIntoView()
            ' Rebuilds the display text, including any summarized prefix that was dropped for the
            ' edit.
            RefreshNode(e.TreeNode, False)
        End If

    End Sub

    Private Sub utvObjects_PropertyChanged(ByVal sender As Object, ByVal e As Infragistics.Win.PropertyChangedEventArgs) Handles utvObjects.PropertyChanged

        ' If the rename came from this control, rename the underlying object.
        If m_ModifyingNodeText Then
            Return
        End If
        If e.ChangeInfo.Trigger Is Nothing Then
            Return
        End If

        ' Only a Text change from a label edit gets this far, because RefreshNode and
        ' BeforeLabelEdit raise m_ModifyingNodeText around their own writes.
        Dim info As PropChangeInfo = e.ChangeInfo.FindPropId(PropertyIds.Text)
        Dim objectNode As UltraTreeNode
        If info IsNot Nothing Then
            objectNode = TryCast(info.Source, UltraTreeNode)
            If objectNode IsNot Nothing AndAlso TypeOf objectNode.Tag Is IDisplayableObject Then
                Try
                    ' If Rename throws, the message is shown and RefreshNode below puts the
                    ' object's current name back on the node.
                    DirectCast(objectNode.Tag, IDisplayableObject).Rename(objectNode.Text)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

                ' Rebuild the node.
                RefreshNode(objectNode, False)
            End If
        End If

    End Sub
#End Region

#Region "-- Filter --"

    Private Sub txtFilter_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.ValueChanged

        ' On value change, filter the node list.
        Dim selectedObjects As List(Of IDisplayableObject) = New List(Of IDisplayableObject)(Me.SelectedObjects)

        LayoutLogic.SuspendLayout(Me)
        utvObjects.BeginUpdate()
        ' The selection is copied first because hiding nodes changes SelectedNodes. The caret
        ' position is saved because Focus below can move it.
        Dim position As Integer = txtFilter.SelectionStart
        FilterObjects(txtFilter.Text, utvObjects.Nodes)

        ' Reestablish the selection.
        utvObjects.SelectedNodes.Clear()
        Dim objectNode As UltraTreeNode
        For Each obj As IDisplayableObject In selectedObjects
            objectNode = GetNodeFromObject(obj)
            ' Only objects whose nodes are still visible get selected again.
            If objectNode.Visible Then
                objectNode.Selected = objectNode.Visible
                objectNode.BringIntoView()
            End If
        Next

        ' Set the active node.
        utvObjects.EndUpdate()
        If utvObjects.SelectedNodes.Count > 0 Then
            utvObjects.ActiveNode = utvObjects.SelectedNodes(0)
        End If

        LayoutLogic.ResumeLayout(Me)
        txtFilter.Focus()
        txtFilter.SelectionStart = position

        ' Show the close button only if some text is entered.
        txtFilter.ButtonsRight(0).Visible = (Not String.IsNullOrEmpty(txtFilter.Text))

    End Sub

    Private Sub txtFilter_EditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles txtFilter.EditorButtonClick

        ' On clear, clear up the filter field.
        txtFilter.Clear()

        ' Give focus to the utvObjects.
        utvObjects.Focus()

    End Sub

    Private Sub FilterObjects(ByVal filter As String, ByVal currentNodeCollection As TreeNodesCollection)
        Dim matches As Boolean
        ' For each node in the current collection, if it has sub nodes, call this function on its sub nodes.

        For Each nodeToTest As UltraTreeNode In currentNodeCollection
            ' A parent stays visible if any child matches or if its own text matches. It is
            ' expanded only when the filter is not empty, so clearing the filter collapses
            ' everything.
            If nodeToTest.HasNodes Then
                ' Filter sub nodes.
                FilterObjects(filter, nodeToTest.Nodes)

                ' If this node has visible sub nodes (i.e. sub nodes matching search), make it visible.
                nodeToTest.Visible = nodeToTest.HasVisibleNodes

                ' If the node is visible it means it is a parent of a match, so expand it.
                ' If it isn't visible, it means none of the parent matches the filter, so collapse it.
                nodeToTest.Expanded = nodeToTest.Visible AndAlso (Not (String.IsNullOrEmpty(filter)))

                ' If the node itself matches the search, show it.
                Try
                    nodeToTest.Visible = (nodeToTest.Visible OrElse nodeToTest.Text.ToLower Like ("*" & filter & "*").ToLower)
                Catch
                    nodeToTest.Visible = True
                End Try
            Else
                ' Try for matching.
                Try
                    ' Like with "*filter*" lower-cased matches anywhere in the name, with no
                    ' regard to case: filter "ab" matches "Cable". Like wildcards in the filter
                    ' still apply, so "?" matches any non-empty name and "#" any digit.
                    matches = nodeToTest.Text.ToLower Like ("*" & filter & "*").ToLower
                Catch
                    ' Let all here.
                    matches = True
                End Try


                ' If the node is a displayable object.
                If TypeOf (nodeToTest.Tag) Is IDisplayableObject Then
                    ' Mark node as filtered from displayable object.
                    DirectCast(nodeToTest.Tag, IDisplayableObject).Visible = matches
                Else
                    ' Node is not a displayable, do it ourselves.
                    nodeToTest.Visible = matches
                End If
            End If
        Next

    End Sub

#End Region

#Region "-- Apply changes --"

    Protected Overridable Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Moving focus off the editor makes its pending value commit before validation runs.
        Try
            ' This moves focus from the oldActiveCtl.
            btnOK.Focus()

            ' Wait cursor on.
            Me.Cursor = Cursors.WaitCursor

            ' Validate the object.
            BeginValidateNodes()
            If ValidateNodes(Me.utvObjects.Nodes) AndAlso ValidateMultipleNodeSelction() Then
                ' Save and close.
                Me.TreeManager.SaveChanges(True)
                ' Saving the selection lets the next Shown select the same objects again.
                Me.TreeManager.SelectedObjects.Clear()
                Me.TreeManager.SelectedObjects.AddRange(Me.SelectedObjects)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            ElseIf Me.SelectedObjects.Count = 1 AndAlso Me.m_ObjectsInError.ContainsKey(Me.SelectedObjects(0)) Then
                Return
            ElseIf m_ObjectsInError.Count > 0 Then
                ' Select first object in error.
                Dim node As UltraTreeNode = GetNodeFromObject(m_ObjectsInError.First.Key)
                If node IsNot Nothing Then
                    ' Disable layout.
                    LayoutLogic.SuspendLayout(Me)

                    ' Sets the node.
                    utvObjects.SelectedNodes.Clear()
                    node.Selected = True
                    utvObjects.ActiveNode = node
                    ' Make the node and all its ancestors visible.
                    Dim parentNode As UltraTreeNode = node
                    While parentNode IsNot Nothing
                        ' The node may have been hidden by the filter; the node and all its
                        ' ancestors are made visible so it can be selected.
                        parentNode.Visible = True
                        parentNode = parentNode.Parent
                    End While
                    node.BringIntoView()

                    ' Reenable layout.
                    LayoutLogic.ResumeLayout(Me)
                    utvObjects.Focus()
                End If
            End If
        Finally
            EndValidateNodes()
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Called before the nodes are validated on OK.
    ''' </summary>
    Protected Overridable Sub BeginValidateNodes()
        If Me.TreeManager IsNot Nothing Then
            Me.TreeManager.OnTreeValidationBegin()
        End If
        RaiseEvent BeforeValidateNodes(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Raised before the nodes are validated on OK, so objects can clear what the last validation left.
    ''' </summary>
    Public Event BeforeValidateNodes(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Called once the validation started by <see cref="BeginValidateNodes"/> is over.
    ''' </summary>
    Protected Overridable Sub EndValidateNodes()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' Closes without doing anything.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

#End Region

#Region "-- Layout --"

    Private Sub SplitContainer1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SplitContainer1.MouseDown

        ' Save current splitter x position.
        m_SplitterXPositionBeforeMove = SplitContainer1.SplitterDistance

        ' Save the position of the moved splitter.
        m_CurrentSplitterXPosition = SplitContainer1.SplitterDistance

    End Sub

    Private Sub SplitContainer1_SplitterMoving(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterCancelEventArgs) Handles SplitContainer1.SplitterMoving

        ' Save the position of the moved splitter.
        m_CurrentSplitterXPosition = e.SplitX

    End Sub

    Private Sub SplitContainer1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SplitContainer1.MouseUp

        ' If the splitter was moved, suspend the layout until the move is complete.
        If m_CurrentSplitterXPosition = m_SplitterXPositionBeforeMove Then Return


        ' Layout is suspended only when the splitter actually moved; SplitterMoved resumes it.
        LayoutLogic.SuspendLayout(Me.SplitContainer1)

    End Sub

    Private Sub SplitContainer1_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved

        LayoutLogic.ResumeLayout(Me.SplitContainer1)
        Me.utvObjects.Focus()

    End Sub

#End Region

#Region "-- Handle tree manager notifications --"

    Private Sub OnDisplayedObjectAdded(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
        ' Check if already existing. Add if not.
        If GetNodeFromObject(e.Object) Is Nothing Then
            If e.Object.Parent IsNot Nothing Then
                ' Add to its parent. If the parent node doesn't exist, do nothing.
                Dim parentNode As UltraTreeNode = GetNodeFromObject(e.Object.Parent)
                If parentNode IsNot Nothing Then
                    AddObjectNode(e.Object, parentNode.Nodes)
                End If
            Else
                ' Add to root.
                AddObjectNode(e.Object, utvObjects.Nodes)
            End If
        End If
    End Sub

    Private Sub OnDisplayedObjectRemoved(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
        Dim node As UltraTreeNode = GetNodeFromObject(e.Object)
        If node Is Nothing Then
            Return
        End If

        If node.Control IsNot Nothing Then
            ' Remove the active node if selected.
            If node Is node.Control.ActiveNode Then
                node.Control.ActiveNode = Nothing
            End If

            ' If the removed node is, or contains, the top node, the view moves to the next
            ' visible node outside its subtree, or else to the previous visible node.
            If node.Control.TopNode IsNot Nothing AndAlso (node Is node.Control.TopNode OrElse node.IsAncestorOf(node.Control.TopNode)) Then
                Dim foundNode As UltraTreeNode = node.NextVisibleNode
                While foundNode IsNot Nothing AndAlso node.IsAncestorOf(foundNode)
                    foundNode = foundNode.NextVisibleNode
                End While
                If foundNode Is Nothing Then
                    foundNode = node.PrevVisibleNode
                End If
                node.Control.TopNode = foundNode
            End If
        End If

        ' The removed object and its descendants are no longer in error.
        For Each inError As IDisplayableObject In m_ObjectsInError.Keys.ToList()
            Dim errorNode As UltraTreeNode = GetNodeFromObject(inError)
            If errorNode Is node OrElse (errorNode IsNot Nothing AndAlso node.IsAncestorOf(errorNode)) Then m_ObjectsInError.Remove(inError)
        Next

        ' Remove the node.
        RemoveObjectNodesFromCache(node)
        node.Remove()

    End Sub

    Private Sub OnDisplayedObjectChanged(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)

        ' Get the node.
        Dim node As UltraTreeNode = GetNodeFromObject(e.Object)

        ' Rebuild the node.
        If node IsNot Nothing Then
            RefreshNode(node, False)
        End If

    End Sub

    Private Sub OnDisplayedObjectRequestedRename(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
        Dim node As UltraTreeNode = GetNodeFromObject(e.Object)
        If node IsNot Nothing Then
            node.BeginEdit()
        End If
    End Sub

    Private Sub OnTreeManagerSelectionRequested(ByVal sender As System.Object, ByVal e As SelectionRequestedEventArgs)

        ' Disable layout.
        LayoutLogic.SuspendLayout(Me)

        utvObjects.SelectedNodes.Clear()
        Dim node As UltraTreeNode
        For Each obj As IDisplayableObject In e.Objects
            node = GetNodeFromObject(obj)
            If node IsNot Nothing Then
                node.Selected = True
                ' When several objects are requested, the last one found becomes the active node.
                utvObjects.ActiveNode = node
                node.BringIntoView()
            End If
        Next

        ' Reenable layout.
        LayoutLogic.ResumeLayout(Me)

    End Sub

    Private Sub OnTreeManagerValidateRequested(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
        Dim node As UltraTreeNode = GetNodeFromObject(e.Object)
        If node IsNot Nothing Then
            ValidateObjectNode(node)
        End If
    End Sub

    Private Sub OnTreeManagerExpansionRequested(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
        Dim node As UltraTreeNode = GetNodeFromObject(e.Object)
        If node IsNot Nothing Then
            node.Expanded = True
        End If
    End Sub

    Private Sub OnTreeManagerBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
        m_InBatchOperation = True

        Me.Cursor = Cursors.WaitCursor
        LayoutLogic.SuspendLayout(Me)
        utvObjects.BeginUpdate()
    End Sub

    Private Sub OnTreeManagerBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
        utvObjects.EndUpdate()

        ' Displayed the first selected object.
        If SelectedObjects.Count > 0 Then
            ' Shows all selected objects once the batch is done; an empty array clears the panel.
            Me.DisplayObjects(SelectedObjects.ToArray)
        Else
            Me.DisplayObjects(New IDisplayableObject() {})
        End If

        ' Re-sorts after the batch, because nodes were added or renamed while updates were
        ' suspended.
        utvObjects.RefreshSort()
        Me.Cursor = Cursors.Default
        LayoutLogic.ResumeLayout(Me)
        m_InBatchOperation = False
    End Sub

    Private Sub OnTreeManagerRefreshTreeRequested(ByVal sender As System.Object, ByVal e As System.EventArgs)
        For Each n As UltraTreeNode In utvObjects.Nodes
            RefreshNode(n, True)
        Next
    End Sub

    Private Sub OnTreeManagerRefreshSortRequested(ByVal sender As System.Object, ByVal e As System.EventArgs)
        utvObjects.RefreshSort()
    End Sub

#End Region

#Region "-- Validation --"

    Private Function ValidateNodes(ByVal currentNodeCollection As TreeNodesCollection) As Boolean

        ' And, not AndAlso, is used below so every node is validated even after one fails;
        ' m_ObjectsInError and the error icons then cover the whole tree.
        Dim valid As Boolean = True
        For Each nodeToTest As UltraTreeNode In currentNodeCollection
            ' Check it self.
            valid = valid And ValidateObjectNode(nodeToTest)

            ' Check children.
            If nodeToTest.HasNodes Then
                valid = valid And ValidateNodes(nodeToTest.Nodes)
            End If
        Next

        Return valid

    End Function

    Private Function ValidateMultipleNodeSelction() As Boolean

        If Me.m_CurrentMultipleSelection IsNot Nothing Then
            Try
                DirectCast(Me.m_CurrentMultipleSelection, ISupportsValidation).Validate()
            Catch ex As Exception
                ' Invalid.
                Return False
            End Try
        End If

        Return True

    End Function

    Private Function ValidateObjectNode(ByVal node As UltraTreeNode) As Boolean

        ' An object that does not implement ISupportsValidation always counts as valid; one that
        ' does is invalid when Validate throws.
        Dim valid As Boolean = True
        Dim errorMessage As String = Nothing
        If TypeOf node.Tag Is ISupportsValidation Then
            Try
                DirectCast(node.Tag, ISupportsValidation).Validate()
            Catch ex As Exception
                ' Invalid.
                valid = False
                errorMessage = ex.Message
            End Try
        End If
        If TypeOf node.Tag Is DisplayableObject Then DirectCast(node.Tag, DisplayableObject).ErrorMessage = errorMessage

        ' Update list of objects in error.
        If Not (valid) AndAlso (Not (Me.m_ObjectsInError.ContainsKey(DirectCast(node.Tag, IDisplayableObject)))) Then
            ' Adding in error.
            Me.m_ObjectsInError.Add(DirectCast(node.Tag, IDisplayableObject), DirectCast(node.Tag, IDisplayableObject).CurrentDisplayControl)
        ElseIf valid AndAlso Me.m_ObjectsInError.ContainsKey(DirectCast(node.Tag, IDisplayableObject)) Then
            ' Removing from error.
            Me.m_ObjectsInError.Remove(DirectCast(node.Tag, IDisplayableObject))
        End If

        ' Refresh node if in error.
        RefreshNode(node, False)

        ' An object in error keeps the control it was edited in, so DisplayObjects can show that
        ' same control, with the user's invalid input, when the object is selected again.
        Return valid

    End Function

#End Region

#Region "-- Display Objects  --"

    ''' <summary>
    ''' Adds all visual controls of the selected objects to the main panel.
    ''' </summary>
    ''' <param name="objects">The display objects.</param>
    Private Sub DisplayObjects(ByVal ParamArray objects() As IDisplayableObject)

        ' If Closed, don't refresh.
        If m_IsClosed Then Return

        ' Disable layout.
        LayoutLogic.SuspendLayout(Me.pnlRightSide)

        ' Removes current operator, if any.
        If m_CurrentMultipleSelection IsNot Nothing Then
            m_CurrentMultipleSelection.EndSelection()
            m_CurrentMultipleSelection = Nothing
        End If

        ' Remove the current control, keeping it alive if it belongs to an object in error.
        If Me.CurrentDisplayControl IsNot Nothing Then
            ' Only one control is ever in the panel. A control owned by an object in error is
            ' detached, not disposed, so it can be shown again; FormClosed disposes it.
            If Me.m_ObjectsInError.ContainsValue(Me.CurrentDisplayControl) Then
                Me.pnlRightSide.Controls.Remove(Me.CurrentDisplayControl)
            Else
                Me.CurrentDisplayControl.Dispose()
            End If
        End If

        ' Add each control.
        Dim objectControl As Control
        objectControl = Me.CurrentDisplayControl

        ' In case of errors, return the control in error if it is still valid.
        Dim objectInErrorControl As Control = Nothing

        ' Get the controls.
        If objects.Length = 1 Then
            ' A stored control is reused only if it has not been disposed; otherwise the object
            ' builds a new one.
            If Me.m_ObjectsInError.ContainsKey(objects(0)) Then
                Dim control As Control = Me.m_ObjectsInError(objects(0))
                If control IsNot Nothing AndAlso (Not (control.IsDisposed)) Then
                    objectInErrorControl = control
                End If
            End If

            If objectInErrorControl Is Nothing Then
                objectInErrorControl = objects(0).GetDisplayControl
            End If

            ' Build context menu for object.
            Me.BuildContextMenuForObject(objects(0), DirectCast(Me.utmMain.Tools("PopupMenuTool"), PopupMenuTool))
        ElseIf objects.Length > 1 Then
            ' Two or more objects are edited through one combined object; it is ended at the start
            ' of the next display or when the form closes.
            m_CurrentMultipleSelection = Me.TreeManager.CreateMultipleSelectionObject(Me.SelectedObjects)
            Me.TreeManager.CurrentMultipleSelection = m_CurrentMultipleSelection
            m_CurrentMultipleSelection.BeginSelection()
            Me.BuildContextMenuForObject(m_CurrentMultipleSelection, DirectCast(Me.utmMain.Tools("PopupMenuTool"), PopupMenuTool))
            objectInErrorControl = m_CurrentMultipleSelection.GetDisplayControl
        Else
            ' An empty selection leaves the panel empty and clears the context menu.
            Me.BuildContextMenuForObject(Nothing, DirectCast(Me.utmMain.Tools("PopupMenuTool"), PopupMenuTool))
        End If

        ' Add the objects control to the panel.
        If objectInErrorControl IsNot Nothing Then
            ObjectBindingHelper.DistributeErrorProviderToChildren(Me.pnlRightSide, Me.errProvider)
            objectInErrorControl.Dock = DockStyle.Fill
            Me.pnlRightSide.Controls.Add(objectInErrorControl)

            ' If we only selected 1 node, set its own validation.
            If objects.Length = 1 Then
                ' Get node from Object Node cache.
                Dim objNodes As UltraTreeNode = Me.GetNodeFromObject(objects(0))
                If objNodes IsNot Nothing Then
                    ' Validating straight away puts the error icon back on a reopened object that
                    ' is still invalid.
                    Me.ValidateObjectNode(objNodes)
                End If
            End If
        End If

        ' Enable layout.
        LayoutLogic.ResumeLayout(Me.pnlRightSide)

    End Sub

#End Region

#Region "-- Node --"

    Private Function GetNodeFromObject(ByVal obj As IDisplayableObject) As UltraTreeNode
        If (obj Is Nothing) Then
            Return Nothing
        End If

        Dim node As UltraTreeNode = Nothing
        m_ObjectNodes.TryGetValue(obj, node)
        Return node
    End Function

    Private Sub RemoveObjectNodesFromCache(ByVal node As UltraTreeNode)
        For Each child As UltraTreeNode In node.Nodes
            RemoveObjectNodesFromCache(child)
        Next
        m_ObjectNodes.Remove(DirectCast(node.Tag, IDisplayableObject))
    End Sub

    Private Sub RefreshNode(ByVal node As UltraTreeNode, ByVal recursive As Boolean)

        ' The flag makes utvObjects_PropertyChanged ignore the text changes made here, so
        ' redrawing a node never calls Rename on its object.
        m_ModifyingNodeText = True
        Dim obj As IDisplayableObject = DirectCast(node.Tag, IDisplayableObject)

        ' Set the status of multiline
        node.Override.Multiline = IIf(obj.DisplayName.Contains(Environment.NewLine), DefaultableBoolean.True, DefaultableBoolean.False)

        ' Set visible status
        node.Visible = DirectCast(node.Tag, IDisplayableObject).Visible

        ' In case the object is a summarized object, update the displayed object name.
        If TypeOf obj Is ISummarizedObjectIdentification AndAlso Not (String.IsNullOrEmpty(DirectCast(obj, ISummarizedObjectIdentification).SummarizedObjectIdentification)) Then
            ' A summarized object shows its identification before the name: "A1" and "Pump" give
            ' "A1: Pump".
            node.Text = DirectCast(obj, ISummarizedObjectIdentification).SummarizedObjectIdentification & ": " & DirectCast(node.Tag, IDisplayableObject).DisplayName
        Else
            node.Text = DirectCast(node.Tag, IDisplayableObject).DisplayName
        End If

        ' Clear and re-add images.
        node.RightImages.Clear()

        ' Rebuild error sign.
        If Me.m_ObjectsInError.ContainsKey(DirectCast(node.Tag, IDisplayableObject)) Then
            ' The error icon is added before the provider images, so it is always at index 0.
            node.RightImages.Add(ResourceImageManager.GetResourceImage("CriticalError"))
        End If

        ' Image stack.
        If TypeOf obj Is IImageAttributesProvider Then
            For Each img As Drawing.Image In DirectCast(obj, IImageAttributesProvider).Images
                node.RightImages.Add(img)
            Next
        End If

        ' Add each sub node.
        If recursive Then
            For Each child As UltraTreeNode In node.Nodes
                RefreshNode(child, True)
            Next
        End If
        m_ModifyingNodeText = False

    End Sub
#End Region

End Class
End Namespace
