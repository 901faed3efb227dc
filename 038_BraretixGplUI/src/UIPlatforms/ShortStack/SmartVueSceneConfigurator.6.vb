' This part of the SmartVueSceneConfigurator user control edits enumeration members in a grid,
' opens limit and filter dialogs for a scene, and jumps from the summary grids to tree nodes on
' double-click. It also fills the utwMenu tree from m_SceneManager on load and detaches the model
' event handlers on dispose. Each tree node's Tag holds its model object, and most handlers read
' it back by casting utwMenu.SelectedNodes(0).Tag, so they assume one node is selected and that it
' carries the expected type. Handlers attached in LoadTreeViewObjects and AddSceneBranch are
' removed in the Disposed handler and RemoveSceneHandlers, so the two sides must use the same
' filters.
Imports Braretix.Gpl.Graphics
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Info.Parsers
Imports Braretix.Gpl.Model.Configuration.Registers
Imports Braretix.Network.Win
Imports Braretix.Plugin
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Win
Imports Braretix.Win.Controls
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model.Configuration.Common
Namespace UIPlatforms.ShortStack

Partial Public Class SmartVueSceneConfigurator
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Prefills the MemberValue cell whenever it is empty, whichever column is being edited. The
  ''' value is the enumeration's start base plus the row index, so with StartBase 10, editing row 3
  ''' puts 13 there. This matches the numbering that InitializeEnumerationView writes.
  ''' </summary>
  Private Sub dgvEnumMembers_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvEnumMembers.CellBeginEdit

    'prefill cell with default value
    If String.IsNullOrEmpty(CType(dgvEnumMembers.Rows(e.RowIndex).Cells("MemberValue").Value, String)) Then

      dgvEnumMembers.Rows(e.RowIndex).Cells("MemberValue").Value = CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).StartBase.Value + e.RowIndex

    End If

  End Sub

  ''' <summary>
  ''' Writes the edited name back to the model in upper case. An empty name changes nothing, so
  ''' clearing a cell does not remove a member; only the Delete key in dgvEnumMembers_KeyDown does
  ''' that.
  ''' </summary>
  Private Sub dgvEnumMembers_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEnumMembers.CellEndEdit
    Dim member As String = CType(dgvEnumMembers.Rows(e.RowIndex).Cells("MemberName").Value, String)

    If Not String.IsNullOrEmpty(member) Then

      Dim members = CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members

      ' The row comes from CurrentCell rather than e.RowIndex. A row past the end of the list
      ' appends instead of inserting at that row. With 2 members, naming row 5 adds a third
      ' member, which the refresh below shows on row 2.
      If dgvEnumMembers.CurrentCell.RowIndex < members.Count Then
        members(dgvEnumMembers.CurrentCell.RowIndex) = member.ToUpper()
      Else
        members.Add(member.ToUpper())
      End If

      ' Rebuilds every row from the model, so values are renumbered and rows past the member count
      ' are cleared.
      InitializeEnumerationView(CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration))
    End If
  End Sub

  ''' <summary>
  ''' Delete outside edit mode removes the member on the current row. Later members move up one row,
  ''' and their displayed values drop by one because each value is StartBase plus the row index.
  ''' </summary>
  Private Sub dgvEnumMembers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvEnumMembers.KeyDown
    Dim SelectedRow = dgvEnumMembers.CurrentCell.RowIndex
    Dim SelectedCol = dgvEnumMembers.CurrentCell.ColumnIndex


    Dim members = CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members
    If Not dgvEnumMembers.IsCurrentCellInEditMode AndAlso e.KeyCode = System.Windows.Forms.Keys.Delete Then
      If SelectedRow < members.Count Then
        members.RemoveAt(SelectedRow)
        InitializeEnumerationView(CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration))
        ' The grid always holds MaximumEnumerationMembers rows, so the same row and column still
        ' exist after the refresh, and the cursor stays where it was.
        dgvEnumMembers.CurrentCell = dgvEnumMembers.Rows(SelectedRow).Cells(SelectedCol)
      End If
    End If
  End Sub

