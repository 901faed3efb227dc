' Keeps a tree view of scenes, registers, enumerations and conditions in step with the scene
' manager's model, and updates the editor controls when entity properties change. Add and remove
' events from m_SceneManager create or delete tree nodes, and each node's Tag holds its entity so
' later lookups can match by reference. Drag and drop changes only the model: DragOver validates
' the target and sets the draw filter's highlight, and DragDrop reads that highlight back to
' decide where the scene goes. Many handlers read Me.utwMenu.SelectedNodes(0), so they expect
' exactly the node being edited to be selected.
Imports Braretix.Gpl.Model.Configuration.Common
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.Model.Configuration.IP

Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region " Tree Management "

    Private Sub AddItemIntoView(ByVal smartVueObject As ISmartVueEntity, ByVal parentNode As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal index As Integer, ByVal selectNode As Boolean, ByVal invokeBeginEdit As Boolean)
        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode
        ' An index of -1 appends the node at the end. SceneManager_SceneAdded passes the scene's
        ' position from ChildrenScenes.IndexOf, so the tree keeps the model's order. The register,
        ' enumeration and condition handlers pass -1.
        If index = -1 Then
            node = parentNode.Nodes.Add("", smartVueObject.Name.Value)
        Else
            node = parentNode.Nodes.Insert(index, "", smartVueObject.Name.Value)
        End If
        ' Direct children of the Scenes node are the root scenes. Their labels cannot be edited,
        ' and each gets a fixed key by reference comparison with RootScenes for its section. A
        ' child matching none of the four sections gets no key.
        If parentNode.Key = "Scenes" Then
            node.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.False
            If smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.MainRollingScenes) Then
                node.Key = "MainRollingScenes"
            ElseIf smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.QuickEdit) Then
                node.Key = "QuickEditScenes"
            ElseIf smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.MenuScenes) Then
                node.Key = "MenuScenes"
            ElseIf smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.AdvancedMenuScenes) Then
                node.Key = "AdvancedMenuScenes"
            End If
        End If
        parentNode.Expanded = True
        ' The Tag is what GetAssociatedTreeNode, GetNodeImage, sorting and the drag handlers read
        ' back, so it must be set before those run.
        node.Tag = smartVueObject
        node.Override.NodeAppearance.Image = GetNodeImage(smartVueObject)
        ' The selection is cleared first so the new node becomes the only selected node, which is
        ' what the SelectedNodes(0) readers expect.
        If selectNode Then
            Me.utwMenu.SelectedNodes.Clear()
            node.Selected = True
            Me.utwMenu.ActiveNode = node
        End If
        If invokeBeginEdit Then
            node.BeginEdit()
        End If
        ' Sorting runs last because SortTreeNodeCollection decides from the Tag. Scenes are
        ' skipped there, so they keep the model's order.
        SortTreeNodeCollection(node, Infragistics.Win.UltraWinTree.SortType.Ascending)
    End Sub

    ''' <summary>
    ''' Root scenes, which have no parent, get an image by section. Child scenes are split into
    ''' sub-menus (SubMenu or ReadOnlySubMenu) and plain scenes. A root scene in an unlisted
    ''' section, or an entity of any other type, falls through to the Scene image at the end.
    ''' </summary>
    Private Function GetNodeImage(ByVal smartVueObject As ISmartVueEntity) As NodeImage
        ' With Select Case True, each Case is tested as a Boolean in order, and the first TypeOf
        ' test that holds wins.
        Select Case True
            Case TypeOf smartVueObject Is SmartVueScene
                Dim sceneEntity As SmartVueScene = CType(smartVueObject, SmartVueScene)
                If sceneEntity.ParentScene Is Nothing Then
                    Select Case sceneEntity.Section
                        Case SmartVueSceneSection.MainRollingScenes
                            Return NodeImage.MainRolling
                        Case SmartVueSceneSection.QuickEdit
                            Return NodeImage.QuikEdit
                        Case SmartVueSceneSection.MenuScenes
                            Return NodeImage.Menu
                        Case SmartVueSceneSection.AdvancedMenuScenes
                            Return NodeImage.AdvancedMenu
                    End Select
                Else
                    If sceneEntity.SceneType = SmartVueSceneType.SubMenu OrElse sceneEntity.SceneType = SmartVueSceneType.ReadOnlySubMenu Then
                        Return NodeImage.SubMenu
                    Else
                        Return NodeImage.Scene
                    End If
                End If
            Case TypeOf smartVueObject Is SmartVueRegister
                Return NodeImage.Register
            Case TypeOf smartVueObject Is SmartVueEnumeration
                Return NodeImage.Enumeration
            Case TypeOf smartVueObject Is SmartVueCondition
                Return NodeImage.Condition
        End Select
        Return NodeImage.Scene
    End Function

    ''' <summary>
    ''' The search starts from the tree root because the caller only has the entity. The tab
    ''' selection is cleared only when a node was actually found and removed.
    ''' </summary>
    Private Sub RemoveItemFromView(ByVal smartVueObject As ISmartVueEntity)
        Dim existingNode As Infragistics.Win.UltraWinTree.UltraTreeNode = GetAssociatedTreeNode(Nothing, smartVueObject)
        If existingNode IsNot Nothing Then
            existingNode.Remove()
            Me.utabMain.SelectedTab = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search that compares Tags by reference. A Nothing fromNode starts at
    ''' the root collection. The first match is returned, or Nothing after the whole subtree has
    ''' been visited.
    ''' </summary>
    Private Function GetAssociatedTreeNode(ByVal fromNode As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal smartVueObject As ISmartVueEntity) As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim collection As Infragistics.Win.UltraWinTree.TreeNodesCollection
        If fromNode Is Nothing Then
            collection = Me.utwMenu.Nodes
        Else
            collection = fromNode.Nodes
        End If
        Dim e As Infragistics.Win.UltraWinTree.NodeEnumerator = collection.GetEnumerator
        While e.MoveNext
            Dim currentNode As Infragistics.Win.UltraWinTree.UltraTreeNode = e.Current
            If currentNode.Tag Is smartVueObject Then
                Return currentNode
            Else
                Dim returnNode As Infragistics.Win.UltraWinTree.UltraTreeNode = GetAssociatedTreeNode(currentNode, smartVueObject)
                If returnNode IsNot Nothing Then
                    Return returnNode
                End If
            End If
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Only non-scene entities (registers, enumerations, conditions) are sorted. The sort is set on
    ''' the parent's collection, so all siblings of the node are re-sorted ascending, not just the
    ''' node. BeginUpdate and EndUpdate hold back repainting while this happens.
    ''' </summary>
    Private Sub SortTreeNodeCollection(ByVal node As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal sort As Infragistics.Win.UltraWinTree.SortType)
        If TypeOf node.Tag Is ISmartVueEntity AndAlso Not TypeOf node.Tag Is SmartVueScene Then
            Me.utwMenu.BeginUpdate()
            node.ParentNodesCollection.Override.Sort = sort
            Me.utwMenu.RefreshSort(node.ParentNodesCollection)
            node.BringIntoView()
            Me.utwMenu.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Finds the first entry whose value equals currentName, ignoring case, and points it at
    ''' newName. For example, an entry ("A", "Temp") with currentName "TEMP" becomes ("A", "Temp2").
    ''' Only that first match changes, and the loop stops right after writing, so the enumeration
    ''' does not continue over a modified collection.
    ''' </summary>
    Private Sub UpdateRegisterNameChanges(ByVal currentName As String, ByVal newName As String)
        For Each kvp As KeyValuePair(Of String, String) In m_RegisterNameChanges
            If String.Equals(kvp.Value, currentName, StringComparison.InvariantCultureIgnoreCase) Then
                m_RegisterNameChanges(kvp.Key) = newName
                m_RegisterNamesHasChanged = True
                Exit For
            End If
        Next kvp
    End Sub

#End Region

#Region " Drag And Drop Members "

    ''' <summary>
    ''' A drag starts only for a single selected, movable scene. Copy is offered, but DragDrop acts
    ''' only on Move.
    ''' </summary>
    Private Sub utwMenu_SelectionDragStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles utwMenu.SelectionDragStart
        If utwMenu.SelectedNodes.Count = 1 AndAlso IsObjectValidForMove(utwMenu.SelectedNodes(0).Tag) Then
            Me.utwMenu.DoDragDrop(utwMenu.SelectedNodes(0), DragDropEffects.Move Or DragDropEffects.Copy)
        End If
    End Sub

    Private Sub utwMenu_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles utwMenu.DragOver
        ' Rejects any drag whose data is not a tree node holding a scene.
        If Not e.Data.GetDataPresent(GetType(Infragistics.Win.UltraWinTree.UltraTreeNode)) OrElse (Not TypeOf CType(e.Data.GetData(GetType(Infragistics.Win.UltraWinTree.UltraTreeNode)), Infragistics.Win.UltraWinTree.UltraTreeNode).Tag Is SmartVueScene) Then
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
            Return
        End If
        Dim ptClient As Point = Me.PointToClient(New Point(e.X, e.Y))
        Dim dropNode As Infragistics.Win.UltraWinTree.UltraTreeNode = utwMenu.GetNodeFromPoint(ptClient)
        ' The target must be a non-root scene whose parent is not a ReadOnlySubMenu. These are the
        ' same conditions IsObjectValidForMove applies to the dragged scene.
        If dropNode Is Nothing OrElse Not TypeOf dropNode.Tag Is SmartVueScene OrElse CType(dropNode.Tag, SmartVueScene).ParentScene Is Nothing OrElse (CType(dropNode.Tag, SmartVueScene).ParentScene IsNot Nothing AndAlso CType(dropNode.Tag, SmartVueScene).ParentScene.SceneType = SmartVueSceneType.ReadOnlySubMenu) Then
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
            Return
        End If
        ' Both scenes must be in the same section. No ancestor of the target may be selected;
        ' since only a single selected node can be dragged, this stops a scene being dropped into
        ' its own subtree.
        If (CType(CType(e.Data.GetData(GetType(Infragistics.Win.UltraWinTree.UltraTreeNode)), Infragistics.Win.UltraWinTree.UltraTreeNode).Tag, SmartVueScene).Section = CType(dropNode.Tag, SmartVueScene).Section AndAlso Not IsAnyParentSelected(dropNode)) Then
            e.Effect = DragDropEffects.Move
            m_DrawFilter.SetDropHighlightNode(dropNode, ptClient)
        Else
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
        End If
    End Sub

    Private Sub utwMenu_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles utwMenu.DragDrop
        ' The moved scene comes from the current selection, not from e.Data. The target and line
        ' position are whatever DragOver last left in the draw filter.
        If (e.Effect And DragDropEffects.Move) = DragDropEffects.Move Then

            Dim sceneToMove As SmartVueScene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)

            ' Dropping a node onto itself does nothing.
            If Not sceneToMove Is Nothing AndAlso Not m_DrawFilter.DropHightLightNode Is Nothing AndAlso Not m_DrawFilter.DropHightLightNode Is utwMenu.SelectedNodes(0) Then

                Dim dropScene As SmartVueScene = CType(m_DrawFilter.DropHightLightNode.Tag, SmartVueScene)

                Me.utwMenu.BeginUpdate()
                ' Any add handler that runs while the model changes reads m_InvokeBeginEdit, so
                ' clearing it keeps label editing from opening on the moved node. The Finally
                ' block restores it and ends the tree update even if the model throws.
                m_InvokeBeginEdit = False

                Try

                    ' IndexOf is taken after Remove, so the index already reflects the removal.
                    ' For example, with children [A, B, C], dropping A below C removes A to give
                    ' [B, C], IndexOf(C) is 1, and inserting at 2 gives [B, C, A].
                    If m_DrawFilter.DropLinePosition = DropLinePosition.AboveNode Then
                        sceneToMove.Remove()
                        dropScene.ParentScene.ChildrenScenes.Insert(dropScene.ParentScene.ChildrenScenes.IndexOf(dropScene), sceneToMove)

                    ElseIf m_DrawFilter.DropLinePosition = DropLinePosition.BelowNode Then
                        sceneToMove.Remove()
                        dropScene.ParentScene.ChildrenScenes.Insert(dropScene.ParentScene.ChildrenScenes.IndexOf(dropScene) + 1, sceneToMove)

                    ElseIf m_DrawFilter.DropLinePosition = DropLinePosition.OnNode Then
                        ' A drop onto the node appends the scene as the target's last child.
                        sceneToMove.Remove()
                        dropScene.ChildrenScenes.Add(sceneToMove)

                    End If

                Finally
                    m_InvokeBeginEdit = True

                    Me.utwMenu.EndUpdate()

                End Try

            End If

        End If

        ' The highlight is cleared after every drop, whether or not anything moved.
        m_DrawFilter.ClearDropHighlight()
    End Sub

    Private Sub utwMenu_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles utwMenu.DragLeave
        m_DrawFilter.ClearDropHighlight()
    End Sub

    ''' <summary>
    ''' Root scenes and children of a ReadOnlySubMenu cannot be dragged.
    ''' </summary>
    Private Function IsObjectValidForMove(ByVal obj As Object) As Boolean
        If Not TypeOf obj Is SmartVueScene Then
            Return False
        End If

        Return CType(obj, SmartVueScene).ParentScene IsNot Nothing AndAlso CType(obj, SmartVueScene).ParentScene.SceneType <> SmartVueSceneType.ReadOnlySubMenu
    End Function

    Private Sub m_DrawFilter_Invalidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DrawFilter.Invalidate
        Me.utwMenu.Invalidate()
    End Sub

    Private Sub m_DrawFilter_QueryStateAllowedForNode(ByVal sender As Object, ByVal e As Global.Braretix.Gpl.UI.Utils.TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode
        'Nodes that dont hold a scene cant be dropped onto
        If TypeOf e.Node.Tag Is SmartVueScene AndAlso (CType(e.Node.Tag, SmartVueScene).ParentScene Is Nothing OrElse CType(e.Node.Tag, SmartVueScene).SceneType = SmartVueSceneType.SubMenu) Then
            ' EdgeSensitivity is taken from the selected node's height: a third for three drop
            ' zones, half for two. With 18-pixel rows this gives 6 and 9.
            m_DrawFilter.EdgeSensitivity = CInt(Me.utwMenu.SelectedNodes(0).Bounds.Height / 3)
            e.StatesAllowed = CInt(IIf(CType(e.Node.Tag, SmartVueScene).ParentScene Is Nothing, DropLinePosition.OnNode, DropLinePosition.AboveNode Or DropLinePosition.BelowNode Or DropLinePosition.OnNode))
        Else
            e.StatesAllowed = DropLinePosition.AboveNode Or DropLinePosition.BelowNode
            m_DrawFilter.EdgeSensitivity = CInt(Me.utwMenu.SelectedNodes(0).Bounds.Height / 2)
        End If
    End Sub

    ''' <summary>
    ''' Walks the Parent chain up to the root and stops at the first selected ancestor. The node
    ''' itself is not tested.
    ''' </summary>
    Private Function IsAnyParentSelected(ByVal node As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim tmp As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim anyParentSelected As Boolean = False
        tmp = node.Parent
        While tmp IsNot Nothing
            If tmp.Selected Then
                anyParentSelected = True
                Exit While
            End If
            tmp = tmp.Parent
        End While
        Return anyParentSelected
    End Function

#End Region

#Region " SceneManager Management "

    Private Sub SceneManager_SceneAdded(ByVal sender As Object, ByVal e As SmartVueSceneEventArgs) Handles m_SceneManager.SceneAdded
        ' The parent's tree node is found by search, and the child index keeps the tree in the
        ' model's order. This requires e.Scene.ParentScene to be set.
        AddSceneBranch(e.Scene, GetAssociatedTreeNode(Nothing, e.Scene.ParentScene), e.Scene.ParentScene.ChildrenScenes.IndexOf(e.Scene), m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_SceneRemoved(ByVal sender As Object, ByVal e As SmartVueSceneEventArgs) Handles m_SceneManager.SceneRemoved
        ' Handlers are detached before the node is removed.
        RemoveSceneHandlers(e.Scene)
        RemoveItemFromView(e.Scene)
    End Sub

    Private Sub SceneManager_RegisterAdded(ByVal sender As System.Object, ByVal e As Global.Braretix.Gpl.Model.Configuration.Common.SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterAdded
        ' Default registers get no handlers. Enum registers watch their enumeration, icon
        ' registers also watch StartBaseIcon and Offset, and any binding info's identifier is
        ' watched. SceneManager_RegisterRemoved detaches the same set, so IsIconRegister and the
        ' binding info must read the same at removal as at add.
        If Not e.Register.IsDefaultRegister Then
            If TypeOf e.Register Is SmartVueEnumRegister Then
                AddHandler CType(e.Register, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged
                If CType(e.Register, SmartVueEnumRegister).IsIconRegister Then
                    AddHandler CType(e.Register, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
                    AddHandler CType(e.Register, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
                End If
            End If
            Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(e.Register)
            If bindingInfo IsNot Nothing Then
                AddHandler bindingInfo.NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
            End If
        End If
        ' IIf evaluates both branches, so both the StandardRegisters and SharedRegisters nodes
        ' must exist under Registers, even though only one is used.
        Dim parentNode As Infragistics.Win.UltraWinTree.UltraTreeNode = CType(IIf(e.Register.Section = SmartVueRegisterSection.StandardRegisters, Me.utwMenu.Nodes("Registers").Nodes("StandardRegisters"), Me.utwMenu.Nodes("Registers").Nodes("SharedRegisters")), Infragistics.Win.UltraWinTree.UltraTreeNode)
        AddItemIntoView(e.Register, parentNode, -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_RegisterRemoved(ByVal sender As System.Object, ByVal e As Global.Braretix.Gpl.Model.Configuration.Common.SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterRemoved
        If Not e.Register.IsDefaultRegister Then
            If TypeOf e.Register Is SmartVueEnumRegister Then
                RemoveHandler CType(e.Register, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged
                If CType(e.Register, SmartVueEnumRegister).IsIconRegister Then
                    RemoveHandler CType(e.Register, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
                    RemoveHandler CType(e.Register, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
                End If
            End If
            Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(e.Register)
            If bindingInfo IsNot Nothing Then
                RemoveHandler bindingInfo.NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
                RemoveRegisterBindingInfo(bindingInfo)
            End If
        End If
        RemoveItemFromView(e.Register)
    End Sub

    Private Sub SceneManager_EnumerationAdded(ByVal sender As Object, ByVal e As SmartVueEnumerationEventArgs) Handles m_SceneManager.EnumerationAdded
        AddHandler e.Enumeration.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
        ' Enumerations and conditions are placed under whatever node is selected when the event
        ' fires, so a node must be selected at that moment.
        AddItemIntoView(e.Enumeration, Me.utwMenu.SelectedNodes(0), -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_EnumerationRemoved(ByVal sender As Object, ByVal e As SmartVueEnumerationEventArgs) Handles m_SceneManager.EnumerationRemoved
        RemoveHandler e.Enumeration.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
        RemoveItemFromView(e.Enumeration)
    End Sub

    Private Sub SceneManager_ConditionAdded(ByVal sender As Object, ByVal e As SmartVueConditionEventArgs) Handles m_SceneManager.ConditionAdded
        AddItemIntoView(e.Condition, Me.utwMenu.SelectedNodes(0), -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_ConditionRemoved(ByVal sender As Object, ByVal e As SmartVueConditionEventArgs) Handles m_SceneManager.ConditionRemoved
        RemoveItemFromView(e.Condition)
    End Sub

#End Region

#Region " SmartVue Objects Events "

    Private Sub SmartVueTextSectionValueChanged(ByVal sender As Object, ByVal e As Global.Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ' Unwraps the new value and reuses the overload below, which can also be called directly
        ' with a value holder.
        SmartVueTextSectionValueChanged(CType(e.NewValue, ISmartVueValueHolder))
    End Sub

    Private Sub SmartVueTextSectionValueChanged(ByVal value As ISmartVueValueHolder)
        ' The text editors are usable only while the value select is TextValue.
        Dim b As Boolean = (value.ValueSelect = SmartVueValueSelect.TextValue)
        Me.tpeSceneText.Enabled = b
        Me.tpePasswordSceneText.Enabled = b
        Me.tpeGroupEnumSceneText.Enabled = b
        Me.tpeSelectValueEnumText.Enabled = b
        Me.tpeEditDateTimeSceneText.Enabled = b
    End Sub

    Private Sub SmartVueSceneValueChanged(ByVal sender As Object, ByVal e As Global.Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        Dim selectedScene As SmartVueScene = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)

        ' Scenes with the ExtendedDisplay function ignore value changes entirely.
        If selectedScene.SceneFunction.Value = SmartVueSceneFunction.ExtendedDisplay Then
            Return
        End If

        If TypeOf e.NewValue Is SmartVueEnumRegister Then
            ' Choosing an enum register resets all filter settings, but not while
            ' m_InitializingControls is set, so values loaded into the controls are not
            ' overwritten.
            If m_InitializingControls = False Then
                selectedScene.TextFilter.Value = "No Filters"
                selectedScene.EnableEnumerationFilter.Value = False
                selectedScene.IsStaticEnumerationFilter.Value = True
                selectedScene.FilterRegister.Value = New SmartVueValueHolder(0)
                selectedScene.EnumerationFilterSelection.Value.Reset()
            End If
        End If

        If TypeOf e.NewValue Is SmartVueEnumRegister Then
            ' The scene function follows the icon register's IconType. This mapping runs even
            ' during initialization, and an icon type not listed leaves the function unchanged.
            If CType(e.NewValue, SmartVueEnumRegister).IsIconRegister Then
                Select Case CType(e.NewValue, SmartVueEnumRegister).IconType
                    Case GetType(SmartVueUnitIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectUnitIconGroup
                    Case GetType(SmartVueFanSpeedIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectFanSpeedIconGroup
                    Case GetType(SmartVueHvacModeIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectHvacModeIconGroup
                    Case GetType(SmartVueOccupancyIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectOccupancyIconGroup
                    Case GetType(SmartVueEcoVueIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectEcoVueIconGroup
                    Case GetType(SmartVueAlarmIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectAlarmIconGroup
                    Case GetType(SmartVueLightIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectLightIconGroup
                    Case GetType(SmartVueBlindIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectBlindIconGroup
                    Case GetType(SmartVueTemperatureIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectTemperatureIconGroup
                    Case GetType(SmartVueClockIcon)
                        selectedScene.SceneFunction.Value = SmartVueSceneFunction.SelectClockIconGroup
                End Select
            End If
        End If

    End Sub

    Private Sub SmartVueScenePrecisionValueChanged(ByVal sender As Object, ByVal e As Global.Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        Dim selectedScene As SmartVueScene = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)
        ' The increment editor shows only for editing scenes whose value is not the MacAddress
        ' default register and whose new precision differs from 7.
        Me.epeIncrement.Visible = (SmartVueSceneManager.IsEditingScene(selectedScene) AndAlso selectedScene.SceneValue.Value IsNot m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.MacAddress) AndAlso e.NewValue <> 7)
        If Me.epeIncrement.Visible Then
            UpdateIncrementValueLabels()
        End If
    End Sub

    Private Sub UpdateIncrementValueLabels()
        Dim selectedScene As SmartVueScene = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)
        Me.epeIncrement.CustomEnumItems.Clear()
        For Each increment As KeyValuePair(Of Integer, Double) In _IncrementSteps
            ' Because ^ binds tighter than / and *, this is (1 / 10^precision) * step. For
            ' example, precision 2 and step 5 give 0.05. Each key stays the same, so the chosen
            ' increment survives relabeling.
            Dim val As String = 1 / 10 ^ selectedScene.Precision.Value * increment.Value
            Me.epeIncrement.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(increment.Key, val, val))
        Next
        Me.epeIncrement.RefreshValue()
    End Sub

    Private Sub SmartVueEnumRegisterValueChanged(ByVal sender As Object, ByVal e As Global.Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ' TryCast turns a non-enumeration value into Nothing, which just empties the default list.
        LoadEnumRegisterDefaultValues(TryCast(e.Property.Value, SmartVueEnumeration))
    End Sub

    Private Sub LoadEnumRegisterDefaultValues(ByVal enumeration As SmartVueEnumeration)
        ' The list is cleared first, so a Nothing enumeration leaves it empty. Items are keyed by
        ' member index, 0 to Count-1, with the member as text.
        Me.epeEnumRegisterDefault.CustomEnumItems.Clear()
        If enumeration Is Nothing Then
            Return
        End If
        For i As Integer = 0 To enumeration.Members.Count - 1
            Me.epeEnumRegisterDefault.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(i, enumeration.Members(i), enumeration.Members(i)))
        Next
        Me.epeEnumRegisterDefault.RefreshValue()
    End Sub

#End Region

End Class
