' Keeps the utwMenu tree in step with the scene manager's model and lets the user reorder scenes
' by drag and drop. Manager events add or remove nodes, and each node's Tag holds its entity;
' GetAssociatedTreeNode finds a node by that reference. During a drag, DragOver and the draw
' filter's QueryStateAllowedForNode decide where a scene may land, and DragDrop changes only the
' model's child lists, clearing m_InvokeBeginEdit meanwhile so that nodes added in response do not
' open label editing. Several handlers read utwMenu.SelectedNodes(0), so they expect a selection
' to exist. The property-change handlers refresh editor controls for the selected scene, register
' or enumeration.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Win
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Namespace UIPlatforms.ShortStack
Partial Public Class SmartVueSceneConfigurator
    Inherits UserControl

#Region "Tree view utilities"

    ''' <summary>
    ''' Creates the node for an entity under parentNode. An index of -1 appends it. Any other index
    ''' inserts it, clamped to the child count. The node gets the entity as Tag and an image from
    ''' GetNodeImage, and it may be selected, put into label edit and sorted among its siblings.
    ''' </summary>
    Private Sub AddItemIntoView(ByVal smartVueObject As ISmartVueEntity, ByVal parentNode As UltraTreeNode, ByVal index As Integer, ByVal selectNode As Boolean, ByVal invokeBeginEdit As Boolean)

        Dim smartVueNode As UltraTreeNode
        If index = -1 Then
            smartVueNode = parentNode.Nodes.Add(String.Empty, smartVueObject.Name.Value)
        Else
            ' Clamping keeps Insert within range: with 3 children, an index of 7 inserts at
            ' position 3, the end of the list.
            smartVueNode = parentNode.Nodes.Insert(CInt(IIf(index > parentNode.Nodes.Count, parentNode.Nodes.Count, index)), String.Empty, smartVueObject.Name.Value)
        End If

        ' Root scene nodes under "Scenes" cannot be renamed. They get fixed keys so that other
        ' code can reach each section's node by key. The match is by reference against RootScenes,
        ' so a scene in no root slot keeps an empty key.
        If parentNode.Key = "Scenes" Then
            smartVueNode.Override.LabelEdit = DefaultableBoolean.False
            If smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.MainRollingScenes) Then
                smartVueNode.Key = "MainRollingScenes"
            ElseIf smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.QuickEdit) Then
                smartVueNode.Key = "QuickEditScenes"
            ElseIf smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.MenuScenes) Then
                smartVueNode.Key = "MenuScenes"
            ElseIf smartVueObject Is m_SceneManager.RootScenes(SmartVueSceneSection.AdvancedMenuScenes) Then
                smartVueNode.Key = "AdvancedMenuScenes"
            End If
        End If
        ' Expanding the parent makes the new child visible at once.
        parentNode.Expanded = True
        ' This Tag is the only link between node and entity; lookups, drag and drop, and the
        ' handlers below all read it back.
        smartVueNode.Tag = smartVueObject
        smartVueNode.Override.NodeAppearance.Image = GetNodeImage(smartVueObject)

        ' Clearing first leaves the new node as the only selection, which the handlers reading
        ' SelectedNodes(0) depend on.
        If selectNode Then
            utwMenu.SelectedNodes.Clear()
            smartVueNode.Selected = True
            utwMenu.ActiveNode = smartVueNode
        End If
        If invokeBeginEdit Then
            ' Opening the label editor right away lets the user name a new item without a second
            ' click.
            smartVueNode.BeginEdit()
        End If
        ' SortTreeNodeCollection sorts only non-scene entities, so scene nodes keep the order
        ' given by index.
        SortTreeNodeCollection(smartVueNode, SortType.Ascending)
    End Sub

    ''' <summary>
    ''' Root scenes (no ParentScene) get an image for their section. Child scenes of a Scrollable or
    ''' ScrollNoSelect type show as submenus, and all other child scenes as plain scenes. Registers,
    ''' enumerations and conditions each have their own image. An entity that matches no case falls
    ''' through to the default value of NodeImage.
    ''' </summary>
    Private Function GetNodeImage(ByVal smartVueObject As ISmartVueEntity) As NodeImage
        Select Case True
            Case TypeOf smartVueObject Is SmartVueScene
                Dim currentScene As SmartVueScene = CType(smartVueObject, SmartVueScene)
                If currentScene.ParentScene Is Nothing Then
                    Select Case currentScene.Section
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

                    If currentScene.SceneType = SmartVueSceneType.Scrollable OrElse currentScene.SceneType = SmartVueSceneType.ScrollNoSelect Then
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
    End Function

    ''' <summary>
    ''' Removing the node also drops its whole subtree. The selected tab is cleared so that no tab
    ''' stays selected after the item goes.
    ''' </summary>
    Private Sub RemoveItemFromView(ByVal smartVueObject As ISmartVueEntity)
        Dim associatedNode As UltraTreeNode = GetAssociatedTreeNode(Nothing, smartVueObject)
        If Not associatedNode Is Nothing Then
            associatedNode.Remove()
            utabMain.SelectedTab = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search by reference on Tag. It starts at the tree's roots when
    ''' fromNode is Nothing and returns the first match, or Nothing if the entity has no node. It
    ''' visits every node in the worst case.
    ''' </summary>
    Private Function GetAssociatedTreeNode(ByVal fromNode As UltraTreeNode, ByVal smartVueObject As ISmartVueEntity) As UltraTreeNode
        Dim nodesCollection As TreeNodesCollection
        If fromNode Is Nothing Then
            nodesCollection = utwMenu.Nodes
        Else
            nodesCollection = fromNode.Nodes
        End If

        For Each node As UltraTreeNode In nodesCollection
            If node.Tag Is smartVueObject Then
                Return node
            Else
                Dim foundNode As UltraTreeNode = GetAssociatedTreeNode(node, smartVueObject)
                If Not foundNode Is Nothing Then
                    Return foundNode
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The update is batched between BeginUpdate and EndUpdate so the tree redraws once. The sort
    ''' is set on the whole sibling collection. BringIntoView runs after the reorder, so the node is
    ''' scrolled to where it ended up.
    ''' </summary>
    Private Sub SortTreeNodeCollection(ByVal node As UltraTreeNode, ByVal sort As SortType)
        If TypeOf node.Tag Is ISmartVueEntity AndAlso Not TypeOf node.Tag Is SmartVueScene Then
            utwMenu.BeginUpdate()
            node.ParentNodesCollection.Override.Sort = sort
            utwMenu.RefreshSort(node.ParentNodesCollection)
            node.BringIntoView()
            utwMenu.EndUpdate()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' m_RegisterNameChanges pairs a key with a register's current name. The first entry whose
    ''' value equals currentName, ignoring case, gets newName and raises the changed flag; if none
    ''' matches, nothing changes. Leaving the loop right after the assignment means the collection
    ''' is not enumerated further once it has been modified.
    ''' </summary>
    Private Sub UpdateRegisterNameChanges(ByVal currentName As String, ByVal newName As String)
        For Each item As KeyValuePair(Of String, String) In m_RegisterNameChanges
            If String.Equals(item.Value, currentName, StringComparison.InvariantCultureIgnoreCase) Then
                m_RegisterNameChanges(item.Key) = newName
                m_RegisterNamesHasChanged = True
                Exit For
            End If
        Next
    End Sub

#Region "utwMenu manipulations"

    ''' <summary>
    ''' Only a single selected node that IsObjectValidForMove accepts can be dragged. The node
    ''' itself is the drag data, and DragOver reads it back by type.
    ''' </summary>
    Private Sub utwMenu_SelectionDragStart(sender As System.Object, e As System.EventArgs) Handles utwMenu.SelectionDragStart
        If utwMenu.SelectedNodes.Count = 1 AndAlso _
            IsObjectValidForMove(utwMenu.SelectedNodes(0).Tag) Then
            utwMenu.DoDragDrop(utwMenu.SelectedNodes(0), DragDropEffects.Copy Or DragDropEffects.Move)
        End If
    End Sub

    ''' <summary>
    ''' A drop is allowed only when the payload is a scene node and the target is a non-root scene
    ''' whose parent is not ScrollNoSelect. The target must also be in the same section as the
    ''' dragged scene and must not be inside the dragged node's subtree.
    ''' </summary>
    Private Sub utwMenu_DragOver(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles utwMenu.DragOver
        If Not e.Data.GetDataPresent(GetType(UltraTreeNode)) OrElse _
            Not TypeOf CType(e.Data.GetData(GetType(UltraTreeNode)), UltraTreeNode).Tag Is SmartVueScene Then
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
            Return
        End If
        Dim loc As Point = Me.PointToClient(New Point(e.X, e.Y))
        Dim targetNode As UltraTreeNode = utwMenu.GetNodeFromPoint(loc)
        ' OrElse short-circuits, so the ParentScene checks run only once the target is known to be
        ' a scene node.
        If (targetNode Is Nothing) OrElse Not TypeOf targetNode.Tag Is SmartVueScene OrElse _
            CType(targetNode.Tag, SmartVueScene).ParentScene Is Nothing OrElse _
            (Not CType(targetNode.Tag, SmartVueScene).ParentScene Is Nothing AndAlso _
            CType(targetNode.Tag, SmartVueScene).ParentScene.SceneType = SmartVueSceneType.ScrollNoSelect) Then

            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
            Return
        End If

        ' Scenes never move between sections. IsAnyParentSelected rejects any target below the
        ' dragged (selected) node, which would otherwise make a scene its own descendant.
        If CType(CType(e.Data.GetData(GetType(UltraTreeNode)), UltraTreeNode).Tag, SmartVueScene).Section = _
            CType(targetNode.Tag, SmartVueScene).Section AndAlso Not IsAnyParentSelected(targetNode) Then

            e.Effect = DragDropEffects.Move
            ' The draw filter works out from loc whether the drop falls above, below or on the
            ' node, and DragDrop later reads that result.
            m_DrawFilter.SetDropHighlightNode(targetNode, loc)
        Else
            e.Effect = DragDropEffects.None
            m_DrawFilter.ClearDropHighlight()
        End If
    End Sub

    ''' <summary>
    ''' The moved scene is taken from the selection, which is the node that SelectionDragStart
    ''' dragged. A drop onto the node itself does nothing.
    ''' </summary>
    Private Sub utwMenu_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles utwMenu.DragDrop
        If (e.Effect And DragDropEffects.Move) = DragDropEffects.Move Then
            Dim movedScene As SmartVueScene = utwMenu.SelectedNodes(0).Tag
            If Not movedScene Is Nothing AndAlso _
                Not m_DrawFilter.DropHightLightNode Is Nothing AndAlso _
                Not m_DrawFilter.DropHightLightNode Is utwMenu.SelectedNodes(0) Then

                ' Despite its name, this holds the drop target scene, not the moved scene's
                ' parent.
                Dim parentScene As SmartVueScene = m_DrawFilter.DropHightLightNode.Tag
                utwMenu.BeginUpdate()
                ' Any node added while the model changes is passed this flag, so it is turned off
                ' to avoid starting a label edit on the moved scene.
                m_InvokeBeginEdit = False
                Try
                    Select Case m_DrawFilter.DropLinePosition
                        Case DropLinePosition.AboveNode
                            ' The scene is removed before IndexOf runs, so the index already
                            ' reflects the removal. For siblings A, B, C, dropping A below C gives
                            ' B, C; IndexOf(C) is 1, so A is inserted at 2, giving B, C, A.
                            movedScene.Remove()
                            parentScene.ParentScene.ChildrenScenes.Insert(parentScene.ParentScene.ChildrenScenes.IndexOf(parentScene), movedScene)
                        Case DropLinePosition.BelowNode
                            movedScene.Remove()
                            parentScene.ParentScene.ChildrenScenes.Insert(parentScene.ParentScene.ChildrenScenes.IndexOf(parentScene) + 1, movedScene)
                        Case DropLinePosition.OnNode
                            movedScene.Remove()
                            ' Dropping on a node makes the moved scene that node's last child.
                            parentScene.ChildrenScenes.Add(movedScene)
                    End Select
                Finally
                    ' The Finally block restores the flag and ends the tree update even if the
                    ' model throws during the move.
                    m_InvokeBeginEdit = True
                    utwMenu.EndUpdate()
                End Try
            End If
        End If
        ' The highlight is cleared whether or not a move happened.
        m_DrawFilter.ClearDropHighlight()
    End Sub

    Private Sub utwMenu_DragLeave(sender As System.Object, e As System.EventArgs) Handles utwMenu.DragLeave
        m_DrawFilter.ClearDropHighlight()
    End Sub

    ''' <summary>
    ''' A scene can be dragged only if it is not a root scene and its parent is not ScrollNoSelect,
    ''' the same rules DragOver applies to targets.
    ''' </summary>
    Private Function IsObjectValidForMove(ByVal obj As Object) As Boolean
        If TypeOf obj Is SmartVueScene Then
            Return Not CType(obj, SmartVueScene).ParentScene Is Nothing AndAlso _
                Not CType(obj, SmartVueScene).ParentScene.SceneType = SmartVueSceneType.ScrollNoSelect
        Else
            Return False
        End If
    End Function

    Private Sub m_DrawFilter_Invalidate(sender As System.Object, e As System.EventArgs) Handles m_DrawFilter.Invalidate
        utwMenu.Invalidate()
    End Sub

    ''' <summary>
    ''' Root scenes and Scrollable scenes accept drops onto the node, and roots accept only that.
    ''' Every other node allows only above or below. The edge band is sized from the dragged node's
    ''' height: with a height of 18, a third gives 6-pixel edges with a middle zone for OnNode, and
    ''' a half gives a 9-pixel split between above and below.
    ''' </summary>
    Private Sub m_DrawFilter_QueryStateAllowedForNode(sender As Object, e As Utils.TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode
        If TypeOf e.Node.Tag Is SmartVueScene AndAlso _
            (CType(e.Node.Tag, SmartVueScene).ParentScene Is Nothing _
            OrElse CType(e.Node.Tag, SmartVueScene).SceneType = SmartVueSceneType.Scrollable) Then

            m_DrawFilter.EdgeSensitivity = utwMenu.SelectedNodes(0).Bounds.Height / 3
            e.StatesAllowed = CType(IIf(CType(e.Node.Tag, SmartVueScene).ParentScene Is Nothing, DropLinePosition.OnNode, DropLinePosition.All), DropLinePosition)
        Else
            e.StatesAllowed = DropLinePosition.AboveNode Or DropLinePosition.BelowNode
            m_DrawFilter.EdgeSensitivity = utwMenu.SelectedNodes(0).Bounds.Height / 2
        End If
    End Sub

    ''' <summary>
    ''' Walks up from the node's parent to the root and stops at the first selected ancestor. The
    ''' node itself is not checked, and a top-level node returns False.
    ''' </summary>
    Private Function IsAnyParentSelected(ByVal node As UltraTreeNode) As Boolean
        Dim parentNode As UltraTreeNode
        Dim found As Boolean = False
        parentNode = node.Parent
        While Not parentNode Is Nothing
            If parentNode.Selected Then
                found = True
                Exit While
            End If
            parentNode = parentNode.Parent
        End While
        Return found
    End Function

#End Region

#Region "SmartVueSceneManager events"

    Private Sub SceneManager_SceneAdded(ByVal sender As Object, ByVal e As SmartVueSceneEventArgs) Handles m_SceneManager.SceneAdded
        ' The insertion index is the scene's position in its parent's ChildrenScenes, so the tree
        ' follows model order. The scene is expected to have a parent scene that already has a
        ' node.
        AddSceneBranch(e.Scene, GetAssociatedTreeNode(Nothing, e.Scene.ParentScene), e.Scene.ParentScene.ChildrenScenes.IndexOf(e.Scene), m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_SceneRemoved(ByVal sender As Object, ByVal e As SmartVueSceneEventArgs) Handles m_SceneManager.SceneRemoved
        ' Handlers are detached before the node goes, so the removed scene no longer drives this
        ' view.
        RemoveSceneHandlers(e.Scene)
        RemoveItemFromView(e.Scene)
    End Sub

    Private Sub SceneManager_RegisterAdded(ByVal sender As Object, ByVal e As SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterAdded
        ' Default registers get no handlers. Enumeration registers track their enumeration so the
        ' default-value list can be rebuilt. Icon registers also track StartBaseIcon and Offset so
        ' their icon enumeration can be refreshed.
        If Not e.Register.IsDefaultRegister AndAlso _
            TypeOf e.Register Is SmartVueEnumRegister Then

            AddHandler CType(CType(e.Register, SmartVueEnumRegister).EnumerationValue, ObjectProperty).ValueChanged, _
                New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueEnumRegisterValueChanged)
            If CType(e.Register, SmartVueEnumRegister).IsIconRegister Then

                AddHandler CType(CType(e.Register, SmartVueEnumRegister).StartBaseIcon, ObjectProperty).ValueChanged, _
                    New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueIconRegisterChanged)
                AddHandler CType(CType(e.Register, SmartVueEnumRegister).Offset, ObjectProperty).ValueChanged, _
                    New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueIconRegisterChanged)
            End If
        End If

        ' IIf evaluates both branches, so the StandardRegisters and SharedRegisters nodes must
        ' both exist under "Registers" even though only one is used.
        Dim containerNode As UltraTreeNode = IIf(e.Register.Section = SmartVueRegisterSection.StandardRegisters, _
                utwMenu.Nodes("Registers").Nodes("StandardRegisters"), _
                utwMenu.Nodes("Registers").Nodes("SharedRegisters"))
        AddItemIntoView(e.Register, containerNode, -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_RegisterRemoved(ByVal sender As Object, ByVal e As SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterRemoved
        If Not e.Register.IsDefaultRegister Then
            If TypeOf e.Register Is SmartVueEnumRegister Then
                ' A fresh delegate here still detaches the one added in
                ' SceneManager_RegisterAdded, because delegates to the same instance method
                ' compare equal.
                RemoveHandler CType(CType(e.Register, SmartVueEnumRegister).EnumerationValue, ObjectProperty).ValueChanged, _
                    New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueEnumRegisterValueChanged)
                If CType(e.Register, SmartVueEnumRegister).IsIconRegister Then
                    RemoveHandler CType(CType(e.Register, SmartVueEnumRegister).StartBaseIcon, ObjectProperty).ValueChanged, _
                        New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueIconRegisterChanged)
                    RemoveHandler CType(CType(e.Register, SmartVueEnumRegister).Offset, ObjectProperty).ValueChanged, _
                        New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueIconRegisterChanged)
                End If
            End If
            ' Non-default registers also have their binding info removed when they leave the
            ' model.
            Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(e.Register)
            RemoveRegisterBindingInfo(bindingInfo)
        End If

        RemoveItemFromView(e.Register)
    End Sub

    Private Sub SceneManager_EnumerationAdded(ByVal sender As Object, ByVal e As SmartVueEnumerationEventArgs) Handles m_SceneManager.EnumerationAdded
        AddHandler CType(e.Enumeration.StartBase, ObjectProperty).ValueChanged, _
            New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueEnumerationBaseValueChanged)
        ' The new enumeration is placed under the selected node, so a selection must exist when
        ' the manager raises this event.
        AddItemIntoView(e.Enumeration, utwMenu.SelectedNodes(0), -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_EnumerationRemoved(ByVal sender As Object, ByVal e As SmartVueEnumerationEventArgs) Handles m_SceneManager.EnumerationRemoved
        RemoveHandler CType(e.Enumeration.StartBase, ObjectProperty).ValueChanged, _
            New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf SmartVueEnumerationBaseValueChanged)
        RemoveItemFromView(e.Enumeration)
    End Sub

    Private Sub SceneManager_ConditionAdded(ByVal sender As Object, ByVal e As SmartVueConditionEventArgs) Handles m_SceneManager.ConditionAdded
        ' Like enumerations, a new condition goes under the selected node.
        AddItemIntoView(e.Condition, utwMenu.SelectedNodes(0), -1, m_SelectAddedTreeNode, m_InvokeBeginEdit)
    End Sub

    Private Sub SceneManager_ConditionRemoved(ByVal sender As Object, ByVal e As SmartVueConditionEventArgs) Handles m_SceneManager.ConditionRemoved
        RemoveItemFromView(e.Condition)
    End Sub