#Region " Filter and Limits buttons management "

  ''' <summary>
  ''' m_SelectAddedTreeNode is False only while the dialog is shown. ShowDialog blocks until the
  ''' dialog closes, and the Using block disposes it before the flag is set back to True.
  ''' </summary>
  Private Sub btnConfigLimits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigLimits.Click
    m_SelectAddedTreeNode = False
    Using configstring As New SmartVueLimitsConfiguration()
      configstring.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
      configstring.ShowDialog()

    End Using
    m_SelectAddedTreeNode = True
  End Sub

  ''' <summary>
  ''' Same flag pattern as btnConfigLimits_Click, around the enumeration filter dialog for the
  ''' selected scene.
  ''' </summary>
  Private Sub btnStringFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStringFilter.Click
    m_SelectAddedTreeNode = False
    Using stringfilter As New SmartVueEnumerationFilterConfiguration()
      stringfilter.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
      stringfilter.ShowDialog()

    End Using
    m_SelectAddedTreeNode = True
  End Sub
  ''' <summary>
  ''' Same flag pattern and dialog setup as btnStringFilter_Click.
  ''' </summary>
  Private Sub btnStringValueFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStringValueFilter.Click
    m_SelectAddedTreeNode = False
    Using stringvaluefilter As New SmartVueEnumerationFilterConfiguration()
      stringvaluefilter.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
      stringvaluefilter.ShowDialog()

    End Using
    m_SelectAddedTreeNode = True
  End Sub
  ''' <summary>
  ''' Same flag pattern and dialog setup as btnStringFilter_Click.
  ''' </summary>
  Private Sub btnIconFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIconFilter.Click
    m_SelectAddedTreeNode = False
    Using iconfilter As New SmartVueEnumerationFilterConfiguration()
      iconfilter.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
      iconfilter.ShowDialog()

    End Using
    m_SelectAddedTreeNode = True
  End Sub

#End Region

#Region " Tree View Double click "

  ''' <summary>
  ''' The header row (index -1) and rows without a Tag are ignored. This is the only grid that
  ''' searches the whole tree, by passing Nothing as the root, because an error can refer to any
  ''' kind of entity.
  ''' </summary>
  Private Sub dgvCompilationErrors_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvCompilationErrors.CellDoubleClick
    If e.RowIndex = -1 OrElse dgvCompilationErrors.Rows(e.RowIndex).Tag Is Nothing Then Exit Sub

    Dim selectedNode = GetAssociatedTreeNode(Nothing, CType(dgvCompilationErrors.Rows(e.RowIndex).Tag, ISmartVueEntity))

    ' Selecting, activating and scrolling the node lets the tree's own selection logic show the
    ' matching editor.
    selectedNode.Selected = True
    utwMenu.ActiveNode = selectedNode
    selectedNode.BringIntoView()
  End Sub

  ''' <summary>
  ''' Searches only under the Registers node; the row's Tag is the register entity.
  ''' </summary>
  Private Sub dgvRegisters_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllRegisters.CellDoubleClick
    If e.RowIndex = -1 OrElse dgvAllRegisters.Rows(e.RowIndex).Tag Is Nothing Then Exit Sub

    Dim selectedNode = GetAssociatedTreeNode(utwMenu.Nodes("Registers"), CType(dgvAllRegisters.Rows(e.RowIndex).Tag, ISmartVueEntity))

    selectedNode.Selected = True
    utwMenu.ActiveNode = selectedNode
    selectedNode.BringIntoView()
  End Sub

  ''' <summary>
  ''' Same lookup as the register grid, limited to the Conditions branch.
  ''' </summary>
  Private Sub dgvCondition_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllConditions.CellDoubleClick
    If e.RowIndex = -1 OrElse dgvAllConditions.Rows(e.RowIndex).Tag Is Nothing Then Exit Sub
    Dim selectedNode = GetAssociatedTreeNode(utwMenu.Nodes("Conditions"), CType(dgvAllConditions.Rows(e.RowIndex).Tag, ISmartVueEntity))
    selectedNode.Selected = True
    utwMenu.ActiveNode = selectedNode
    selectedNode.BringIntoView()
  End Sub

  ''' <summary>
  ''' Same lookup, limited to the Enumerations branch.
  ''' </summary>
  Private Sub dgvEnumeration_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllEnumerations.CellDoubleClick
    If e.RowIndex = -1 OrElse dgvAllEnumerations.Rows(e.RowIndex).Tag Is Nothing Then Exit Sub
    Dim selectedNode = GetAssociatedTreeNode(utwMenu.Nodes("Enumerations"), CType(dgvAllEnumerations.Rows(e.RowIndex).Tag, ISmartVueEntity))

    selectedNode.Selected = True
    utwMenu.ActiveNode = selectedNode
    selectedNode.BringIntoView()
  End Sub

  ''' <summary>
  ''' Same lookup, limited to the Scenes branch; nested scenes are found there because
  ''' AddSceneBranch places child scenes under their parents.
  ''' </summary>
  Private Sub dgvScene_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllScenes.CellDoubleClick
    If e.RowIndex = -1 OrElse dgvAllScenes.Rows(e.RowIndex).Tag Is Nothing Then Exit Sub
    Dim selectedNode = GetAssociatedTreeNode(utwMenu.Nodes("Scenes"), CType(dgvAllScenes.Rows(e.RowIndex).Tag, ISmartVueEntity))

    selectedNode.Selected = True
    utwMenu.ActiveNode = selectedNode
    selectedNode.BringIntoView()
  End Sub

