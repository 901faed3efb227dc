' Shows a layout tree model as a check-box tree and keeps the list of checked model nodes in step
' with the check boxes in both directions. When a tree is assigned or the control loads, the model
' is copied into tree nodes tagged with their model nodes, and check states are rebuilt from the
' list. Checking a box updates the list, pushes the state down to every sub node and recomputes
' each ancestor as checked, indeterminate or unchecked. Three flags stop the two sides from
' echoing each other, and BeginSelectionUpdates/EndSelectionUpdates batch list edits and finish
' with one full refresh.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.UI
Imports Braretix.Shared.Properties

Public Class DefaultLayoutTreeNodeMultiSelector

    ''' <summary>
    ''' True between BeginSelectionUpdates and EndSelectionUpdates; while it is set, list insert and
    ''' remove events leave the tree alone.
    ''' </summary>
    Private m_InSelectionUpdate As Boolean
    Private m_ManualSelectionChange As Boolean ' True when we modify the selected nodes programmatically (to avoid updating the check state)
    Private m_ManualCheckChange As Boolean ' True when we change a node's check state without propagating to parent/sub nodes
    Private m_LayoutTree As DefaultLayoutTree
    ''' <summary>
    ''' WithEvents wires the Inserted and Removed handlers below; RefreshTreeNodesCheckStates treats
    ''' this list as the source of the check states.
    ''' </summary>
    Private WithEvents m_SelectedNodes As New PowerList(Of IDefaultLayoutTreeNode)

    Public Property LayoutTree As DefaultLayoutTree
        Get
            Return m_LayoutTree
        End Get
        Set(value As DefaultLayoutTree)
            ' Reference comparison, so assigning the same tree again does not reload the nodes.
            If Not m_LayoutTree Is value Then
                Dim oldLayoutTree = m_LayoutTree
                m_LayoutTree = value
                OnLayoutTreeChanged(oldLayoutTree, value)
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedNodes As PowerList(Of IDefaultLayoutTreeNode)
        Get
            Return m_SelectedNodes
        End Get
    End Property

    Public ReadOnly Property InSelectionUpdate As Boolean
        Get
            Return m_InSelectionUpdate
        End Get
    End Property

    Public Sub New()
        InitializeComponent()

        utLayoutNodes.HideSelection = False
        utLayoutNodes.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        utLayoutNodes.Override.LabelEdit = DefaultableBoolean.False
        utLayoutNodes.Override.SelectionType = SelectType.ExtendedAutoDrag
        utLayoutNodes.Override.NodeStyle = NodeStyle.CheckBox
        utLayoutNodes.AllowDrop = False
        utLayoutNodes.BorderStyle = UIElementBorderStyle.Default
        utLayoutNodes.Scrollable = Infragistics.Win.UltraWinTree.Scrollbar.Both


        utLayoutNodes.TabStop = False
    End Sub

    Private Sub OnLayoutTreeChanged(oldLayoutTree As DefaultLayoutTree, newLayoutTree As DefaultLayoutTree)
        ' Without a handle the first load happens in OnLoad instead.
        If Me.IsHandleCreated Then
            LoadLayoutTreeNodes()
        End If
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' LoadLayoutTreeNodes reads m_LayoutTree.ExplorerBar, so LayoutTree must be set before the
        ' control loads.
        LoadLayoutTreeNodes()
    End Sub

    Private Sub OnSelectedNodeAdded(sender As Object, e As PowerListEventArgs(Of IDefaultLayoutTreeNode)) Handles m_SelectedNodes.Inserted
        If Me.InvokeRequired Then
            ' Re-runs asynchronously on the UI thread with the same arguments, so the flags below
            ' are read at that later moment, not when the list changed.
            Me.BeginInvoke(Sub(s1, e1) OnSelectedNodeAdded(s1, e1), sender, e)
            Exit Sub
        End If

        If Not m_InSelectionUpdate AndAlso Not m_ManualSelectionChange Then
            ' Model nodes with no tree node, such as flattened container nodes, give Nothing and
            ' are ignored.
            Dim treeNode = GetUltraTreeNodeFromModelNode(e.Element, Me.utLayoutNodes.Nodes, True)
            If Not treeNode Is Nothing Then
                ' OnAfterCheck then finds the node already in the list, so it is not added twice,
                ' and only the propagation to parents and sub nodes runs.
                treeNode.CheckedState = CheckState.Checked
            End If
        End If
    End Sub

    Private Sub OnSelectedNodeRemoved(sender As Object, e As PowerListEventArgs(Of IDefaultLayoutTreeNode)) Handles m_SelectedNodes.Removed
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub(s1, e1) OnSelectedNodeRemoved(s1, e1), sender, e)
            Exit Sub
        End If

        If Not m_InSelectionUpdate AndAlso Not m_ManualSelectionChange Then
            Dim treeNode = GetUltraTreeNodeFromModelNode(e.Element, Me.utLayoutNodes.Nodes, True)
            If Not treeNode Is Nothing Then
                treeNode.CheckedState = CheckState.Unchecked
            End If
        End If
    End Sub

    Protected Sub OnAfterCheck(ByVal sender As Object, ByVal e As NodeEventArgs) Handles utLayoutNodes.AfterCheck
        ' Only nodes built by LoadNodes carry a model node in Tag.
        Dim modelNode = TryCast(e.TreeNode.Tag, IDefaultLayoutTreeNode)
        If modelNode Is Nothing Then
            Exit Sub
        End If

        ' Keeps the Inserted and Removed handlers from setting the check state back while the list
        ' is edited here.
        m_ManualSelectionChange = True
        Try
            ' Indeterminate counts as not checked, so a parent that turns Indeterminate is removed
            ' from the list and one that turns Checked is added.
            If e.TreeNode.CheckedState = CheckState.Checked Then
                If Not m_SelectedNodes.Contains(modelNode) Then
                    m_SelectedNodes.Add(modelNode)
                End If
            Else
                If m_SelectedNodes.Contains(modelNode) Then
                    m_SelectedNodes.Remove(modelNode)
                End If
            End If
        Finally
            m_ManualSelectionChange = False
        End Try

        ' Changes made through SetNodeCheckState without propagation still update the list above
        ' but stop here, so a parent recomputed from its children does not cascade back down over
        ' their mixed states.
        If Not m_ManualCheckChange Then
            ' We're propagating from a Before/AfterCheck event, take care of the parent + sub nodes
            UpdateParentNodesCheckState(e.TreeNode)
            CheckOrUncheckSubNodes(e.TreeNode)
        End If
    End Sub

