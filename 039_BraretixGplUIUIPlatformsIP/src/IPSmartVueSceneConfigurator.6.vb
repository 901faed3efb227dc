' Part of a configurator control that edits a scene manager's scenes, registers, conditions and
' enumerations through a tree menu (utwMenu), data grids and property editors. On load it scales
' the splitters, builds the tree from m_SceneManager and subscribes to ValueChanged events on many
' model properties. The Disposed handler removes those same handlers under the same conditions, so
' the two lists must change together. Tree nodes carry their model entity in Tag, which the edit
' handlers cast back. Grid double-clicks use that link in reverse to jump to the matching tree
' node.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Info.IP.Tools
Imports Braretix.Gpl.Model.Configuration.IP
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Devices.Application.Configuration.Backup
Imports Braretix.Gpl.Info.IP.BACnet.Registers
Imports Braretix.Gpl.Model.Tools.Common
Imports Braretix.Gpl.Model.Configuration.ValueObjects
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.Model.Configuration.Common.Layout
Imports Infragistics.Win.UltraWinTabControl
Imports Braretix.Shared
Imports Braretix.Network.IP
Imports Infragistics.Shared


Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region "Objects and Controls"

    ''' <summary>
    ''' Treats UInt32.MaxValue as the "no BACnet object" value. All four write-priority editors are
    ''' enabled only when a real object identifier is set, so a NewValue of UInt32.MaxValue disables
    ''' all of them.
    ''' </summary>
    Private Sub SmartVueRegisterBacnetObjectValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

        Dim isActive As Boolean = (e.NewValue <> UInt32.MaxValue)
        Me.npeValueRegisterWritePriority.Enabled = isActive
        Me.npeEnumRegisterWritePriority.Enabled = isActive
        Me.npeDelayRegisterWritePriority.Enabled = isActive
        Me.npeValidityRegisterWritePriority.Enabled = isActive

    End Sub

    ''' <summary>
    ''' Member values shown in the grid are derived from StartBase (see CellBeginEdit), so the
    ''' enumeration view is rebuilt for the selected node. The Count check skips the rebuild when
    ''' the event fires with nothing selected.
    ''' </summary>
    Private Sub SmartVueEnumerationBaseValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

        If Me.utwMenu.SelectedNodes.Count > 0 Then
            InitializeEnumerationView(Me.utwMenu.SelectedNodes(0).Tag)
        End If

    End Sub

    ''' <summary>
    ''' Subscribed in LoadTreeViewObjects to both StartBaseIcon and Offset of icon registers. The
    ''' property's owner, the register itself, is passed on so its icon enumeration can be
    ''' refreshed.
    ''' </summary>
    Private Sub SmartVueIconRegisterChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        RefreshIconsEnumeration(e.Property.Owner)
    End Sub

    Private Sub SmartVueIconRegisterOffsetValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Unlike the BACnet object handler, only the value register's write priority follows the
    ''' binding here. Any value above zero enables it, and the other three priority editors are left
    ''' unchanged.
    ''' </summary>
    Private Sub SmartVueRegisterBindingValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

        Dim isActive As Boolean = (e.NewValue > 0)
        Me.npeValueRegisterWritePriority.Enabled = isActive

    End Sub

    Private Sub OnSmartVueModelTypeChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

        UpdateModuleOptionsVisibility()

    End Sub

    ''' <summary>
    ''' Called at initialization and whenever the model type changes. Each ModuleOptions child node
    ''' is shown only if Resource supports the matching input type. The node keys must match the
    ''' keys defined for the tree.
    ''' </summary>
    Private Sub UpdateModuleOptionsVisibility()

        Me.utwMenu.Nodes("ModuleOptions").Nodes("SpaceTempProps").Visible = Resource.SupportsInputType(SmartVueInputType.SpaceTemp)
        Me.utwMenu.Nodes("ModuleOptions").Nodes("HumidityProps").Visible = Resource.SupportsInputType(SmartVueInputType.Humidity)
        Me.utwMenu.Nodes("ModuleOptions").Nodes("CO2Props").Visible = Resource.SupportsInputType(SmartVueInputType.CO2)
        Me.utwMenu.Nodes("ModuleOptions").Nodes("OccupancyProps").Visible = Resource.SupportsInputType(SmartVueInputType.Motion)

    End Sub

#End Region

#Region "Events Handlers"

    ''' <summary>
    ''' Pre-fills an empty MemberValue cell with StartBase plus the row index, so StartBase 100 on
    ''' row 3 gives 103. This assumes the selected node's Tag is a SmartVueEnumeration.
    ''' </summary>
    Private Sub dgvEnumMembers_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvEnumMembers.CellBeginEdit

        If String.IsNullOrEmpty(Me.dgvEnumMembers.Rows(e.RowIndex).Cells("MemberValue").Value) Then
            Me.dgvEnumMembers.Rows(e.RowIndex).Cells("MemberValue").Value = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).StartBase.Value + e.RowIndex
        End If

    End Sub

    ''' <summary>
    ''' An empty name leaves the model unchanged. Otherwise the upper-cased name replaces the member
    ''' at the current row, or is appended if that row is past the end of the list. With two
    ''' members, typing into row 5 adds a third member at index 2 rather than at index 5. The view
    ''' is then rebuilt from the model.
    ''' </summary>
    Private Sub dgvEnumMembers_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEnumMembers.CellEndEdit

        Dim column As String = CStr(Me.dgvEnumMembers.Rows(e.RowIndex).Cells("MemberName").Value)
        If Not String.IsNullOrEmpty(column) Then
            If Me.dgvEnumMembers.CurrentCell.RowIndex < CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members.Count Then
                CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members(Me.dgvEnumMembers.CurrentCell.RowIndex) = column.ToUpper()
            Else
                CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members.Add(column.ToUpper())
            End If
            InitializeEnumerationView(Me.utwMenu.SelectedNodes(0).Tag)
        End If

    End Sub

    ''' <summary>
    ''' Delete outside edit mode removes the member under the current row from the model, then
    ''' rebuilds the grid. Rows past the member count are blank filler rows and are ignored. The
    ''' current cell is restored to the same row and column after the rebuild.
    ''' </summary>
    Private Sub dgvEnumMembers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvEnumMembers.KeyDown

        Dim rowIndex As Integer = Me.dgvEnumMembers.CurrentCell.RowIndex
        Dim columnIndex As Integer = Me.dgvEnumMembers.CurrentCell.ColumnIndex
        Dim members As List(Of String) = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members
        If Not Me.dgvEnumMembers.IsCurrentCellInEditMode AndAlso e.KeyCode = Keys.Delete AndAlso rowIndex < members.Count Then
            members.RemoveAt(rowIndex)
            InitializeEnumerationView(Me.utwMenu.SelectedNodes(0).Tag)
            Me.dgvEnumMembers.CurrentCell = Me.dgvEnumMembers.Rows(rowIndex).Cells(columnIndex)
        End If

    End Sub

    ''' <summary>
    ''' m_SelectAddedTreeNode is cleared while the modal limits dialog is open and set again after
    ''' it closes. The dialog edits the scene taken from the selected node's Tag.
    ''' </summary>
    Private Sub btnConfigLimits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigLimits.Click

        Me.m_SelectAddedTreeNode = False
        Using limitsConfiguration As IPSmartVueLimitsConfiguration = New IPSmartVueLimitsConfiguration()
            limitsConfiguration.Scene = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)
            limitsConfiguration.ShowDialog()
        End Using
        Me.m_SelectAddedTreeNode = True

    End Sub

    ''' <summary>
    ''' Same pattern as the limits button, but opening the enumeration filter dialog for the
    ''' selected scene.
    ''' </summary>
    Private Sub btnStringFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStringFilter.Click

        Me.m_SelectAddedTreeNode = False
        Using filtersConfiguration As IPSmartVueEnumerationFilterConfiguration = New IPSmartVueEnumerationFilterConfiguration()
            filtersConfiguration.Scene = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)
            filtersConfiguration.ShowDialog()
        End Using
        Me.m_SelectAddedTreeNode = True

    End Sub

    ''' <summary>
    ''' Opens the same enumeration filter dialog as the string filter button.
    ''' </summary>
    Private Sub btnStringValueFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStringValueFilter.Click

        Me.m_SelectAddedTreeNode = False
        Using filtersConfiguration As IPSmartVueEnumerationFilterConfiguration = New IPSmartVueEnumerationFilterConfiguration()
            filtersConfiguration.Scene = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)
            filtersConfiguration.ShowDialog()
        End Using
        Me.m_SelectAddedTreeNode = True

    End Sub

    ''' <summary>
    ''' Opens the same enumeration filter dialog as the string filter button.
    ''' </summary>
    Private Sub btnIconFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIconFilter.Click

        Me.m_SelectAddedTreeNode = False
        Using filtersConfiguration As IPSmartVueEnumerationFilterConfiguration = New IPSmartVueEnumerationFilterConfiguration()
            filtersConfiguration.Scene = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene)
            filtersConfiguration.ShowDialog()
        End Using
        Me.m_SelectAddedTreeNode = True

    End Sub

    ''' <summary>
    ''' Header clicks report RowIndex -1 and rows without a Tag are skipped. Nothing is passed as
    ''' the search start here, while the other grids search under their own root node. The found
    ''' node is selected, made active and scrolled into view.
    ''' </summary>
    Private Sub dgvCompilationErrors_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvCompilationErrors.CellDoubleClick

        If e.RowIndex <> -1 Then
            If Me.dgvCompilationErrors.Rows(e.RowIndex).Tag IsNot Nothing Then
                Dim node As UltraTreeNode = GetAssociatedTreeNode(Nothing, CType(Me.dgvCompilationErrors.Rows(e.RowIndex).Tag, ISmartVueEntity))
                node.Selected = True
                Me.utwMenu.ActiveNode = node
                node.BringIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Navigates from a register row to its node, searching under the Registers root.
    ''' </summary>
    Private Sub dgvRegisters_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllRegisters.CellDoubleClick

        If e.RowIndex <> -1 Then
            If Me.dgvAllRegisters.Rows(e.RowIndex).Tag IsNot Nothing Then
                Dim node As UltraTreeNode = GetAssociatedTreeNode(Me.utwMenu.Nodes("Registers"), CType(Me.dgvAllRegisters.Rows(e.RowIndex).Tag, ISmartVueEntity))
                node.Selected = True
                Me.utwMenu.ActiveNode = node
                node.BringIntoView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Navigates from a condition row to its node, searching under the Conditions root.
    ''' </summary>
    Private Sub dgvCondition_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllConditions.CellDoubleClick

        If e.RowIndex <> -1 Then
            If Me.dgvAllConditions.Rows(e.RowIndex).Tag IsNot Nothing Then
                Dim node As UltraTreeNode = GetAssociatedTreeNode(Me.utwMenu.Nodes("Conditions"), CType(Me.dgvAllConditions.Rows(e.RowIndex).Tag, ISmartVueEntity))
                node.Selected = True
                Me.utwMenu.ActiveNode = node
                node.BringIntoView()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Navigates from an enumeration row to its node, searching under the Enumerations root.
    ''' </summary>
    Private Sub dgvEnumeration_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllEnumerations.CellDoubleClick

        If e.RowIndex <> -1 Then
            If Me.dgvAllEnumerations.Rows(e.RowIndex).Tag IsNot Nothing Then
                Dim node As UltraTreeNode = GetAssociatedTreeNode(Me.utwMenu.Nodes("Enumerations"), CType(Me.dgvAllEnumerations.Rows(e.RowIndex).Tag, ISmartVueEntity))
                node.Selected = True
                Me.utwMenu.ActiveNode = node
                node.BringIntoView()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Navigates from a scene row to its node, searching under the Scenes root.
    ''' </summary>
    Private Sub dgvScene_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllScenes.CellDoubleClick

        If e.RowIndex <> -1 Then
            If Me.dgvAllScenes.Rows(e.RowIndex).Tag IsNot Nothing Then
                Dim node As UltraTreeNode = GetAssociatedTreeNode(Me.utwMenu.Nodes("Scenes"), CType(Me.dgvAllScenes.Rows(e.RowIndex).Tag, ISmartVueEntity))
                node.Selected = True
                Me.utwMenu.ActiveNode = node
                node.BringIntoView()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Skipped in the designer. Splitter distances are scaled to the current display before the
    ''' tree and views are built.
    ''' </summary>
    Private Sub SmartVueSceneConfigurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not (DesignMode) Then
            Me.SplitContainer2.SplitterDistance = ScalingHelper.ScaleX(Me.SplitContainer2.SplitterDistance)
            Me.SplitContainer1.SplitterDistance = ScalingHelper.ScaleY(Me.SplitContainer1.SplitterDistance)
            InitializeConfigurator()

            'To support customized activator controls
            If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "Images") Then
                ' Overrides the window and the node image list when a customized "Images" property
                ' is registered for this control type.
                Braretix.Shared.Runtime.CustomizablePropertyManager.InvokeMethod("Window", Me, New Object() {"Override"})
                Braretix.Shared.Runtime.CustomizablePropertyManager.InvokeMethod("ImageList", (imglstNodes), New Object() {Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Images")})
            End If

            'Remove SmartVue-unsupported launchers from toolbars
            'Due to the Act Tab that leads to a duplication of the SmartVue reference across multiple configuration screens,
            'the unsupported buttons are removed only once when the control is initialized
            For Each key As String In {"WirelessCommissioning", "EditBaudRate", "EditMacAddress"}
                ' Tools are looked up by key and removed from the toolbar manager's tool
                ' collection.
                Dim tool As ToolBase = DirectCast(Me.utmMain.Tools(key), ToolBase)
                Me.utmMain.Tools.Remove(tool)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Mirrors every subscription made in LoadTreeViewObjects, AddSceneBranch and the model-type
    ''' handler, under the same conditions. Model objects can outlive this control, and any handler
    ''' left attached would keep it referenced and keep calling into it after disposal.
    ''' </summary>
    Private Sub SmartVueSceneConfigurator_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not (DesignMode) Then
            For Each r As SmartVueRegister In m_SceneManager.GetAllRegisters
                If Not r.IsDefaultRegister Then
                    If TypeOf r Is SmartVueEnumRegister Then
                        RemoveHandler CType(r, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged
                        If CType(r, SmartVueEnumRegister).IsIconRegister Then
                            RemoveHandler CType(r, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
                            RemoveHandler CType(r, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
                        End If
                    End If
                    Dim reg As SmartVueBindingInfo = GetRegisterBindingInfo(r)
                    If Not (reg Is Nothing) Then
                        RemoveHandler reg.NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
                    End If
                End If
            Next
            For Each c As SmartVueEnumeration In m_SceneManager.Enumerations
                RemoveHandler c.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
            Next
            For Each s As SmartVueScene In m_SceneManager.RootScenes
                RemoveSceneHandlers(s)
            Next
            RemoveHandler Resource.ModelType.ValueChanged, AddressOf OnSmartVueModelTypeChanged

            ' The references are dropped only after all handlers have been removed, because the
            ' loops above read m_SceneManager.
            m_SceneManager = Nothing
            m_DrawFilter = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Order matters here. Section nodes must be tagged before objects are loaded under them. The
    ''' tree is collapsed and then three roots are expanded, and the draw filter is attached. Only
    ''' the Scenes root is left selected and active. Compilation runs last, once the tree exists.
    ''' </summary>
    Private Sub InitializeConfigurator()

        m_SceneManager.IconRegistersUpdated = True
        UpdateModuleOptionsVisibility()
        InitializeTreeViewNodes()
        LoadTreeViewObjects()
        Me.utwMenu.CollapseAll()
        Me.utwMenu.Nodes("Scenes").Expanded = True
        Me.utwMenu.Nodes("Registers").Expanded = True
        Me.utwMenu.Nodes("ModuleOptions").Expanded = True

        Me.utwMenu.DrawFilter = m_DrawFilter

        Me.utwMenu.SelectedNodes.Clear()
        Me.utwMenu.Nodes("Scenes").Selected = True
        Me.utwMenu.ActiveNode = Me.utwMenu.Nodes("Scenes")
        ' Seeds the rename map with each register node's current text mapped to itself, so later
        ' renames can be traced back to the name loaded here.
        m_RegisterNameChanges.Clear()
        m_RegisterNamesHasChanged = False

        For Each node As UltraTreeNode In Me.utwMenu.Nodes("Registers").Nodes("StandardRegisters").Nodes
            m_RegisterNameChanges.Add(node.Text, node.Text)
        Next
        For Each node As UltraTreeNode In Me.utwMenu.Nodes("Registers").Nodes("SharedRegisters").Nodes
            m_RegisterNameChanges.Add(node.Text, node.Text)
        Next
        ' Hidden after UpdateModuleOptionsVisibility has set its children, so the child visibility
        ' is kept for when the root is shown.
        Me.utwMenu.Nodes("ModuleOptions").Visible = False

        CompileEntities()

    End Sub

    ''' <summary>
    ''' Does nothing if there is no scene manager. Default conditions and default registers are not
    ''' added to the tree. Registers are placed under the Standard or Shared section node by their
    ''' Section value, and registers of any other section get handlers but no node. Root scenes are
    ''' added last, each with its whole subtree.
    ''' </summary>
    Private Sub LoadTreeViewObjects()

        If m_SceneManager IsNot Nothing Then

            For Each condition As SmartVueCondition In m_SceneManager.Conditions
                If Not (condition.IsDefaultCondition) Then
                    AddItemIntoView(condition, Me.utwMenu.Nodes("Conditions"), -1, False, False)
                End If

            Next

            For Each enumeration As SmartVueEnumeration In m_SceneManager.Enumerations
                ' This subscription is removed again in the Disposed handler.
                AddHandler enumeration.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
                AddItemIntoView(enumeration, Me.utwMenu.Nodes("Enumerations"), -1, False, False)
            Next

            ' Adds 15 blank rows (0 through 14 inclusive) to the member grid, giving room to enter
            ' members beyond the current count.
            For i As Integer = 0 To 14
                Me.dgvEnumMembers.Rows.Add()
            Next

            For Each register As SmartVueRegister In m_SceneManager.GetAllRegisters
                If Not register.IsDefaultRegister Then
                    If TypeOf register Is SmartVueEnumRegister Then
                        ' This subscription and the others in this block are removed in the
                        ' Disposed handler, and both places check the same conditions.
                        AddHandler CType(register, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged
                        If CType(register, SmartVueEnumRegister).IsIconRegister Then
                            AddHandler CType(register, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
                            AddHandler CType(register, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
                        End If
                    End If

                    Dim reg As SmartVueBindingInfo = GetRegisterBindingInfo(register)

                    If Not (reg Is Nothing) Then
                        AddHandler reg.NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
                    End If

                    If register.Section = SmartVueRegisterSection.StandardRegisters Then
                        AddItemIntoView(register, Me.utwMenu.Nodes("Registers").Nodes("StandardRegisters"), -1, False, False)
                    ElseIf register.Section = SmartVueRegisterSection.SharedRegisters Then
                        AddItemIntoView(register, Me.utwMenu.Nodes("Registers").Nodes("SharedRegisters"), -1, False, False)
                    End If

                End If

            Next

            For Each scene As SmartVueScene In m_SceneManager.RootScenes
                AddSceneBranch(scene, Me.utwMenu.Nodes("Scenes"), -1, False, False)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Handlers are attached before the node is added. Children are added under the node found for
    ''' this scene, so a parent's node must exist before its children are added. RemoveSceneHandlers
    ''' undoes the three subscriptions.
    ''' </summary>
    Private Sub AddSceneBranch(ByVal scene As SmartVueScene, ByVal parentNode As UltraTreeNode, ByVal index As Int32, ByVal selectNode As Boolean, ByVal invokeBeginEdit As Boolean)

        AddHandler scene.TextSectionData.ValueChanged, AddressOf SmartVueTextSectionValueChanged
        AddHandler scene.SceneValue.ValueChanged, AddressOf SmartVueSceneValueChanged
        AddHandler scene.Precision.ValueChanged, AddressOf SmartVueScenePrecisionValueChanged

        AddItemIntoView(scene, parentNode, index, selectNode, invokeBeginEdit)

        For Each subScene As SmartVueScene In scene.ChildrenScenes
            AddSceneBranch(subScene, GetAssociatedTreeNode(parentNode, scene), -1, False, False)
        Next

    End Sub

    ''' <summary>
    ''' Section nodes are tagged with their section value, module option nodes with Resource, and
    ''' SharedOptions with Resource.Config. This lets selecting those nodes resolve the object to
    ''' edit. The compilation errors node starts hidden.
    ''' </summary>
    Private Sub InitializeTreeViewNodes()

        CType(Me.utwMenu.Nodes("Registers").Nodes("StandardRegisters"), SubObjectBase).Tag = SmartVueRegisterSection.StandardRegisters
        CType(Me.utwMenu.Nodes("Registers").Nodes("SharedRegisters"), SubObjectBase).Tag = SmartVueRegisterSection.SharedRegisters

        CType(Me.utwMenu.Nodes("ModuleOptions"), SubObjectBase).Tag = Resource
        CType(Me.utwMenu.Nodes("ModuleOptions").Nodes("SpaceTempProps"), SubObjectBase).Tag = Resource
        CType(Me.utwMenu.Nodes("ModuleOptions").Nodes("HumidityProps"), SubObjectBase).Tag = Resource
        CType(Me.utwMenu.Nodes("ModuleOptions").Nodes("CO2Props"), SubObjectBase).Tag = Resource
        CType(Me.utwMenu.Nodes("ModuleOptions").Nodes("OccupancyProps"), SubObjectBase).Tag = Resource
        CType(Me.utwMenu.Nodes("SharedOptions"), SubObjectBase).Tag = Resource.Config

        Me.utwMenu.Nodes("CompilationErrors").Visible = False

    End Sub

    ''' <summary>
    ''' Depth-first and recursive, matching AddSceneBranch, so every scene in the branch loses the
    ''' three handlers it was given.
    ''' </summary>
    Private Sub RemoveSceneHandlers(ByVal scene As SmartVueScene)

        RemoveHandler scene.TextSectionData.ValueChanged, AddressOf SmartVueTextSectionValueChanged
        RemoveHandler scene.SceneValue.ValueChanged, AddressOf SmartVueSceneValueChanged
        RemoveHandler scene.Precision.ValueChanged, AddressOf SmartVueScenePrecisionValueChanged

        For Each subScene As SmartVueScene In scene.ChildrenScenes
            RemoveSceneHandlers(subScene)
        Next

    End Sub

    Private Sub lblConfigureTimeSyncRecipient_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblConfigureTimeSyncRecipient.LinkClicked

    End Sub

    ''' <summary>
    ''' Root scenes, which have no ParentScene, change nothing here. Menu and up-one-level scenes go
    ''' to the submenu tab with the condition editor loaded. The group title is "Menu Scene" for
    ''' SubMenu and Menu_P, and "Up One Level Scene" otherwise. All other scenes use the scene tab
    ''' with function-specific controls.
    ''' </summary>
    Private Sub InitializeSceneView(ByVal scene As SmartVueScene)

        If scene.ParentScene IsNot Nothing Then
            Me.utabFunction.SelectedTab = Nothing
            If scene.SceneType = SmartVueSceneType.SubMenu OrElse scene.SceneType = SmartVueSceneType.Menu_P OrElse scene.SceneType = SmartVueSceneType.UpOneLevel Then
                Me.utabMain.SelectedTab = Me.utabpSubMenu.Tab
                LoadConditions(Me.epeMenuSceneCondition)
                Me.ogbSceneMenu.Text = CStr(IIf(scene.SceneType = SmartVueSceneType.SubMenu OrElse scene.SceneType = SmartVueSceneType.Menu_P, "Menu Scene", "Up One Level Scene"))
                Me.ogbSceneMenu.ObjectToBind = scene
            Else
                Me.utabMain.SelectedTab = Me.utabpScene.Tab

                InitializeSceneControls(scene)

                'INITIALIZATION OF THE ICON INFO
                SmartVueIconSelection.LoadIconGroups(scene)
                ' The icon programmer is hidden for ChangeRegister scenes and shown for every
                ' other function.
                Me.ogbIconsSelection.SetProgrammerVisible(Not (scene.SceneFunction.Value = SmartVueSceneFunction.ChangeRegister), True)

                ' Binds the scene to the controls on the function tab that InitializeSceneControls
                ' selected. The function tab was cleared above, so this depends on that call
                ' having selected one.
                ObjectBindingHelper.DistributeObjectToChildren(Me.utabFunction.SelectedTab.TabPage, scene)

                Me.ogbIconsSelection.ObjectToBind = scene
            End If
        End If

    End Sub

    ''' <summary>
    ''' Layout of the right panel is suspended while controls are swapped for the scene's function,
    ''' which avoids repeated relayouts. Any function not listed falls through to the group
    ''' enumeration layout.
    ''' </summary>
    Private Sub InitializeSceneControls(ByVal scene As SmartVueScene)

        Braretix.Win.Controls.LayoutLogic.SuspendLayout(SplitContainer2.Panel2)

        Select Case scene.SceneFunction.Value
            Case SmartVueSceneFunction.NormalDisplay
                InitializeControlsInNormalDisplay(scene)
            Case SmartVueSceneFunction.EditWithUpAndDown, SmartVueSceneFunction.DisplayEditWithUpAndDown, SmartVueSceneFunction.UseRotarySelector
                InitializeControlsInEditDisplay(scene)
            Case SmartVueSceneFunction.EditInternalConfiguration
                InitializeControlsInEditInternalConfiguration(scene)
            Case SmartVueSceneFunction.PasswordValidation
                InitializeControlsInPasswordDisplay()
            Case SmartVueSceneFunction.ChangeRegister
                InitializeControlsInChangeRegisterDisplay()
            Case SmartVueSceneFunction.ShowHardwareInfo
                InitializeControlsInHardwareInfoDisplay()
            Case SmartVueSceneFunction.SelectStringEnumeration
                InitializeControlsInStringEnumerationDisplay()
            Case SmartVueSceneFunction.SelectValueEnumeration
                InitializeControlsInValueEnumerationDisplay(scene)
            Case SmartVueSceneFunction.EditDateTime
                InitializeControlsInEditDateTimeDisplay(scene)
            Case Else
                InitializeControlsInGroupEnumerationDisplay()
        End Select

        ' The text section handler is called directly with the current value, so the text controls
        ' match this scene without waiting for a change event.
        Me.SmartVueTextSectionValueChanged(scene.TextSectionData.Value)

        Braretix.Win.Controls.LayoutLogic.ResumeLayout(SplitContainer2.Panel2)

    End Sub

#End Region

End Class