#End Region

#Region " Load and Dispose "

  ''' <summary>
  ''' Skipped in the designer, where there is no scene manager to load. Image overrides are applied
  ''' only when an Images property is registered for this control type.
  ''' </summary>
  Private Sub SmartVueSceneConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    If Not DesignMode Then

      InitializeConfigurator()
      If CustomizablePropertyManager.Exists(GetType(SmartVueSceneConfigurator), "Images") Then
        CustomizablePropertyManager.InvokeMethod("Window", Me, New Object() {"Override"})
        CustomizablePropertyManager.InvokeMethod("ImageList", imglstTreeNodes, New Object() {CustomizablePropertyManager.GetPropertyValue(GetType(SmartVueSceneConfigurator), "Images")})
      End If
    End If
  End Sub

  ''' <summary>
  ''' Mirrors the AddHandler calls in LoadTreeViewObjects and AddSceneBranch with the same filters:
  ''' registers that are not default, enum registers only, and the two icon handlers only for icon
  ''' registers. Afterwards the manager and draw filter references are dropped.
  ''' </summary>
  Private Sub SmartVueSceneConfigurator_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    If Not DesignMode Then
      For Each reg In m_SceneManager.GetAllRegisters()
        If Not reg.IsDefaultRegister AndAlso TypeOf reg Is SmartVueEnumRegister Then
          RemoveHandler CType(reg, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged

          If CType(reg, SmartVueEnumRegister).IsIconRegister Then
            RemoveHandler CType(reg, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
            RemoveHandler CType(reg, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
          End If
        End If
      Next

      ' Every enumeration gets this handler on load, so all of them are detached here without a
      ' filter.
      For Each enm In m_SceneManager.Enumerations
        RemoveHandler enm.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
      Next

      For Each scene As SmartVueScene In m_SceneManager.RootScenes
        RemoveSceneHandlers(scene)
      Next

      m_SceneManager = Nothing
      m_DrawFilter = Nothing
    End If
  End Sub

#End Region

#Region " Initialize view "

  ''' <summary>
  ''' Order matters. Model types and section tags are set up before objects are added to the tree,
  ''' and the name-change map is built only after LoadTreeViewObjects has created the register nodes
  ''' it reads.
  ''' </summary>
  Private Sub InitializeConfigurator()
    m_SceneManager.IconRegistersUpdated = True
    LoadModelTypes()
    InitializeTreeViewNodes()
    LoadTreeViewObjects()
    utwMenu.CollapseAll()
    utwMenu.Nodes("Scenes").Expanded = True
    utwMenu.Nodes("Registers").Expanded = True
    utwMenu.DrawFilter = m_DrawFilter
    utwMenu.SelectedNodes.Clear()
    utwMenu.Nodes("Scenes").Selected = True
    utwMenu.ActiveNode = utwMenu.Nodes("Scenes")
    m_RegisterNameChanges.Clear()
    m_RegisterNamesHasChanged = False

    ' Seeds the map with each standard register's node text mapped to itself. This records the
    ' names as they were when the control loaded.
    With utwMenu.Nodes("Registers").Nodes("StandardRegisters").Nodes.GetEnumerator()
      While .MoveNext()
        Dim item = .Current
        m_RegisterNameChanges.Add(item.Text, item.Text)
      End While
    End With

    ' The same seeding for shared registers; other register sections get no node, so they are not
    ' in the map.
    With utwMenu.Nodes("Registers").Nodes("SharedRegisters").Nodes.GetEnumerator()
      While .MoveNext()
        Dim item = .Current
        m_RegisterNameChanges.Add(item.Text, item.Text)
      End While
    End With

    ' Compiling last means the error list reflects the freshly loaded model.
    CompileEntities()
  End Sub

  ''' <summary>
  ''' Each non-empty OdmInfo entry is expected as a display name and an integer value separated by
  ''' ';'. For example, "A;3" becomes an item named A with value 3. An entry without ';' fails on
  ''' the index, and a value that is not numeric fails on the Integer conversion.
  ''' </summary>
  Private Sub LoadModelTypes()
    Dim smartVueModels As New List(Of String)
    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVue) Then
      smartVueModels.Add(OdmInfo.ECSmartVue)
    End If

    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueC) Then
      smartVueModels.Add(OdmInfo.ECSmartVueC)
    End If

    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueH) Then
      smartVueModels.Add(OdmInfo.ECSmartVueH)
    End If

    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueCH) Then
      smartVueModels.Add(OdmInfo.ECSmartVueCH)
    End If

    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueM) Then
      smartVueModels.Add(OdmInfo.ECSmartVueM)
    End If

    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueCM) Then
      smartVueModels.Add(OdmInfo.ECSmartVueCM)
    End If

    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueHM) Then
      smartVueModels.Add(OdmInfo.ECSmartVueHM)
    End If

    If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueCHM) Then
      smartVueModels.Add(OdmInfo.ECSmartVueCHM)
    End If

    ' Cleared first so that loading again does not duplicate items.
    epeSmartVueModelType.CustomEnumItems.Clear()
    For Each model As String In smartVueModels
      Dim name = Split(model, ";")(0)
      Dim value As Integer = Split(model, ";")(1)
      epeSmartVueModelType.CustomEnumItems.Add(New CustomEnumItem(value, name, name))
    Next
  End Sub

  Private Sub LoadTreeViewObjects()
    If m_SceneManager Is Nothing Then Exit Sub

    For Each condition In m_SceneManager.Conditions
      If Not condition.IsDefaultCondition Then
        AddItemIntoView(condition, utwMenu.Nodes("Conditions"), -1, False, False)
      End If
    Next

    ' Only StartBase is watched on enumerations; member edits are written straight to the model by
    ' the grid handlers above.
    For Each enumeration In m_SceneManager.Enumerations
      'AddHandler only the enumeration base for validation in the case of iteration
      AddHandler enumeration.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
      AddItemIntoView(enumeration, utwMenu.Nodes("Enumerations"), -1, False, False)
    Next

    ' Creates the fixed set of blank member rows. InitializeEnumerationView only fills rows that
    ' already exist, so this sets how many members can be shown.
    For index As Integer = 0 To MaximumEnumerationMembers - 1
      dgvEnumMembers.Rows.Add()
    Next

    ' Default registers get neither handlers nor tree nodes. A register whose section is neither
    ' standard nor shared still gets its handlers but no node.
    For Each reg In m_SceneManager.GetAllRegisters()
      If Not reg.IsDefaultRegister Then
        If TypeOf reg Is SmartVueEnumRegister Then
          AddHandler CType(reg, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged

          If CType(reg, SmartVueEnumRegister).IsIconRegister Then
            AddHandler CType(reg, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
            AddHandler CType(reg, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
          End If
        End If
        If reg.Section = SmartVueRegisterSection.StandardRegisters Then
          AddItemIntoView(reg, utwMenu.Nodes("Registers").Nodes("StandardRegisters"), -1, False, False)
        ElseIf reg.Section = SmartVueRegisterSection.SharedRegisters Then
          AddItemIntoView(reg, utwMenu.Nodes("Registers").Nodes("SharedRegisters"), -1, False, False)
        End If
      End If
    Next

    ' Each root scene is added with its whole subtree through AddSceneBranch.
    For Each scene As SmartVueScene In m_SceneManager.RootScenes
      AddSceneBranch(scene, utwMenu.Nodes("Scenes"), -1, False, False)
    Next

  End Sub

  ''' <summary>
  ''' The scene's node must exist before its children are added, because each child is placed under
  ''' the node that GetAssociatedTreeNode finds for the parent. Only the top scene uses the caller's
  ''' index, selection and begin-edit options; descendants are appended without selection.
  ''' </summary>
  Private Sub AddSceneBranch(ByVal scene As SmartVueScene, ByVal parentNode As UltraTreeNode, ByVal index As Integer, ByVal selectNode As Boolean, ByVal invokeBeginEdit As Boolean)
    AddHandler scene.TextSectionData.ValueChanged, AddressOf SmartVueTextSectionValueChanged
    AddHandler scene.SceneValue.ValueChanged, AddressOf SmartVueSceneValueChanged
    AddHandler scene.Precision.ValueChanged, AddressOf SmartVueScenePrecisionValueChanged
    AddItemIntoView(scene, parentNode, index, selectNode, invokeBeginEdit)
    For Each scn In scene.ChildrenScenes
      AddSceneBranch(scn, GetAssociatedTreeNode(parentNode, scene), -1, False, False)
    Next
  End Sub

  ''' <summary>
  ''' The register section nodes carry their section enum as Tag, and the shared options node
  ''' carries the resource configuration. The compilation errors node starts hidden.
  ''' </summary>
  Private Sub InitializeTreeViewNodes()
    utwMenu.Nodes("Registers").Nodes("StandardRegisters").Tag = SmartVueRegisterSection.StandardRegisters
    utwMenu.Nodes("Registers").Nodes("SharedRegisters").Tag = SmartVueRegisterSection.SharedRegisters

    utwMenu.Nodes("SharedOptions").Tag = Resource.Config
    utwMenu.Nodes("CompilationErrors").Visible = False

    valueRegisterLonworksObject.Resource = Resource
    delayRegisterLonworksObject.Resource = Resource
    enumRegisterLonworksObject.Resource = Resource
    validityRegisterLonworksObject.Resource = Resource
  End Sub

  ''' <summary>
  ''' Recursive mirror of the three AddHandler calls in AddSceneBranch; any handler added there must
  ''' also be removed here.
  ''' </summary>
  Private Sub RemoveSceneHandlers(ByVal scene As SmartVueScene)
    RemoveHandler scene.TextSectionData.ValueChanged, AddressOf SmartVueTextSectionValueChanged
    RemoveHandler scene.SceneValue.ValueChanged, AddressOf SmartVueSceneValueChanged
    RemoveHandler scene.Precision.ValueChanged, AddressOf SmartVueScenePrecisionValueChanged

    For Each scn In scene.ChildrenScenes
      RemoveSceneHandlers(scn)
    Next
  End Sub

  ''' <summary>
  ''' A scene without a parent is the root, which has no editor, so no main tab is shown.
  ''' </summary>
  Private Sub InitializeSceneView(ByVal scene As SmartVueScene)
    If scene.ParentScene Is Nothing Then
      utabMain.SelectedTab = Nothing
      Exit Sub
    End If

    utabFunction.SelectedTab = Nothing
    ' Menu-type and up-one-level scenes use the submenu tab and skip all function-specific
    ' controls.
    If scene.SceneType = SmartVueSceneType.SubMenu OrElse scene.SceneType = SmartVueSceneType.Menu_P OrElse scene.SceneType = SmartVueSceneType.UpOneLevel Then
      utabMain.SelectedTab = utabpSubMenu.Tab
      LoadConditions(epeMenuSceneCondition)
      ' SubMenu and Menu_P get the "Menu Scene" title; the only other type that reaches this line,
      ' UpOneLevel, gets the other title.
      ogbSceneMenu.Text = IIf(scene.SceneType = SmartVueSceneType.SubMenu OrElse scene.SceneType = SmartVueSceneType.Menu_P, "Menu Scene", "Up One Level Scene")
      ogbSceneMenu.ObjectToBind = scene
      Exit Sub
    End If

    ' utabFunction.SelectedTab was cleared above and must be set again during
    ' InitializeSceneControls, because the binding below reads its TabPage.
    utabMain.SelectedTab = utabpScene.Tab
    InitializeSceneControls(scene)
    SmartVueIconSelection.LoadIconGroups(scene)
    ' The icon selection group is hidden for ChangeRegister scenes and visible for every other
    ' function.
    ogbIconsSelection.SetProgrammerVisible(scene.SceneFunction.Value <> SmartVueSceneFunction.ChangeRegister, True)
    ObjectBindingHelper.DistributeObjectToChildren(utabFunction.SelectedTab.TabPage, scene)
    ogbIconsSelection.ObjectToBind = scene
  End Sub

  ''' <summary>
  ''' Layout is suspended while the function-specific controls change, so the panel lays out once at
  ''' the end.
  ''' </summary>
  Private Sub InitializeSceneControls(ByVal scene As SmartVueScene)
    LayoutLogic.SuspendLayout(SplitContainer2.Panel2)
    Select Case scene.SceneFunction.Value
      Case SmartVueSceneFunction.NormalDisplay
        InitializeControlsInNormalDisplay(scene)
      Case SmartVueSceneFunction.EditWithUpAndDown, SmartVueSceneFunction.DisplayEditWithUpAndDown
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
      ' Any function not listed above, including ones added later, falls through to the group
      ' enumeration layout.
      Case Else
        InitializeControlsInGroupEnumerationDisplay()
    End Select
    ' Calls the change handler directly with the current text section value, so the text controls
    ' match the scene without waiting for a model change.
    SmartVueTextSectionValueChanged(scene.TextSectionData.Value)
    LayoutLogic.ResumeLayout(SplitContainer2.Panel2)
  End Sub

  ''' <summary>
  ''' Register types not listed here leave the register controls unchanged.
  ''' </summary>
  Private Sub InitializeRegisterView(ByVal register As SmartVueRegister)
    Select Case register.Type.Value
      Case SmartVueRegisterType.Delay
        InitializeDelayRegisterControls(CType(register, SmartVueDelayRegister))
      Case SmartVueRegisterType.Enumeration
        InitializeEnumerationRegisterControls(CType(register, SmartVueEnumRegister))
      Case SmartVueRegisterType.EnumValidityBitField
        InitializeValidityBitFieldRegisterControls(CType(register, SmartVueValidityBitRegister))
      Case SmartVueRegisterType.Value
        InitializeValueRegisterControls(CType(register, SmartVueValueRegister))
    End Select
  End Sub

  ''' <summary>
  ''' currentValue increases on every row, including blank ones, so row i is always numbered
  ''' StartBase plus i. With StartBase 5 and three members, rows 0 to 2 show 5, 6 and 7, and all
  ''' later rows are cleared.
  ''' </summary>
  Private Sub InitializeEnumerationView(ByVal [enum] As SmartVueEnumeration)
    LayoutLogic.SuspendLayout(dgvEnumMembers)


    'fill values and member names field of datagridview
    Dim currentValue = [enum].StartBase.Value
    For index As Integer = 0 To dgvEnumMembers.Rows.Count - 1
      If index < [enum].Members.Count Then
        dgvEnumMembers.Rows(index).Cells("MemberValue").Value = currentValue
        dgvEnumMembers.Rows(index).Cells("MemberName").Value = [enum].Members(index)
      Else
        dgvEnumMembers.Rows(index).Cells("MemberValue").Value = String.Empty
        dgvEnumMembers.Rows(index).Cells("MemberName").Value = String.Empty
      End If
      currentValue += 1
    Next

    utabMain.SelectedTab = utabEnumerations.Tab
    ogbEnumeration.ObjectToBind = [enum]

    LayoutLogic.ResumeLayout(dgvEnumMembers)
  End Sub

  ''' <summary>
  ''' Switches to the conditions tab and binds the group box, which then edits the condition
  ''' directly.
  ''' </summary>
  Private Sub InitializeConditionView(ByVal condition As SmartVueCondition)
    utabMain.SelectedTab = utabConditions.Tab
    ogbConditions.ObjectToBind = condition
  End Sub

#End Region

End Class
End Namespace
