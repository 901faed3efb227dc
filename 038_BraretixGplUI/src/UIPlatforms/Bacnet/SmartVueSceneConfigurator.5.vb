' Drives the scene configurator's navigation tree and keeps it in step with the scene manager's
' model. Selecting one node picks the editor view shown in the tab control. Model events add or
' remove tree nodes, and each node is tied to its model object through its Tag, which is matched
' by reference. Drag and drop runs in three steps: SelectionDragStart checks the source, DragOver
' checks the target and sets the draw filter's highlight, and DragDrop reads that highlight to
' move the scene in the model. Handlers attached when registers and enumerations are added are
' detached again when they are removed.
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Win.Controls
Imports IG = Infragistics.Win.UltraWinTree

Namespace UIPlatforms.Bacnet
  Partial Public Class SmartVueSceneConfigurator
    Inherits Win.Controls.ScalableUserControl

    ' Limit the number of possible selection when the user has selected a Enum

#Region "Treeview events methods"

    ''' <summary>
    ''' Shows the editor view that matches the newly selected node, or clears the tab selection when
    ''' zero or several nodes are selected.
    ''' </summary>
    Private Sub utwMenu_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles utwMenu.AfterSelect
      If e.NewSelections.Count = 1 Then

        ' Entities are compiled before any view is built, so each view starts from freshly
        ' compiled data.
        CompileEntities()

        LayoutLogic.SuspendLayout(Me)
        ' The flag stays True only while the chosen view is being initialised and is cleared right
        ' after the Select Case.
        m_InitializingControls = True

        ' Select Case True takes the first Case that holds, so order matters. Root scene nodes
        ' carry both a reserved key and a SmartVueScene Tag; because the key test comes first,
        ' they open the all-scenes view rather than the single-scene view.
        Select Case True

          ' Scene section root selected
          Case e.NewSelections(0).Key = "Scenes" OrElse
                                         e.NewSelections(0).Key = "MainRollingScenes" OrElse
                                         e.NewSelections(0).Key = "QuickEditScenes" OrElse
                                         e.NewSelections(0).Key = "MenuScenes" OrElse
                                         e.NewSelections(0).Key = "AdvancedMenuScenes"
            InitializeAllScenesView(e.NewSelections(0).Key)

          ' Scene section scene selected
          Case TypeOf e.NewSelections(0).Tag Is Model.Configuration.Common.SmartVueScene
            InitializeSceneView(e.NewSelections(0).Tag)

          ' Register section register selected
          Case TypeOf e.NewSelections(0).Tag Is Model.Configuration.Common.SmartVueRegister
            InitializeRegisterView(e.NewSelections(0).Tag)

          ' Enumeration section enumeration selected
          Case TypeOf e.NewSelections(0).Tag Is Model.Configuration.Common.SmartVueEnumeration
            InitializeEnumerationView(e.NewSelections(0).Tag)

          ' Condition section condition selected
          Case TypeOf e.NewSelections(0).Tag Is Model.Configuration.Common.SmartVueCondition
            InitializeConditionView(e.NewSelections(0).Tag)

          ' Template section template selected
          Case TypeOf e.NewSelections(0).Tag Is Model.Configuration.Common.SmartVueTemplate
            InitializeTemplateView(e.NewSelections(0).Tag)

          ' Shared resources per module selected on module info nodes
          Case TypeOf e.NewSelections(0).Tag Is Model.Configuration.Bacnet.BacnetSmartVueModuleResource
            ' This case comes before the SmartVueResource case, so a tag that matches both types
            ' opens the module view, which also receives the node key.
            InitializeModuleOptionsView(e.NewSelections(0).Tag, e.NewSelections(0).Key)

          ' Shared resources selected on global system options
          Case TypeOf e.NewSelections(0).Tag Is Model.Configuration.Bacnet.SmartVueResource
            InitializeSharedOptionsView(e.NewSelections(0).Tag)

          ' show all registers for all scenes
          Case e.NewSelections(0).Key = "Registers" OrElse
                                         e.NewSelections(0).Key = "StandardRegisters" OrElse
                                         e.NewSelections(0).Key = "SharedRegisters"
            InitializeAllRegistersView(e.NewSelections(0).Key)

          ' show all conditions for all scenes
          Case e.NewSelections(0).Key = "Conditions"
            InitializeAllConditionsView()

          ' Enumerations node selected
          Case e.NewSelections(0).Key = "Enumerations"
            InitializeAllEnumerationsView()

          Case e.NewSelections(0).Key = "CompilationErrors"
            InitializeErrorsView()

          Case Else
            utabMain.SelectedTab = Nothing

        End Select

        m_InitializingControls = False

        ' Runs after the flag is cleared and before layout resumes, so visibility is set from the
        ' controls the chosen view has just shown or hidden.
        Network.Win.ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(utabMain)

        LayoutLogic.ResumeLayout(Me)

      Else
        utabMain.SelectedTab = Nothing
      End If


    End Sub

    ''' <summary>
    ''' On a right click, the node under the cursor is selected, but only if it is not already
    ''' selected. Right-clicking inside an existing multi-selection therefore keeps the whole
    ''' selection.
    ''' </summary>
    Private Sub utwMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utwMenu.MouseDown
      ' Allow choose a root node or a node with parent ...
      If e.Button = Windows.Forms.MouseButtons.Right Then
        Dim selectedNode As IG.UltraTreeNode
        selectedNode = utwMenu.GetNodeFromPoint(e.Location)
        If Not selectedNode Is Nothing AndAlso Not utwMenu.SelectedNodes.Contains(selectedNode) Then
          utwMenu.SelectedNodes.Clear()
          selectedNode.Selected = True
        End If
      End If
    End Sub

    ''' <summary>
    ''' Add a new structure branch to the view
    ''' </summary>
    ''' <param name="smartVueObject">Any object inherited by common.ModuleInfoObjectBase</param>
    ''' <param name="parentNode">UltraTreeNode</param>
    ''' <param name="selectNode">Boolean</param>
    ''' <param name="invokeBeginEdit">Boolean</param>
    Private Sub AddItemIntoView(ByVal smartVueObject As Model.Configuration.Common.ISmartVueEntity, ByVal parentNode As IG.UltraTreeNode, ByVal index As Integer, ByVal selectNode As Boolean, ByVal invokeBeginEdit As Boolean)

      ' An index of -1 appends the node at the end; any other index inserts it at that position
      ' among its siblings.
      Dim newNode As IG.UltraTreeNode

      ' Insert node at the index if index >= 0
      If index = -1 Then
        newNode = parentNode.Nodes.Add("", smartVueObject.Name.Value)
      Else
        newNode = parentNode.Nodes.Insert(index, "", smartVueObject.Name.Value)
      End If

      ' Root scene reserved name
      If parentNode.Key = "Scenes" Then

        ' set as non editable
        newNode.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.False

        ' set reserved key for each root scene
        If smartVueObject Is m_SceneManager.RootScenes(0) Then
          ' Root scenes are told apart by their position in RootScenes, compared by reference.
          ' Their reserved keys are the ones the AfterSelect handler matches to open the
          ' all-scenes view.
          newNode.Key = "MainRollingScenes"
        ElseIf smartVueObject Is m_SceneManager.RootScenes(1) Then
          newNode.Key = "QuickEditScenes"
        ElseIf smartVueObject Is m_SceneManager.RootScenes(2) Then
          newNode.Key = "MenuScenes"
        ElseIf smartVueObject Is m_SceneManager.RootScenes(3) Then
          newNode.Key = "AdvancedMenuScenes"
        End If

      End If

      ' The parent is expanded so that the new node is visible.
      parentNode.Expanded = True

      ' The Tag is the link that GetAssociatedTreeNode later uses to find this node again.
      newNode.Tag = smartVueObject

      newNode.Override.NodeAppearance.Image = GetNodeImage(smartVueObject)

      ' Clearing the selection first makes the new node the only selected one, so AfterSelect sees
      ' a single selection and opens its view.
      If selectNode Then
        utwMenu.SelectedNodes.Clear()
        newNode.Selected = True
        utwMenu.ActiveNode = newNode
      End If

      If invokeBeginEdit Then
        newNode.BeginEdit()
      End If

      ' sort the children based on their names
      SortTreeNodeCollection(newNode, IG.SortType.Ascending)

    End Sub

    ''' <summary>
    ''' Scenes without a parent get an image that depends on their Section. Child scenes of type
    ''' Submenu or Enumeration share the sub-menu image, and every other child scene gets the plain
    ''' scene image. Registers, enumerations and conditions each get their own image.
    ''' </summary>
    Private Function GetNodeImage(smartVueObject As Model.Configuration.Common.ISmartVueEntity) As NodeImage
      Dim image As NodeImage

      Select Case True

        Case TypeOf smartVueObject Is Model.Configuration.Common.SmartVueScene
          If CType(smartVueObject, Model.Configuration.Common.SmartVueScene).ParentScene Is Nothing Then
            Select Case CType(smartVueObject, Model.Configuration.Common.SmartVueScene).Section
              Case Model.Configuration.Common.SmartVueSceneSection.MainRollingScenes
                image = NodeImage.MainRolling
              Case Model.Configuration.Common.SmartVueSceneSection.QuickEdit
                image = NodeImage.QuikEdit
              Case Model.Configuration.Common.SmartVueSceneSection.MenuScenes
                image = NodeImage.Menu
              Case Model.Configuration.Common.SmartVueSceneSection.AdvancedMenuScenes
                image = NodeImage.AdvancedMenu
            End Select
          Else
            If CType(smartVueObject, Model.Configuration.Common.SmartVueScene).SceneType = Model.Configuration.Common.SmartVueSceneType.Submenu OrElse
               CType(smartVueObject, Model.Configuration.Common.SmartVueScene).SceneType = Model.Configuration.Common.SmartVueSceneType.Enumeration Then
              image = NodeImage.SubMenu
            Else
              image = NodeImage.Scene
            End If
          End If

        Case TypeOf smartVueObject Is Model.Configuration.Common.SmartVueRegister
          image = NodeImage.Register

        Case TypeOf smartVueObject Is Model.Configuration.Common.SmartVueEnumeration
          image = NodeImage.Enumeration

        Case TypeOf smartVueObject Is Model.Configuration.Common.SmartVueCondition
          image = NodeImage.Condition

      End Select

      Return image
    End Function

    ''' <summary>
    ''' Remove one structure item from the view
    ''' </summary>
    ''' <param name="smartVueObject">Any object inherited by common.ModuleInfoObjectBase</param>
    Private Sub RemoveItemFromView(ByVal smartVueObject As Model.Configuration.Common.ISmartVueEntity)

      ' The whole tree is searched from the root, because the caller has only the model object and
      ' not its node.
      Dim oldNode As IG.UltraTreeNode

      ' search the current node
      oldNode = GetAssociatedTreeNode(Nothing, smartVueObject)
      If Not oldNode Is Nothing Then
        oldNode.Remove()
        ' The tab selection is cleared because the view on screen may have belonged to the removed
        ' node.
        utabMain.SelectedTab = Nothing
      End If

    End Sub

    ''' <summary>
    ''' Return the node associated to the object
    ''' </summary>
    ''' <param name="fromNode">IG.UltraTreeNode: node to search (nothing for all)</param>
    ''' <param name="smartVueObject">Model.Configuration.Common.ISmartVueEntity: object to search for</param>
    Private Function GetAssociatedTreeNode(ByVal fromNode As IG.UltraTreeNode, ByVal smartVueObject As Model.Configuration.Common.ISmartVueEntity) As IG.UltraTreeNode
      ' Searches depth first in pre-order and compares each Tag by reference. It returns the first
      ' match, or Nothing if no node in the subtree holds the object. Passing Nothing as fromNode
      ' searches the whole tree, and the cost grows with the number of nodes.
      Dim children As IG.TreeNodesCollection

      ' for subnodes
      If fromNode Is Nothing Then
        children = utwMenu.Nodes
      Else
        children = fromNode.Nodes
      End If

      For Each node As IG.UltraTreeNode In children
        If node.Tag Is smartVueObject Then
          Return node
        End If

        Dim nextTreeNodeFound As IG.UltraTreeNode = GetAssociatedTreeNode(node, smartVueObject)
        If Not nextTreeNodeFound Is Nothing Then
          Return nextTreeNodeFound
        End If
      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' Sort the collection of nodes in the tree for the node
    ''' </summary>
    ''' <param name="node">TreeNode: collection of node to sort</param>
    ''' <param name="sort">Infragistics.Win.UltraWinTree.SortType: order for sort</param>
    Private Sub SortTreeNodeCollection(ByVal node As IG.UltraTreeNode, ByVal sort As IG.SortType)

      ' Only non-scene entities are sorted, so scene nodes keep the order of the model's
      ' ChildrenScenes. The sort is applied to the node's sibling collection, not to its children.
      If TypeOf node.Tag Is Model.Configuration.Common.ISmartVueEntity AndAlso
         Not TypeOf node.Tag Is Model.Configuration.Common.SmartVueScene Then
        utwMenu.BeginUpdate()
        node.ParentNodesCollection.Override.Sort = sort
        utwMenu.RefreshSort(node.ParentNodesCollection)
        ' Sorting can move the node, so it is scrolled back into view afterwards.
        node.BringIntoView()
        utwMenu.EndUpdate()
      End If

    End Sub

#End Region

    ''' <summary>
    ''' Finds the first entry whose value equals currentName, ignoring case, and replaces that value
    ''' with newName. For example, an entry holding "Temp" renamed from "TEMP" to "Temp2" becomes
    ''' "Temp2". Returning right after the write ends the loop, so enumeration never continues over
    ''' the changed collection.
    ''' </summary>
    Private Sub UpdateRegisterNameChanges(ByVal currentName As String, ByVal newName As String)
      For Each versionEntry As KeyValuePair(Of String, String) In m_RegisterNameChanges
        If String.Equals(versionEntry.Value, currentName, StringComparison.InvariantCultureIgnoreCase) Then
          m_RegisterNameChanges(versionEntry.Key) = newName
          m_RegisterNamesHasChanged = True
          Return
        End If
      Next
    End Sub

    ' Manage Drag and drop events
    Private Sub utwMenu_SelectionDragStart(sender As Object, e As EventArgs) Handles utwMenu.SelectionDragStart
      ' Only browse a scene which depends of an scene can be drag to change it's location
      If utwMenu.SelectedNodes.Count = 1 AndAlso IsObjectValidForMove(utwMenu.SelectedNodes(0).Tag) Then
        ' Only a single selected scene that has a parent, and whose parent is not an Enumeration,
        ' can be dragged. Root scenes and items of enumeration scenes stay fixed.
        utwMenu.DoDragDrop(utwMenu.SelectedNodes(0), DragDropEffects.Move Or DragDropEffects.Copy)
      End If
    End Sub

    Private Sub utwMenu_DragOver(sender As Object, e As DragEventArgs) Handles utwMenu.DragOver
      ' A drop is refused unless the dragged data is a tree node that holds a scene.
      If Not e.Data.GetDataPresent(GetType(IG.UltraTreeNode)) OrElse Not TypeOf CType(e.Data.GetData(GetType(IG.UltraTreeNode)), IG.UltraTreeNode).Tag Is Model.Configuration.Common.SmartVueScene Then
        e.Effect = DragDropEffects.None
        m_DrawFilter.ClearDropHighlight()
      Else
        Dim p As Point = Me.PointToClient(New Point(e.X, e.Y))
        Dim targetNode As IG.UltraTreeNode

        targetNode = utwMenu.GetNodeFromPoint(p)

        ' The target must be a child scene whose parent is not an Enumeration.
        If targetNode Is Nothing OrElse
           Not TypeOf targetNode.Tag Is Model.Configuration.Common.SmartVueScene OrElse
           CType(targetNode.Tag, Model.Configuration.Common.SmartVueScene).ParentScene Is Nothing OrElse
           (Not CType(targetNode.Tag, Model.Configuration.Common.SmartVueScene).ParentScene Is Nothing AndAlso CType(targetNode.Tag, Model.Configuration.Common.SmartVueScene).ParentScene.SceneType = Model.Configuration.Common.SmartVueSceneType.Enumeration) Then
          e.Effect = DragDropEffects.None
          m_DrawFilter.ClearDropHighlight()
        ElseIf CType(CType(e.Data.GetData(GetType(IG.UltraTreeNode)), IG.UltraTreeNode).Tag, Model.Configuration.Common.SmartVueScene).Section = CType(targetNode.Tag, Model.Configuration.Common.SmartVueScene).Section AndAlso
               Not IsAnyParentSelected(targetNode) Then
          e.Effect = DragDropEffects.Move
          m_DrawFilter.SetDropHighlightNode(targetNode, p)
        Else
          e.Effect = DragDropEffects.None
          m_DrawFilter.ClearDropHighlight()
        End If
      End If
    End Sub

    Private Sub utwMenu_DragDrop(sender As Object, e As DragEventArgs) Handles utwMenu.DragDrop
      ' The target comes from the draw filter's highlight node and drop position, which DragOver
      ' set. A drop onto the dragged node itself is ignored.
      If (e.Effect And DragDropEffects.Move) = DragDropEffects.Move Then
        Dim draggedScene As Model.Configuration.Common.SmartVueScene

        draggedScene = CType(utwMenu.SelectedNodes(0).Tag, Model.Configuration.Common.SmartVueScene)

        If Not draggedScene Is Nothing AndAlso
           Not m_DrawFilter.DropHightLightNode Is Nothing AndAlso
           Not m_DrawFilter.DropHightLightNode Is utwMenu.SelectedNodes(0) Then

          Dim targetScene As Model.Configuration.Common.SmartVueScene
          targetScene = CType(m_DrawFilter.DropHightLightNode.Tag, Model.Configuration.Common.SmartVueScene)

          utwMenu.BeginUpdate()
          ' SceneManager_SceneAdded passes this flag on, so with it False a node re-added during
          ' the move does not open its label editor. Finally restores it even if the move throws.
          m_InvokeBeginEdit = False
          Try
            Select Case m_DrawFilter.DropLinePosition
              Case DropLinePosition.AboveNode
                ' The index is read after the removal, so it stays correct when both scenes share
                ' a parent. For example, with children A, B, C and A dropped below C: removing A
                ' leaves B, C, IndexOf(C) is 1, and inserting at 2 gives B, C, A.
                draggedScene.Remove()
                targetScene.ParentScene.ChildrenScenes.Insert(targetScene.ParentScene.ChildrenScenes.IndexOf(targetScene), draggedScene)
              Case DropLinePosition.BelowNode
                draggedScene.Remove()
                targetScene.ParentScene.ChildrenScenes.Insert(targetScene.ParentScene.ChildrenScenes.IndexOf(targetScene) + 1, draggedScene)
              Case DropLinePosition.OnNode
                draggedScene.Remove()
                targetScene.ChildrenScenes.Add(draggedScene)
            End Select
          Finally
            m_InvokeBeginEdit = True
            utwMenu.EndUpdate()
          End Try
        End If
      End If
      ' The highlight is cleared on every drop, whether or not anything moved.
      m_DrawFilter.ClearDropHighlight()
    End Sub

    Private Sub utwMenu_DragLeave(sender As Object, e As EventArgs) Handles utwMenu.DragLeave
      m_DrawFilter.ClearDropHighlight()
    End Sub

    Private Function IsObjectValidForMove(obj As Object) As Boolean
      If TypeOf obj Is Model.Configuration.Common.SmartVueScene Then
        Return TypeOf obj Is Model.Configuration.Common.SmartVueScene AndAlso
               Not CType(obj, Model.Configuration.Common.SmartVueScene).ParentScene Is Nothing AndAlso
               CType(obj, Model.Configuration.Common.SmartVueScene).ParentScene.SceneType <> Model.Configuration.Common.SmartVueSceneType.Enumeration
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Repaints the tree whenever the draw filter's highlight changes.
    ''' </summary>
    Private Sub m_DrawFilter_Invalidate(sender As Object, e As EventArgs) Handles m_DrawFilter.Invalidate
      utwMenu.Invalidate()
    End Sub

    ''' <summary>
    ''' Root scenes accept only a drop onto the node, submenus accept every position, and all other
    ''' nodes accept only above or below. Edge sensitivity is a third of the selected node's height
    ''' when dropping onto a node is possible, and half otherwise. For a 30-pixel node that gives 10
    ''' and 15 pixels.
    ''' </summary>
    Private Sub m_DrawFilter_QueryStateAllowedForNode(sender As Object, e As TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode
      If TypeOf e.Node.Tag Is Model.Configuration.Common.SmartVueScene AndAlso _
         (CType(e.Node.Tag, Model.Configuration.Common.SmartVueScene).ParentScene Is Nothing OrElse
         CType(e.Node.Tag, Model.Configuration.Common.SmartVueScene).SceneType = Model.Configuration.Common.SmartVueSceneType.Submenu) Then
        m_DrawFilter.EdgeSensitivity = utwMenu.SelectedNodes(0).Bounds.Height / 3
        e.StatesAllowed = IIf(CType(e.Node.Tag, Model.Configuration.Common.SmartVueScene).ParentScene Is Nothing, DropLinePosition.OnNode, DropLinePosition.All)
      Else
        e.StatesAllowed = DropLinePosition.AboveNode Or DropLinePosition.BelowNode
        m_DrawFilter.EdgeSensitivity = utwMenu.SelectedNodes(0).Bounds.Height / 2
      End If
    End Sub

    ''' <summary>
    ''' Walks up the ancestors and stops at the first selected one. A root node has no parent, so it
    ''' returns False.
    ''' </summary>
    Private Function IsAnyParentSelected(ByVal node As IG.UltraTreeNode) As Boolean
      Dim parentNode As IG.UltraTreeNode

      Dim result As Boolean = False
      parentNode = node.Parent
      While parentNode IsNot Nothing
        If parentNode.Selected Then
          result = True
          Exit While
        End If
        parentNode = parentNode.Parent
      End While

      Return result
    End Function

#Region "SceneManager events methods"

    Private Sub SceneManager_SceneAdded(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueSceneEventArgs) Handles m_SceneManager.SceneAdded
      ' The node is placed at the scene's index in its parent's ChildrenScenes, so tree order
      ' follows model order. The scene must have a ParentScene, and that parent must already have
      ' a node.
      AddSceneBranch(e.Scene, GetAssociatedTreeNode(Nothing, e.Scene.ParentScene), e.Scene.ParentScene.ChildrenScenes.IndexOf(e.Scene), m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_SceneRemoved(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueSceneEventArgs) Handles m_SceneManager.SceneRemoved
      ' Handlers are detached before the node is removed.
      RemoveSceneHandlers(e.Scene)
      RemoveItemFromView(e.Scene)
    End Sub

    Private Sub SceneManager_RegisterAdded(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterAdded

      ' Default registers get no handlers, either here or in RegisterRemoved, so the two methods
      ' stay symmetric.
      If Not e.Register.IsDefaultRegister Then
        If TypeOf e.Register Is Model.Configuration.Common.SmartVueEnumRegister Then
          AddHandler CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged
          If CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).IsIconRegister Then
            ' Changes to both the start base icon and the offset are sent to the same icon
            ' handler.
            AddHandler CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
            AddHandler CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
          End If
        End If

        Dim di As Model.Configuration.Bacnet.SmartVueBindingInfo

        di = Me.GetRegisterBindingInfo(e.Register)
        If Not di Is Nothing Then
          AddHandler di.NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
        End If
      End If


      Dim parentNode As IG.UltraTreeNode

      ' Add the new register to the subnode of its section
      parentNode = CType(IIf(e.Register.Section = Model.Configuration.Common.SmartVueRegisterSection.ConstantRegisters,
                  utwMenu.Nodes.Item("Registers").Nodes.Item("StandardRegisters"),
                  utwMenu.Nodes.Item("Registers").Nodes.Item("SharedRegisters")), IG.UltraTreeNode)

      AddItemIntoView(e.Register, parentNode, -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_RegisterRemoved(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterRemoved
      If Not e.Register.IsDefaultRegister Then
        If TypeOf e.Register Is Model.Configuration.Common.SmartVueEnumRegister Then
          ' Removes exactly the handlers that RegisterAdded attached, so a removed register keeps
          ' no links back to this control.
          RemoveHandler CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged
          If CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).IsIconRegister Then
            RemoveHandler CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
            RemoveHandler CType(e.Register, Model.Configuration.Common.SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
          End If
        End If

        Dim di As Model.Configuration.Bacnet.SmartVueBindingInfo

        di = Me.GetRegisterBindingInfo(e.Register)            ' Get register bindinginfo !!! bindingObject not necessarily register (only for Bacnet)
        If Not di Is Nothing Then
          RemoveHandler di.NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
          ' The binding info is also dropped, so it does not outlive its register.
          Me.RemoveRegisterBindingInfo(di)
        End If

      End If

      Me.RemoveItemFromView(e.Register)
    End Sub

    Private Sub SceneManager_EnumerationAdded(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueEnumerationEventArgs) Handles m_SceneManager.EnumerationAdded
      AddHandler e.Enumeration.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
      ' The new enumeration is placed under the currently selected node, so at least one node must
      ' be selected when the model raises this event.
      AddItemIntoView(e.Enumeration, utwMenu.SelectedNodes(0), -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_EnumerationRemoved(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueEnumerationEventArgs) Handles m_SceneManager.EnumerationRemoved
      RemoveHandler e.Enumeration.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
      RemoveItemFromView(e.Enumeration)
    End Sub

    Private Sub SceneManager_ConditionAdded(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueConditionEventArgs) Handles m_SceneManager.ConditionAdded
      ' Like enumerations, the new condition goes under the first selected node, so a selection
      ' must exist.
      AddItemIntoView(e.Condition, utwMenu.SelectedNodes(0), -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub
    Private Sub SceneManager_ConditionRemoved(ByVal sender As Object, ByVal e As Model.Configuration.Common.SmartVueConditionEventArgs) Handles m_SceneManager.ConditionRemoved
      RemoveItemFromView(e.Condition)
    End Sub

#End Region


    ''' <summary>
    ''' Takes the new value holder out of the event arguments and passes it to the overload below.
    ''' </summary>
    Private Sub SmartVueTextSectionValueChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
      SmartVueTextSectionValueChanged(CType(e.NewValue, Model.Configuration.Common.ISmartVueValueHolder))
    End Sub

    ''' <summary>
    ''' All five text editors get the same Enabled state: True only when the holder's ValueSelect is
    ''' TextValue.
    ''' </summary>
    Private Sub SmartVueTextSectionValueChanged(ByVal value As Model.Configuration.Common.ISmartVueValueHolder)
      'Disable edition for the other text properties editors
      Dim isCurrentValueSelected As Boolean = value.ValueSelect = Model.Configuration.Common.SmartVueValueSelect.TextValue

      tpeSceneText.Enabled = isCurrentValueSelected
      tpePasswordSceneText.Enabled = isCurrentValueSelected
      tpeGroupEnumSceneText.Enabled = isCurrentValueSelected
      tpeSelectValueEnumText.Enabled = isCurrentValueSelected
      tpeEditDateTimeSceneText.Enabled = isCurrentValueSelected
    End Sub

  End Class

End Namespace
