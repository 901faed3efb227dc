' Shows the variables and groups held by a VariableManager in a multi-column tree, filters them as
' the user types, and hands the picked components back to the caller. Callers set VariableManager,
' SelectableTypes, MultipleSelect, SelectionPredicate and the callbacks before the form loads,
' because Load reads them to build the columns and fill the tree. InsertAllVariables and
' InsertNode decide which nodes stay and record each component's node in a dictionary, which the
' filter and SelectedObjects later use to find nodes again. With a SelectionCallback the form
' stays open and each Select, Enter or double-click passes the current selection to it. Without
' one, OK fills SelectedVariableComponents and closes the dialog. Either way, ValidationCallback
' can reject a selection by throwing.
Option Explicit On
Option Infer On
Option Strict On

Imports System.Windows.Forms

Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime

Namespace UIPlatforms

''' <summary>
''' Form used to select Variables that can then be added into a page or be used for a some other purpose.
''' </summary>
Public Class VariableSelectionForm
    Private m_VariableManager As VariableManager
    Private ReadOnly m_SelectableTypes As New List(Of Type)

    Private m_MultiSelect As Boolean

    Private ReadOnly m_SelectedVariableComponents As New List(Of IVariableComponent)

    Private m_SelectionCallback As Action(Of List(Of IVariableComponent))
    Private m_ValidationCallback As Action(Of List(Of IVariableComponent))
    Private m_SelectionPredicate As Func(Of IVariableComponent, Boolean)
    ''' <summary>
    ''' Maps each component to the tree node made for it; filled by InsertNode and read by
    ''' GetNodeFromObject. Entries are recorded before InsertNode decides whether to keep the node,
    ''' so the map also holds components whose nodes were later removed.
    ''' </summary>
    Private ReadOnly m_VariableComponentNodes As New Dictionary(Of IVariableComponent, Infragistics.Win.UltraWinTree.UltraTreeNode)
    Private WithEvents m_HelpProvider As New Braretix.Win.Forms.HelpProvider

    ''' <summary>
    ''' Initializes a new instance of the <see cref="VariableSelectionForm"/> class.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Set the help provider settings.
        Me.m_HelpProvider.ShowHelpOnHelpButtonClicked = True
        Me.m_HelpProvider.SetHelpKeyword(Me, "0")
        Me.m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
        ' The help button opens this form's topic from the application help file, looked up by
        ' topic id.
        Me.m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()
    End Sub

    Public Property VariableManager As VariableManager
        Get
            Return Me.m_VariableManager
        End Get
        Set(value As VariableManager)
            Me.m_VariableManager = value
        End Set
    End Property

    ''' <summary>
    ''' Matched against a variable's exact runtime type, so a subclass of a listed type does not
    ''' match. An empty list accepts every variable. A list holding only VariableGroup switches the
    ''' form to group selection, with a single wide Name column.
    ''' </summary>
    Public ReadOnly Property SelectableTypes() As List(Of Type)
        Get
            Return Me.m_SelectableTypes
        End Get
    End Property

    ''' <summary>
    ''' Read only in CreateColumnSets during Load, so changing it after the form is shown has no
    ''' effect on the tree.
    ''' </summary>
    Public Property MultipleSelect() As Boolean
        Get
            Return Me.m_MultiSelect
        End Get
        Set(value As Boolean)
            Me.m_MultiSelect = value
        End Set
    End Property

    ''' <summary>
    ''' Filled by ApplyTreeSelection and cleared on Cancel. The same list instance is passed to both
    ''' callbacks and is cleared again on the next apply.
    ''' </summary>
    Public ReadOnly Property SelectedVariableComponents() As List(Of IVariableComponent)
        Get
            Return Me.m_SelectedVariableComponents
        End Get
    End Property

    Public ReadOnly Property SelectedVariables() As List(Of Variable)
        Get
            ' Builds a new list on each call, keeping only the selected components that are
            ' Variable instances.
            Dim selectedVariableList As List(Of Variable) = New List(Of Variable)()
            For Each variableComponent As IVariableComponent In Me.m_SelectedVariableComponents
                If TypeOf variableComponent Is Variable Then
                    selectedVariableList.Add(CType(variableComponent, Variable))
                End If
            Next
            Return selectedVariableList
        End Get
    End Property

    Public ReadOnly Property SelectedVariableGroups() As List(Of VariableGroup)
        Get
            ' Builds a new list on each call, keeping only the selected components that are
            ' VariableGroup instances.
            Dim selectedVariableGroupList As List(Of VariableGroup) = New List(Of VariableGroup)()
            For Each variableComponent As IVariableComponent In Me.m_SelectedVariableComponents
                If TypeOf variableComponent Is VariableGroup Then
                    selectedVariableGroupList.Add(CType(variableComponent, VariableGroup))
                End If
            Next
            Return selectedVariableGroupList
        End Get
    End Property

    Public Property SelectionCallback() As Action(Of List(Of IVariableComponent))
        Get
            Return Me.m_SelectionCallback
        End Get
        Set(value As Action(Of List(Of IVariableComponent)))
            Me.m_SelectionCallback = value
        End Set
    End Property

    Public Property ValidationCallback() As Action(Of List(Of IVariableComponent))
        Get
            Return Me.m_ValidationCallback
        End Get
        Set(value As Action(Of List(Of IVariableComponent)))
            Me.m_ValidationCallback = value
        End Set
    End Property

    ''' <summary>
    ''' Optional filter run by InsertNode for each variable that passes the type check, or for each
    ''' group in group-only mode; a false result keeps that item out of the tree.
    ''' </summary>
    Public Property SelectionPredicate() As Func(Of IVariableComponent, Boolean)
        Get
            Return Me.m_SelectionPredicate
        End Get
        Set(value As Func(Of IVariableComponent, Boolean))
            Me.m_SelectionPredicate = value
        End Set
    End Property

    Public Property SelectedObjects() As List(Of IVariableComponent)
        Get
            Dim selectedObjectsList As List(Of IVariableComponent) = New List(Of IVariableComponent)
            ' Reads the live tree selection, which can differ from SelectedVariableComponents
            ' until an apply copies it across.
            For Each selectedNode As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.treeViewVariable.SelectedNodes
                selectedObjectsList.Add(CType(selectedNode.Tag, IVariableComponent))
            Next
            Return selectedObjectsList
        End Get

        Set(value As List(Of IVariableComponent))
            Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me.treeViewVariable)
            Me.treeViewVariable.BeginUpdate()
            Dim newSelectedNodes As New List(Of Infragistics.Win.UltraWinTree.UltraTreeNode)
            ' Components with no node in the map are skipped, so an unknown object in the list
            ' leaves the rest of the selection unaffected.
            For Each selectedObject As IDisplayableObject In value
                Dim selectedObjectNode As Infragistics.Win.UltraWinTree.UltraTreeNode = Me.GetNodeFromObject(CType(selectedObject, IVariableComponent))
                If selectedObjectNode IsNot Nothing Then
                    newSelectedNodes.Add(selectedObjectNode)
                End If
            Next
            Me.treeViewVariable.SelectedNodes.AddRange(newSelectedNodes, True)
            For Each newSelectedNode As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.treeViewVariable.SelectedNodes
                newSelectedNode.BringIntoView()
            Next

            Me.treeViewVariable.EndUpdate()
            ' The first node found becomes the active node and is scrolled into view last, so that
            ' node is the one left on screen.
            If newSelectedNodes.Count > 0 Then
                Me.treeViewVariable.ActiveNode = newSelectedNodes(0)
                newSelectedNodes(0).BringIntoView()
            End If
            Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me.treeViewVariable)
        End Set
    End Property

    Private Sub Form_OnLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.UltraPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraPanel1.Appearance.BorderColor = Drawing.SystemColors.ActiveBorder
        ' Columns must exist before FillTreeView, because InsertNode writes the Name, Type, Value
        ' and Description cells of every node.
        Me.CreateColumnSets()

        ' Invoke the application custom method BEFORE invoking the form custom method.
        CustomizablePropertyManager.InvokeMethod("Window", Me)

        Me.FillTreeView()
        ' Unless groups are themselves selectable, groups whose variables were all filtered out
        ' are pruned. The tree then shows only paths that lead to a selectable variable.
        If (Not Me.SelectableTypes.Contains(GetType(VariableGroup))) Then
            Me.RemoveAllEmptyGroups()
        End If

        ' BeginInvoke queues this work until after the Load handler returns, so the button setup
        ' and the focus on the filter box run once loading has finished. Select is visible and
        ' acts as the default button only when a SelectionCallback exists; otherwise OK is the
        ' default.
        Me.BeginInvoke(New Action(
                           Sub()
                               If Me.SelectionCallback IsNot Nothing Then
                                   Me.btnSelect.Visible = True
                                   Me.AcceptButton = Me.btnSelect
                               Else
                                   Me.AcceptButton = Me.btnOk
                                   Me.btnSelect.Visible = False
                               End If
                               Me.txtFilter.Focus()
                           End Sub))
    End Sub

    Private Sub Form_OnClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Clearing the filter fires ValueChanged, so every node is visible again if the same form
        ' instance is shown a second time.
        Me.txtFilter.Clear()
    End Sub

    Private Sub OnOkClick(sender As Object, e As EventArgs) Handles btnOk.Click
        ' First validate that there is not children in error.
        If Braretix.Network.Win.ObjectBindingHelper.IsChildInError(Me) = True Then
            Return
        End If
        ' A failed validation returns False, leaving the dialog open with the tree selection
        ' unchanged so the user can correct it.
        Dim applySelectionStatus As Boolean = Me.ApplyTreeSelection()
        If applySelectionStatus = True Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub OnCancelClick(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Emptied so a caller reading the selection after Cancel gets an empty list.
        Me.SelectedVariableComponents.Clear()

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnSelectClick(sender As Object, e As EventArgs) Handles btnSelect.Click
        ' Applies the selection without closing the form, so the user can pick repeatedly in
        ' callback mode. A rejected selection only shows the message.
        Me.ApplyTreeSelection()
    End Sub

    Private Sub OnFilterClearClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles txtFilter.EditorButtonClick
        Me.txtFilter.Clear()
        Me.txtFilter.Focus()
    End Sub

    Private Sub OnFilterKeyDown(sender As Object, e As KeyEventArgs) Handles txtFilter.KeyDown
        ' Down arrow moves from the filter box into the tree and selects the first root node, if
        ' there is one. SuppressKeyPress stops the key from also being handled by the text box.
        If e.KeyCode = Keys.Down Then
            ' If the user presses the arrow down key, select the first node in the tree.
            Me.treeViewVariable.Focus()
            If Me.treeViewVariable.Nodes.Count > 0 Then
                Me.treeViewVariable.Nodes(0).Selected = True
            End If
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub treeViewVariable_KeyDown(sender As Object, e As KeyEventArgs) Handles treeViewVariable.KeyDown
        Select Case e.KeyCode
            Case Keys.Tab
                Dim focusControl As Control
                ' Tab goes forward to the Select button and Shift+Tab goes back to the filter box,
                ' and the key press is suppressed so the tree does not move focus itself.
                If e.Shift = False Then
                    focusControl = Me.btnSelect
                Else
                    focusControl = Me.txtFilter
                End If

                focusControl.Focus()
                e.SuppressKeyPress = True
            Case Keys.Enter
                e.SuppressKeyPress = True
                ' In callback mode Enter applies the selection and keeps the form open; otherwise
                ' it behaves like OK and closes the form once the selection is accepted.
                If Me.m_SelectionCallback IsNot Nothing Then
                    Me.ApplyTreeSelection()
                Else
                    Me.btnOk.PerformClick()
                End If
        End Select
    End Sub

    Private Sub treeViewVariable_DoubleClick(sender As Object, e As EventArgs) Handles treeViewVariable.DoubleClick
        ' Runs for a left double-click, or when the event args carry no mouse details. The node
        ' under the pointer is found from the last UI element the mouse entered, not from the tree
        ' selection.
        If Not TypeOf e Is MouseEventArgs OrElse CType(e, MouseEventArgs).Button = MouseButtons.Left Then
            Dim lastElement As Infragistics.Win.UIElement = CType(sender, Infragistics.Win.UltraWinTree.UltraTree).UIElement.LastElementEntered
            If lastElement IsNot Nothing Then
                Dim clickedNode As Infragistics.Win.UltraWinTree.UltraTreeNode = TryCast(lastElement.GetContext(GetType(Infragistics.Win.UltraWinTree.UltraTreeNode)), Infragistics.Win.UltraWinTree.UltraTreeNode)
                If clickedNode IsNot Nothing Then
                    ' In callback mode only the clicked node is applied, and only if it holds a
                    ' Variable. Double-clicking a group therefore passes an empty list. Without a
                    ' callback, OK applies the whole tree selection.
                    If Me.m_SelectionCallback IsNot Nothing Then
                        Me.ApplyTreeSelection(clickedNode)
                    Else
                        Me.btnOk.PerformClick()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub FillTreeView()
        ' Fill the tree views
        If Me.VariableManager IsNot Nothing Then
            ' Starts at the manager's top-level children with no parent node, so they become root
            ' nodes of the tree.
            Me.InsertAllVariables(Me.VariableManager.ChildNodes, Nothing)
        End If
    End Sub

    Private Function InsertNode(newNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim shouldBeAdded As Boolean = False
        ' Dictionary.Add throws if the same component occurs twice in the hierarchy, so each
        ' component may appear only once.
        Me.m_VariableComponentNodes.Add(CType(newNode.Tag, IVariableComponent), newNode)

        If TypeOf newNode.Tag Is VariableGroup Then
            newNode.Cells("Name").Value = CType(newNode.Tag, VariableGroup).Name.Value
            newNode.Cells("Name").Appearance.Image = UIPlatforms.Common.Configuration.ObjectTree.DisplayableVariableTreeContainer.GetVariableComponentImage(CType(newNode.Tag, VariableGroup))
            ' Groups are always kept unless VariableGroup is the only selectable type; in that
            ' case the predicate, when set, decides. Only the Name cell and icon are filled for
            ' groups.
            If (Me.SelectableTypes.Count = 1 AndAlso Me.SelectableTypes.Contains(GetType(VariableGroup))) Then
                If m_SelectionPredicate IsNot Nothing Then
                    shouldBeAdded = m_SelectionPredicate(CType(newNode.Tag, IVariableComponent))
                Else
                    shouldBeAdded = True
                End If
            Else
                shouldBeAdded = True
            End If
        Else
            If TypeOf newNode.Tag Is Variable Then
                ' The variable type must be in the selectable types list.
                If Me.SelectableTypes.Count = 0 Then
                    If m_SelectionPredicate IsNot Nothing Then
                        If m_SelectionPredicate(CType(newNode.Tag, IVariableComponent)) = True Then
                            shouldBeAdded = True
                        End If
                    Else
                        shouldBeAdded = True
                    End If
                Else
                    If Me.SelectableTypes.Contains(CType(newNode.Tag, Variable).GetType()) Then
                        If m_SelectionPredicate IsNot Nothing Then
                            If m_SelectionPredicate(CType(newNode.Tag, IVariableComponent)) = True Then
                                shouldBeAdded = True
                            End If
                        Else
                            shouldBeAdded = True
                        End If
                    End If
                End If

                ' Cells are filled only for kept variables, because rejected nodes are removed by
                ' the caller straight after this returns.
                If shouldBeAdded = True Then
                    newNode.Cells("Name").Value = CType(newNode.Tag, Variable).Name.Value
                    newNode.Cells("Type").Value = CType(newNode.Tag, Variable).DisplayableValueType()
                    newNode.Cells("Value").Value = CType(newNode.Tag, Variable).ToString()
                    newNode.Cells("Description").Value = CType(newNode.Tag, Variable).Description.Value
                    ' Live variables get a separate icon so they can be told apart from plain
                    ' variables in the tree.
                    If TypeOf newNode.Tag Is ILiveVariable Then
                        newNode.Cells("Name").Appearance.Image = Braretix.Network.Win.Runtime.ResourceImageManager.GetResourceImage("LiveVariable")
                    Else
                        newNode.Cells("Name").Appearance.Image = Braretix.Network.Win.Runtime.ResourceImageManager.GetResourceImage("Variable")
                    End If
                End If
            End If
        End If
        Return shouldBeAdded
    End Function

    Private Sub InsertAllVariables(iTreeNodeCollection As Braretix.Shared.Collections.ITreeNodeCollection(Of IVariableComponent), parentNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
        For Each variableComponent As IVariableComponent In iTreeNodeCollection
            ' Create a new node in the treeView for the visible Variables.
            Dim newNode As New Infragistics.Win.UltraWinTree.UltraTreeNode()
            newNode.Tag = variableComponent
            ' The node is attached to the tree before InsertNode runs and is removed again if it
            ' is rejected.
            If parentNode Is Nothing Then
                Me.treeViewVariable.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {newNode})
            Else
                parentNode.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {newNode})
            End If

            If variableComponent.ChildNodes.Count = 0 Then
                If Not (Me.InsertNode(newNode)) Then
                    ' Remove the node is this item is not expected to be inserted.
                    newNode.Remove()
                End If
            Else
                ' Children are inserted before their parent is judged, so a group's subtree is
                ' already built when InsertNode decides on the group node itself.
                Me.InsertAllVariables(variableComponent.ChildNodes, newNode)
                If Not (Me.InsertNode(newNode)) Then
                    ' Remove the node is this item is not expected to be inserted.
                    newNode.Remove()
                End If
            End If
        Next
    End Sub

    Private Sub CreateColumnSets()
        Me.treeViewVariable.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.OutlookExpress
        Me.treeViewVariable.ColumnSettings.AutoGenerateColumnSets = False

        Me.treeViewVariable.HideSelection = False
        Me.AllowDrop = True
        ' Multi-select uses extended selection that can span different parent collections;
        ' otherwise only one node can be selected at a time.
        Me.treeViewVariable.Override.SelectionType = If(Me.MultipleSelect, Infragistics.Win.UltraWinTree.SelectType.Extended, Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag)
        Me.treeViewVariable.SelectionBehavior = If(Me.MultipleSelect, Infragistics.Win.UltraWinTree.SelectionBehavior.ExtendedAcrossCollections, Infragistics.Win.UltraWinTree.SelectionBehavior.[Default])

        Dim columnSet As New Infragistics.Win.UltraWinTree.UltraTreeColumnSet
        columnSet.AllowColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
        columnSet.Key = "Variables"
        columnSet.Columns.Add("Name")
        columnSet.Columns.Add("Type")
        columnSet.Columns.Add("Value")
        columnSet.Columns.Add("Description")

        ' Group-only mode shows just a 600-wide Name column. Otherwise the widths are 200, 100,
        ' 100 and 200. Every column keeps the label height of the first column.
        If Me.SelectableTypes.Count = 1 AndAlso Me.SelectableTypes.Contains(GetType(VariableGroup)) Then
            columnSet.Columns.Item("Name").LayoutInfo.PreferredLabelSize = New System.Drawing.Size(600, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            columnSet.Columns.Item("Type").Visible = False
            columnSet.Columns.Item("Value").Visible = False
            columnSet.Columns.Item("Description").Visible = False
        Else
            columnSet.Columns.Item("Name").LayoutInfo.PreferredLabelSize = New System.Drawing.Size(200, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            columnSet.Columns.Item("Type").LayoutInfo.PreferredLabelSize = New System.Drawing.Size(100, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            columnSet.Columns.Item("Value").LayoutInfo.PreferredLabelSize = New System.Drawing.Size(100, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            columnSet.Columns.Item("Description").LayoutInfo.PreferredLabelSize = New System.Drawing.Size(200, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        End If
        Me.treeViewVariable.ColumnSettings.RootColumnSet = columnSet
        ' The expansion indicator is drawn in the first column, Name.
        columnSet.Columns(0).CanShowExpansionIndicator = Infragistics.Win.DefaultableBoolean.[True]
    End Sub

    Private Sub RemoveAllEmptyGroups()
        ' Walks backwards so that removing a node does not shift the index of root nodes not yet
        ' visited.
        For i As Integer = Me.treeViewVariable.Nodes.Count - 1 To 0 Step -1
            Me.RemoveEmptyGroups(Me.treeViewVariable.Nodes(i))
        Next
    End Sub

    Private Sub RemoveEmptyGroups(root As Infragistics.Win.UltraWinTree.UltraTreeNode)
        If root.Nodes.Count > 0 Then
            ' Post-order and backwards: children are pruned first, so a group that held only empty
            ' groups becomes empty itself and is then removed. Example: group A holds only empty
            ' group B; B is removed, then A has no nodes and is removed too.
            For i As Integer = root.Nodes.Count - 1 To 0 Step -1
                Me.RemoveEmptyGroups(root.Nodes(i))
            Next
        End If

        ' Only group nodes are removed; a node that holds a variable stays even though it has no
        ' children.
        If TypeOf (root.Tag) Is VariableGroup AndAlso root.Nodes.Count = 0 Then
            ' Remove the group from being displaying since it does not contain any variables.
            root.Remove()
        End If
    End Sub

    Private Function ApplyTreeSelection() As Boolean
        Me.SelectedVariableComponents.Clear()

        ' Loop thru the selected nodes in the tree and add them to the selected variable list
        For Each selectedTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.treeViewVariable.SelectedNodes
            ' Nodes hidden by the filter are left out, so only what the user can see is returned.
            If TypeOf selectedTreeNode.Tag Is IVariableComponent Then
                If selectedTreeNode.Visible = True Then
                    Me.SelectedVariableComponents.Add(CType(selectedTreeNode.Tag, IVariableComponent))
                End If
            End If
        Next

        If Me.m_ValidationCallback IsNot Nothing Then
            Try
                ' If a validation method is in place, run it with the current selection.
                ' If it throws an exception, we consider that the selection could not be validated.
                Me.m_ValidationCallback.Invoke(Me.SelectedVariableComponents)
            Catch ex As Exception
                MessageBox.Show(String.Format("Invalid selection:{0}{1}", Environment.NewLine, ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End If

        ' Clear the Selection only in case the CallBack was sucessfully called.
        Me.treeViewVariable.SelectedNodes.Clear()
        If Me.m_SelectionCallback IsNot Nothing Then
            Me.m_SelectionCallback(Me.SelectedVariableComponents)
        End If

        Me.txtFilter.Focus()
        Return True
    End Function

    Private Function ApplyTreeSelection(node As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Me.SelectedVariableComponents.Clear()

        ' Unlike the parameterless overload, only a Variable is accepted here; a group node gives
        ' an empty selection that still goes through validation and the callback.
        If TypeOf node.Tag Is Variable AndAlso node.Visible = True Then
            Me.SelectedVariableComponents.Add(CType(node.Tag, IVariableComponent))
        End If

        If Me.m_ValidationCallback IsNot Nothing Then
            Try
                ' If a validation method is in place, run it with the current selection.
                ' If it throws an exception, we consider that the selection could not be validated.
                Me.m_ValidationCallback(Me.SelectedVariableComponents)
            Catch ex As Exception
                MessageBox.Show(String.Format("Invalid selection: {0}", ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End If

        ' Clear the Selection only in case the CallBack was sucessfully called.
        Me.treeViewVariable.SelectedNodes.Clear()
        If Me.m_SelectionCallback IsNot Nothing Then
            Me.m_SelectionCallback(Me.SelectedVariableComponents)
        End If

        Me.txtFilter.Focus()
        Return True
    End Function

    Private Sub txtFilter_ValueChanged(sender As Object, e As EventArgs) Handles txtFilter.ValueChanged
        ' Takes a snapshot of the selection before filtering, because the selection is cleared
        ' below and rebuilt from the nodes that are still visible.
        Dim selectedComponents As New List(Of IVariableComponent)(Me.SelectedObjects)
        Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me)
        Me.treeViewVariable.BeginUpdate()

        ' Focus and layout changes can move the caret, so its position is saved here and restored
        ' once filtering is done.
        Dim selectionStart As Int32 = Me.txtFilter.SelectionStart
        Me.FilterObjects(Me.txtFilter.Text, Me.treeViewVariable.Nodes)
        Me.treeViewVariable.SelectedNodes.Clear()

        ' Reapply the selected components.
        For Each selectedComponent As IVariableComponent In selectedComponents
            Dim correspondingNode As Infragistics.Win.UltraWinTree.UltraTreeNode = Me.GetNodeFromObject(selectedComponent)
            ' Selected components hidden by the new filter drop out of the selection; visible ones
            ' are selected again and scrolled into view.
            If correspondingNode.Visible Then
                correspondingNode.Selected = correspondingNode.Visible
                correspondingNode.BringIntoView()
            End If
        Next

        Me.treeViewVariable.EndUpdate()
        If Me.treeViewVariable.SelectedNodes.Count > 0 Then
            Me.treeViewVariable.ActiveNode = Me.treeViewVariable.SelectedNodes(0)
        End If
        Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me)
        Me.txtFilter.Focus()
        Me.txtFilter.SelectionStart = selectionStart

        ' The clear button on the right of the filter box is shown only while there is text to
        ' clear.
        Me.txtFilter.ButtonsRight(0).Visible = Not String.IsNullOrEmpty(Me.txtFilter.Text)
    End Sub

    Private Sub FilterObjects(filter As String, currentNodeCollection As Infragistics.Win.UltraWinTree.TreeNodesCollection)
        For Each currentNode As Infragistics.Win.UltraWinTree.UltraTreeNode In currentNodeCollection
            If currentNode.HasNodes Then
                ' Filter the children nodes and then derive the visibility of the current node based on the visibility of its children.
                Me.FilterObjects(filter, currentNode.Nodes)
                ' A parent stays visible if any child is visible. Its nodes are expanded only
                ' while a filter is typed, so an empty filter collapses every group back.
                currentNode.Visible = currentNode.HasVisibleNodes
                currentNode.Expanded = currentNode.Visible AndAlso Not String.IsNullOrEmpty(filter)
                If currentNode.Visible = False Then
                    ' A parent with no visible children can still be shown when its own cells
                    ' match; for groups only the Name cell is filled.
                    currentNode.Visible = IsNodeMatchingFilter(currentNode, filter)
                End If
            Else
                Dim visibility As Boolean = IsNodeMatchingFilter(currentNode, filter)
                ' For a leaf whose tag is IDisplayableObject, the result is written to that
                ' object's Visible property, not to the node.
                If TypeOf currentNode.Tag Is IDisplayableObject Then
                    CType(currentNode.Tag, IDisplayableObject).Visible = visibility
                Else
                    currentNode.Visible = visibility
                End If
            End If
        Next
    End Sub

    Private Function IsNodeMatchingFilter(node As Infragistics.Win.UltraWinTree.UltraTreeNode, filter As String) As Boolean
        Dim visibility As Boolean = False
        ' Execute the Like test under try/catch in case an invalid filter is typed in.
        Try
            ' Each of the four cells is matched case-insensitively with VB Like, using the filter
            ' wrapped in asterisks. Example: filter "Temp" becomes "*temp*", which matches the
            ' name "RoomTemp". An empty filter becomes "**", which matches everything. Since ? and
            ' # in the filter act as Like wildcards, they can match more than the literal text.
            visibility = node.Cells("Name").Text.ToLower Like ("*" & filter & "*").ToLower()
            visibility = visibility OrElse (node.Cells("Type").Text.ToLower Like ("*" & filter & "*").ToLower())
            visibility = visibility OrElse (node.Cells("Value").Text.ToLower Like ("*" & filter & "*").ToLower())
            visibility = visibility OrElse (node.Cells("Description").Text.ToLower Like ("*" & filter & "*").ToLower())
        Catch
        End Try
        Return visibility
    End Function

    Private Function GetNodeFromObject(obj As IVariableComponent) As Infragistics.Win.UltraWinTree.UltraTreeNode
        If obj Is Nothing Then
            Return Nothing
        End If
        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = Nothing
        ' Returns Nothing for a null component or one that has no node in the map.
        Me.m_VariableComponentNodes.TryGetValue(obj, node)
        Return node
    End Function
End Class
End Namespace
