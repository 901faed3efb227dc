Imports Braretix.Gpl.Model.CustomEnumerations
Imports Infragistics.Win.UltraWinTree
Imports System.ComponentModel

Namespace UIPlatforms

  ''' <summary>
''' Represents an Enumeration Selector control. This control encapsulates an <see cref="UltraTree" />
''' and should be use to load and select Enumerations from an <see cref="IEnumerationManager" />.
''' </summary>
  Public Class EnumerationSelector
    Inherits UltraTree

    Private m_Application As GplApplication
    Private m_SelectedEnumeration As Enumeration

    Public Sub New()
      Dim resources As System.ComponentModel.ComponentResourceManager = New ComponentResourceManager(GetType(EnumerationSelector))

      ' Runs whatever the shared customizable property manager has registered as "Tree" against
      ' this control, with no arguments.
      Braretix.Shared.Runtime.CustomizablePropertyManager.InvokeMethod("Tree", Me, New Object() {})
    End Sub


    ''' <summary>
    ''' Gets or sets the application object that this selector should be working with.
    ''' </summary>
    Public Property Application As GplApplication
      Get
        Return m_Application
      End Get
      Set
        m_Application = Value
      End Set
    End Property


    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property SelectedEnumeration As Enumeration
      Get
        ' Only the first selected node counts; a selected group or manager node gives Nothing
        ' here.
        If SelectedNodes.Count = 0 Then Return Nothing
        If TypeOf SelectedNodes(0).Tag Is Enumeration Then
          Return DirectCast(SelectedNodes(0).Tag, Enumeration)
        Else
          Return Nothing
        End If
      End Get
    End Property


    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property SelectedEnumerationContainer As IEnumerationContainer
      Get
        If SelectedNodes.Count = 0 Then
          Return Nothing
        ElseIf TypeOf SelectedNodes(0).Tag Is IEnumerationContainer Then
          Return CType(SelectedNodes(0).Tag, IEnumerationContainer)
        ElseIf TypeOf SelectedNodes(0).Tag Is Enumeration Then
          ' An enumeration node is read as sitting directly under its container; its parent's tag
          ' is cast without a type check.
          Return CType(SelectedNodes(0).Parent.Tag, IEnumerationContainer)
        Else
          Return Nothing
        End If
      End Get
    End Property


    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property SelectedEnumerationManager As IEnumerationManager
      Get
        If SelectedNodes.Count = 0 Then
          Return Nothing
        Else
          ' The root node's tag is cast without a check; LoadTreeView only puts manager nodes at
          ' the top level, and any other root tag throws.
          Return CType(SelectedNodes(0).RootNode.Tag, IEnumerationManager)
        End If
      End Get
    End Property

    ''' <summary>
    ''' Gets the selected Node in the tree. If nothing is selected, this will return Nothing.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property SelectedNode As UltraTreeNode
      Get
        If SelectedNodes.Count = 0 Then
          Return Nothing
        Else
          Return SelectedNodes(0)
        End If
      End Get
    End Property

    ''' <summary>
    ''' Children are loaded lazily on the first expand; the HasNodes check keeps a second expand
    ''' from adding the same children again.
    ''' </summary>
    Protected Overrides Sub OnBeforeExpand(e As CancelableNodeEventArgs)
      MyBase.OnBeforeExpand(e)

      If Not e.TreeNode.HasNodes Then
        ExpandBranchOfTreeView(e.TreeNode)
      End If
    End Sub

    ''' <summary>
    ''' A right click selects the node under the pointer before the base handler runs, so later
    ''' handling sees it as selected. A click on empty space leaves nothing selected and no active
    ''' node.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      If e.Button = MouseButtons.Right Then
        Dim clickedNode As UltraTreeNode = Me.GetNodeFromPoint(e.Location)

        SelectedNodes.Clear()

        If clickedNode IsNot Nothing Then clickedNode.Selected = True

        Me.ActiveNode = clickedNode
      End If

      MyBase.OnMouseDown(e)
    End Sub


    ''' <summary>
    ''' Loads the Enumeration Manager from the device platform.
    ''' </summary>
    Public Sub LoadTreeView()
      LoadTreeView(m_Application.DevicePlatform.GetEnumerationManagers(m_Application.ProjectManager.Project))
    End Sub


    ''' <summary>
    ''' Loads the Enumeration Manager added to the device platform or specified through the managerList.
    ''' </summary>
    ''' <param name="managerList">The list of managers to load in the tree.</param>
    Public Sub LoadTreeView(managerList As List(Of IEnumerationManager))
      ' Only manager nodes are built here; groups and enumerations are added when a manager is
      ' expanded.
      Nodes.Clear()
      BeginUpdate()

      Height = 200

      For Each manager As IEnumerationManager In managerList
        AddManagerToTreeView(manager)
      Next

      ' Sorting is set on the tree-wide override, so every level, including nodes added later, is
      ' ordered ascending by text.
      Override.Sort = SortType.Ascending

      EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds the Enumeration Manager.
    ''' </summary>
    Private Sub AddManagerToTreeView(manager As IEnumerationManager)
      Dim managerNode As New UltraTreeNode()

      managerNode.Tag = manager

      managerNode.Text = manager.ManagerName
      managerNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))
      ' CheckOnExpand shows the expander before any children exist and hides it if expanding finds
      ' none.
      managerNode.Override.ShowExpansionIndicator = ShowExpansionIndicator.CheckOnExpand
      Nodes.Add(managerNode)
    End Sub

    ''' <param name="groupCollection">The enumeration group collection.</param>
    ''' <param name="node">The parent node.</param>
    Private Sub AddGroupsToTreeView(groupCollection As EnumerationGroupCollection, node As UltraTreeNode)
      ' Each group's contents are added as soon as the group is, so expanding a manager builds its
      ' whole subtree at once.
      Dim groupNode As UltraTreeNode
      For Each group As EnumerationGroup In groupCollection
        groupNode = New UltraTreeNode()
        groupNode.Tag = group
        groupNode.Text = group.Name
        groupNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))
        groupNode.Override.ShowExpansionIndicator = ShowExpansionIndicator.CheckOnExpand
        node.Nodes.Add(groupNode)

        Dim elementContainer As IEnumerationContainer = group
        If elementContainer Is Nothing Then
          Return
        End If

        AddContainerElementsToTreeView(elementContainer, groupNode)
      Next
    End Sub


    ''' <param name="enumerationCollection">The enumeration collection.</param>
    ''' <param name="node">The parent node.</param>
    Private Sub AddEnumerationsToTreeView(enumerationCollection As EnumerationCollection, node As UltraTreeNode)
      For Each currentEnumeration As Enumeration In enumerationCollection
        AddNewEnumerationToTreeView(currentEnumeration, node, False)
      Next
    End Sub


    ''' <summary>
    ''' Adds a new <see cref="Enumeration" /> to the tree view. If the e<c>autoSelect</c> is True, 
    ''' the enumeration node will also be selected.
    ''' </summary>
    ''' <param name="enumeration">The enumeration to add to the tree view.</param>
    ''' <param name="node">The parent node.</param>
    ''' <param name="autoSelect">If True, this new element will also be selected in the tree view.</param>
    Public Function AddNewEnumerationToTreeView(enumeration As Enumeration, node As UltraTreeNode, autoSelect As Boolean) As UltraTreeNode
      Dim enumNode As New UltraTreeNode()
      enumNode.Tag = enumeration

      enumNode.Text = enumeration.Name

      ' When the given node is not a container, for example an enumeration, the new node goes one
      ' level up and becomes its sibling.
      If Not TypeOf node.Tag Is IEnumerationContainer Then
        node = node.Parent
      End If

      ' A container that has not been loaded yet gets its existing contents first, so expanding it
      ' later still shows them. Only a new enumeration, which is selected, does so: the load itself
      ' adds the contents with autoSelect False.
      If autoSelect AndAlso Not node.HasNodes Then
        ExpandBranchOfTreeView(node)
        For Each childNode As UltraTreeNode In node.Nodes
          If childNode.Tag Is enumeration Then
            enumNode = childNode
            Exit For
          End If
        Next
      End If

      If enumNode.Parent Is Nothing Then node.Nodes.Add(enumNode)

      If autoSelect Then
        SelectedNodes.Clear()
        enumNode.Selected = True
        ActiveNode = enumNode
      End If

      Return enumNode
    End Function

    Public Sub AddContainerElementsToTreeView(container As IEnumerationContainer, node As UltraTreeNode)
      AddGroupsToTreeView(container.Groups, node)
      ' Groups are passed on without a Nothing check; only Enumerations may be Nothing.
      If container.Enumerations IsNot Nothing Then
        AddEnumerationsToTreeView(container.Enumerations, node)
      End If
    End Sub

    ''' <summary>
    ''' Loads enumeration and group nodes and selects an enumeration node.
    ''' </summary>
    ''' <param name="enumeration">The enumeration to select.</param>
    Public Sub FindAndLoadEnumerationInTreeView(enumeration As Enumeration)

      ' Every manager's contents are loaded, unless already present, before searching. The loop
      ' stops at the first top-level node whose tag is not a container.
      For Each manager As UltraTreeNode In Nodes
        Dim container As IEnumerationContainer = TryCast(manager.Tag, IEnumerationContainer)
        If container Is Nothing Then
          Exit For
        Else
          If Not manager.HasNodes Then
            AddContainerElementsToTreeView(container, manager)
          End If

          If TypeOf container Is IEnumerationManager Then
            ' Only managers that resolve the key are searched in the tree.
            Dim currentEnumeration As Enumeration = CType(container, IEnumerationManager).GetEnumerationFromKey(enumeration.Key)
            If currentEnumeration IsNot Nothing Then
              FindEnumerationInTreeView(enumeration, manager)
            End If
          End If
        End If
      Next
    End Sub

    ''' <param name="enumeration">The enumeration to select.</param>
    ''' <param name="node">The parent node.</param>
    Private Sub FindEnumerationInTreeView(enumeration As Enumeration, node As UltraTreeNode)
      For Each currentNode As UltraTreeNode In node.Nodes
        ' Nodes with children are searched recursively and never compared themselves; only leaf
        ' nodes tagged with an enumeration are matched.
        If currentNode.HasNodes Then
          FindEnumerationInTreeView(enumeration, currentNode)
        ElseIf TypeOf currentNode.Tag Is Enumeration Then
          ' Keys match case-insensitively under the invariant culture.
          If String.Equals(CType(currentNode.Tag, Enumeration).Key, enumeration.Key, StringComparison.InvariantCultureIgnoreCase) Then
            currentNode.ExpandAll()
            currentNode.BringIntoView()
            currentNode.Selected = True
            ' Return ends only this level; callers higher up keep scanning their remaining nodes.
            Return
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Expands a branch of the tree.
    ''' </summary>
    ''' <param name="branchNode">The node to expand.</param>
    Public Sub ExpandBranchOfTreeView(branchNode As UltraTreeNode)

      Dim container As IEnumerationContainer = TryCast(branchNode.Tag, IEnumerationContainer)

      If container IsNot Nothing Then
        AddContainerElementsToTreeView(container, branchNode)
      End If
    End Sub

    ''' <summary>
    ''' Gets the user editable <see cref="CustomEnumerationManager" /> in the treeview.
    ''' </summary>
    ''' <returns> The custom enumeration if found, otherwise Nothing. </returns>
    Public Function GetCustomEnumerationManager() As CustomEnumerationManager
      ' Returns the first manager that is not read-only. The cast throws if that manager is not a
      ' CustomEnumerationManager.
      For Each firstLevelNode As UltraTreeNode In Nodes
        If Not CType(firstLevelNode.RootNode.Tag, IEnumerationManager).IsReadOnly Then 'B3F, be sure it is a custom or user modifiable enumeration manager
          Return CType(firstLevelNode.RootNode.Tag, CustomEnumerationManager)
        End If
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' Gets the first enumeration container (custom, restricted or fixed in this case) in the treeview.
    ''' </summary>
    ''' <returns> The container node, if found, otherwise Nothing. </returns>
    Public Function GetCustomEnumerationContainer() As UltraTreeNode
      For Each firstLevelNode As UltraTreeNode In Nodes
        ' Same test as GetCustomEnumerationManager, but returns the top-level node instead of its
        ' manager.
        If TypeOf firstLevelNode.Tag Is IEnumerationContainer AndAlso Not CType(firstLevelNode.RootNode.Tag, IEnumerationManager).IsReadOnly Then
          Return firstLevelNode 'B3F: be sure it is a custom or user modifiable enumeration manager
        End If
      Next
      Return Nothing
    End Function

  End Class
End Namespace