#Region "Nodes loading"
    Private Sub LoadLayoutTreeNodes()
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() LoadLayoutTreeNodes())
            Exit Sub
        End If

        ' Check states are lost with the old nodes and restored from SelectedNodes below.
        Me.utLayoutNodes.Nodes.Clear()

        LoadNodes(m_LayoutTree.ExplorerBar, Nothing)

        RefreshTreeNodesCheckStates()

        ExpandDefaultTreeNodes()
    End Sub

    Private Sub ExpandDefaultTreeNodes()
        Me.utLayoutNodes.CollapseAll()

        ' Nodes tagged with one of these types stay collapsed; every other node, untagged ones
        ' included, is expanded.
        Dim expansionNodeTypes = {GetType(DefaultLayoutEditorNode), GetType(DefaultLayoutEditorGroupNode), GetType(DefaultLayoutTabContainerNode)}

        For Each node In FlattenTreeNodes()
            If node.Tag Is Nothing OrElse Not expansionNodeTypes.Contains(node.Tag.GetType) Then
                node.Expanded = True
            End If
        Next
    End Sub

    Private Sub LoadNodes(modelNode As IDefaultLayoutTreeNode, treeNode As UltraTreeNode)
        For Each modelChildNode In modelNode.ChildNodes
            ' Container nodes get no tree node of their own; their children attach to the current
            ' tree parent, or to the root when treeNode is Nothing.
            If TypeOf modelChildNode Is DefaultLayoutEditorContainerNode Then
                LoadNodes(modelChildNode, treeNode)
            Else
                Dim newTreeNode As New UltraTreeNode

                newTreeNode.Tag = modelChildNode
                newTreeNode.Text = GetNodeText(modelChildNode)
                Dim img As Image = GetNodeImage(modelChildNode)
                If img IsNot Nothing Then
                    newTreeNode.LeftImages.Add(img)
                End If

                If treeNode Is Nothing Then
                    Me.utLayoutNodes.Nodes.Add(newTreeNode)
                Else
                    treeNode.Nodes.Add(newTreeNode)
                End If

                If modelChildNode.HasChildren Then
                    LoadNodes(modelChildNode, newTreeNode)
                End If
            End If
        Next
    End Sub

    Private Function GetUltraTreeNodeFromModelNode(modelNode As IDefaultLayoutTreeNode, nodeCollection As TreeNodesCollection, recurseThroughChildren As Boolean) As Infragistics.Win.UltraWinTree.UltraTreeNode
        ' Depth-first, returning the first node whose Tag is the same object; each call can walk
        ' the whole tree.
        For Each treeNode In nodeCollection
            If treeNode.Tag Is modelNode Then
                Return treeNode
            End If

            If recurseThroughChildren Then
                Dim childSearch As UltraTreeNode = GetUltraTreeNodeFromModelNode(modelNode, treeNode.Nodes, recurseThroughChildren)
                If Not childSearch Is Nothing Then
                    Return childSearch
                End If
            End If

        Next

        Return Nothing
    End Function

    Private Function GetNodeText(modelNode As IDefaultLayoutTreeNode) As String
        ' Select Case True takes the first matching TypeOf; editor nodes show their variable name
        ' and explorer bar groups a fixed label.
        Select Case True
            Case TypeOf modelNode Is DefaultLayoutEditorNode
                Return DirectCast(modelNode, DefaultLayoutEditorNode).VariableName.Value

            Case TypeOf modelNode Is DefaultLayoutExplorerBarGroupNode
                Return "Layout"

            Case Else
                Return modelNode.Name
        End Select
    End Function

    Private Function GetNodeImage(modelNode As IDefaultLayoutTreeNode) As Image
        ' Types not listed return Nothing and the node gets no image.
        Select Case True
            Case TypeOf modelNode Is DefaultLayoutEditorNode
                Return GplApplication.GetApplicationImage("Variable")

            Case TypeOf modelNode Is DefaultLayoutTabContainerNode
                Return GplApplication.GetApplicationImage("TabContainer")

            Case TypeOf modelNode Is DefaultLayoutExplorerBarItemsNode
                Return GplApplication.GetApplicationImage("MenuItem")

            Case TypeOf modelNode Is DefaultLayoutEditorGroupNode
                Return GplApplication.GetApplicationImage("EditorGroup")

            Case TypeOf modelNode Is DefaultLayoutExplorerBarGroupNode
                Return GplApplication.GetApplicationImage("LayoutDocument")
        End Select

        Return Nothing
    End Function