#End Region

#Region "Scene property value changed events"

    Private Sub SmartVueTextSectionValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Unwraps the new property value and applies the rule in the overload below.
        SmartVueTextSectionValueChanged(CType(e.NewValue, ISmartVueValueHolder))
    End Sub

    Private Sub SmartVueTextSectionValueChanged(ByVal value As ISmartVueValueHolder)
        ' The five scene-text editors are enabled only when ValueSelect is 0; any other value
        ' disables them all.
        Dim bEnable As Boolean = value.ValueSelect = 0
        tpeSceneText.Enabled = bEnable
        tpePasswordSceneText.Enabled = bEnable
        tpeGroupEnumSceneText.Enabled = bEnable
        tpeSelectValueEnumText.Enabled = bEnable
        tpeEditDateTimeSceneText.Enabled = bEnable
    End Sub

    Private Sub SmartVueSceneValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Unless the selected scene's function is SelectHvacModeIconGroup, choosing an enumeration
        ' register resets the filter properties. An icon register also switches the function to
        ' match its IconType. Once the function becomes SelectHvacModeIconGroup, later value
        ' changes skip all of this.
        Dim currentScene As SmartVueScene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
        If currentScene.SceneFunction.Value <> SmartVueSceneFunction.SelectHvacModeIconGroup Then
            ' The reset is skipped while controls are initializing, so values loaded from the
            ' model stay unchanged.
            If TypeOf e.NewValue Is SmartVueEnumRegister AndAlso Not m_InitializingControls Then
                currentScene.TextFilter.Value = "No Filters"
                currentScene.EnableEnumerationFilter.Value = False
                currentScene.IsStaticEnumerationFilter.Value = True
                currentScene.FilterRegister.Value = New SmartVueValueHolder(0)
                currentScene.EnumerationFilterSelection.Value.Reset()
            End If
            If TypeOf e.NewValue Is SmartVueEnumRegister AndAlso CType(e.NewValue, SmartVueEnumRegister).IsIconRegister Then

                Select Case CType(e.NewValue, SmartVueEnumRegister).IconType

                    Case GetType(SmartVueUnitIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectUnitIconGroup
                    Case GetType(SmartVueFanSpeedIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectFanSpeedIconGroup
                    Case GetType(SmartVueHvacModeIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectHvacModeIconGroup
                    Case GetType(SmartVueOccupancyIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectOccupancyIconGroup
                    Case GetType(SmartVueEcoVueIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectEcoVueIconGroup
                    Case GetType(SmartVueAlarmIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectAlarmIconGroup
                    Case GetType(SmartVueLightIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectLightIconGroup
                    Case GetType(SmartVueBlindIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectBlindIconGroup
                    Case GetType(SmartVueTemperatureIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectTemperatureIconGroup
                    Case GetType(SmartVueClockIcon)
                        currentScene.SceneFunction.Value = SmartVueSceneFunction.SelectClockIconGroup

                End Select
            End If
        End If
    End Sub

    Private Sub SmartVueScenePrecisionValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        Dim currentScene As SmartVueScene = DirectCast(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)

        ' The increment editor is shown only for an editing scene whose value is not
        ' DefaultRegisters(8) and when the new precision is not 7. Its labels are rebuilt only
        ' when it is visible.
        epeIncrement.Visible = (SmartVueSceneManager.IsEditingScene(currentScene) AndAlso currentScene.SceneValue.Value IsNot Me.m_SceneManager.DefaultRegisters(8) AndAlso e.NewValue <> 7)
        If epeIncrement.Visible Then
            UpdateIncrementValueLabels()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the increment list for the selected scene's precision. Each item keeps its step key
    ''' as its value, and its label is the step scaled down by 10 to the power of the precision.
    ''' </summary>
    Private Sub UpdateIncrementValueLabels()
        Dim currentScene As SmartVueScene = DirectCast(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)
        epeIncrement.CustomEnumItems.Clear()

        For Each increment As KeyValuePair(Of Integer, Double) In _IncrementSteps

            ' Exponentiation binds tightest: with precision 2 and a step of 5, 10 ^ 2 is 100, 1 /
            ' 100 is 0.01, and times 5 gives "0.05".
            Dim str As String = (1 / 10 ^ currentScene.Precision.Value * increment.Value)
            epeIncrement.CustomEnumItems.Add(New CustomEnumItem(increment.Key, str, str))

        Next

        epeIncrement.RefreshValue()
    End Sub

    Private Sub SmartVueEnumRegisterValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' TryCast gives Nothing when the new value is not an enumeration, which leaves the default
        ' list empty.
        LoadEnumRegisterDefaultValues(TryCast(e.Property.Value, SmartVueEnumeration))
    End Sub

    ''' <summary>
    ''' The list is cleared first so members from an earlier enumeration do not remain. Each member
    ''' becomes an item whose value is its index and whose text is its name.
    ''' </summary>
    Private Sub LoadEnumRegisterDefaultValues(ByVal enumeration As SmartVueEnumeration)
        epeEnumRegisterDefault.CustomEnumItems.Clear()
        If Not enumeration Is Nothing Then

            For i As Integer = 0 To enumeration.Members.Count - 1
                epeEnumRegisterDefault.CustomEnumItems.Add(New CustomEnumItem(i, enumeration.Members(i), enumeration.Members(i)))
            Next
            epeEnumRegisterDefault.RefreshValue()
        End If
    End Sub

    Private Sub SmartVueEnumerationBaseValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' The check guards against an empty selection. The cast assumes the selected node holds an
        ' enumeration.
        If utwMenu.SelectedNodes.Count > 0 Then
            InitializeEnumerationView(CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration))
        End If
    End Sub

    Private Sub SmartVueIconRegisterChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' The property's Owner is the icon register whose StartBaseIcon or Offset changed, and its
        ' icon enumeration is refreshed.
        RefreshIconsEnumeration(CType(e.Property.Owner, SmartVueEnumRegister))
    End Sub

    Private Sub SmartVueIconRegisterOffsetValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

    End Sub

#End Region

End Class
End Namespace