#End Region

#Region "Nodes selection"

    Private Sub ResetTreeNodesCheckStates()
        For Each treeNode In FlattenTreeNodes()
            ' Each uncheck still raises AfterCheck, which removes the node's model node from the
            ' list.
            SetNodeCheckState(treeNode, CheckState.Unchecked, False)
        Next
    End Sub

    Private Sub RefreshTreeNodesCheckStates()
        If Not Me.IsHandleCreated Then
            Exit Sub
        End If

        ' Keep a copy of the to-be-selected nodes
        Dim nodesToSelect = Me.SelectedNodes.ToArray

        ResetTreeNodesCheckStates()

        For Each modelNode In nodesToSelect
            Dim treeNode = GetUltraTreeNodeFromModelNode(modelNode, Me.utLayoutNodes.Nodes, True)

            ' A listed model node that no longer appears in the tree is dropped from the list
            ' without touching any check box.
            If treeNode Is Nothing Then
                m_ManualSelectionChange = True
                Try
                    Me.SelectedNodes.Remove(modelNode)
                Finally
                    m_ManualSelectionChange = False
                End Try
            Else
                ' Propagating lets AfterCheck re-add the model node and push the state to its
                ' parents and descendants, so a checked parent checks its whole subtree.
                SetNodeCheckState(treeNode, CheckState.Checked, True)
            End If
        Next
    End Sub

    Private Sub UpdateParentNodesCheckState(fromNode As UltraTreeNode)
        If fromNode.Parent Is Nothing Then
            Exit Sub
        End If

        ' Check if all parent's children are checked
        Dim allChildrenChecked As Boolean = True
        Dim atLeastOneChildChecked As Boolean = False
        For Each child In fromNode.Parent.Nodes
            If child.CheckedState <> CheckState.Checked Then
                allChildrenChecked = False
            End If

            If child.CheckedState <> CheckState.Unchecked Then
                atLeastOneChildChecked = True
            End If
        Next

        ' Set parent check state accordingly
        Dim newParentState = CheckState.Unchecked
        If allChildrenChecked Then
            newParentState = CheckState.Checked
        ElseIf atLeastOneChildChecked Then
            newParentState = CheckState.Indeterminate
        End If

        ' Set without propagation so the parent's AfterCheck does not overwrite its children; the
        ' recursion below carries the change up to the root.
        SetNodeCheckState(fromNode.Parent, newParentState, False)

        ' Propagate state to parents
        UpdateParentNodesCheckState(fromNode.Parent)
    End Sub

    Private Sub CheckOrUncheckSubNodes(fromNode As UltraTreeNode)
        For Each child In fromNode.Nodes
            ' Copies fromNode's state to every descendant, depth-first, without further
            ' propagation.
            SetNodeCheckState(child, fromNode.CheckedState, False)
            CheckOrUncheckSubNodes(child)
        Next
    End Sub

    ''' <summary>
    ''' With propagateState False, m_ManualCheckChange is held while assigning, so OnAfterCheck
    ''' updates the list but skips parent and child propagation; Finally resets it even if the
    ''' assignment throws.
    ''' </summary>
    Private Sub SetNodeCheckState(treeNode As UltraTreeNode, state As CheckState, propagateState As Boolean)
        If Not propagateState Then
            m_ManualCheckChange = True
        End If

        Try
            treeNode.CheckedState = state
        Finally
            If Not propagateState Then
                m_ManualCheckChange = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Calls do not nest: one EndSelectionUpdates ends the batch however many times this was
    ''' called.
    ''' </summary>
    Public Sub BeginSelectionUpdates()
        m_InSelectionUpdate = True
    End Sub

    Public Sub EndSelectionUpdates()
        ' An EndSelectionUpdates without a matching begin does nothing, not even a refresh.
        If Not m_InSelectionUpdate Then
            Exit Sub
        End If

        m_InSelectionUpdate = False

        RefreshTreeNodesCheckStates()
    End Sub

    ''' <summary>
    ''' Walks the model breadth-first and does not descend below a selected node. Example: with
    ''' parent P and its child C both selected, only P is returned. Container nodes are walked here
    ''' even though the tree hides them.
    ''' </summary>
    Public Function GetTopmostSelectedNodes() As List(Of IDefaultLayoutTreeNode)
        Dim topmostNodes As New List(Of IDefaultLayoutTreeNode)

        ' Browse nodes in breadth-first order
        Dim nodesToProcess As New Queue(Of IDefaultLayoutTreeNode)
        For Each n In LayoutTree.ChildNodes
            nodesToProcess.Enqueue(n)
        Next

        While nodesToProcess.Count <> 0
            Dim currentNode = nodesToProcess.Dequeue

            If SelectedNodes.Contains(currentNode) Then
                topmostNodes.Add(currentNode)
            Else
                For Each childNode In currentNode.ChildNodes
                    nodesToProcess.Enqueue(childNode)
                Next
            End If
        End While

        Return topmostNodes
    End Function

#End Region

    ''' <summary>
    ''' Lazily yields the displayed tree nodes breadth-first, top-level nodes first.
    ''' </summary>
    Private Iterator Function FlattenTreeNodes() As IEnumerable(Of UltraTreeNode)
        Dim nodesToProcess As New Queue(Of UltraTreeNode)
        For Each n As UltraTreeNode In Me.utLayoutNodes.Nodes
            nodesToProcess.Enqueue(n)
        Next

        While nodesToProcess.Count > 0
            Dim currentNode = nodesToProcess.Dequeue
            Yield currentNode

            For Each subNode As UltraTreeNode In currentNode.Nodes
                nodesToProcess.Enqueue(subNode)
            Next

        End While
    End Function

End Class
