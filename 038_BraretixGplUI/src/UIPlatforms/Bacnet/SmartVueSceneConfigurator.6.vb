' Keeps the SmartVue scene editor's controls in step with the model object held in the Tag of the
' node selected in the utwMenu tree. Property-changed handlers on scenes, registers and
' enumerations reset scene filters, derive the scene function from icon registers, rebuild the
' increment and enum-default choice lists and enable or disable write-priority editors. Grid
' handlers edit enumeration members in place, and double-clicks in the summary grids jump to the
' matching tree node. On load, InitializeConfigurator fills the model list, builds and selects the
' tree, records register names and compiles entities. On dispose, the model handlers are detached
' and the manager references are dropped.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Logging
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Bacnet

    Partial Public Class SmartVueSceneConfigurator
        Inherits Braretix.Win.Controls.ScalableUserControl

#Region " Events Handling "
        ''' <summary>
        ''' Reacts to a change on a scene property. Extended-display scenes are ignored. When an
        ''' enumeration register is chosen, the scene's filter settings are reset, and an icon
        ''' register also fixes the scene function. For example, a register whose IconType is
        ''' SmartVueFanSpeedIcon sets SelectFanSpeedIconGroup. Icon types not listed in the Select
        ''' Case leave SceneFunction unchanged.
        ''' </summary>
        Private Sub SmartVueSceneValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            ' Assumes a node is selected and that its Tag is a SmartVueScene; the cast fails for
            ' any other Tag.
            Dim selectedScene As SmartVueScene = utwMenu.SelectedNodes(0).Tag

            If selectedScene.SceneFunction.Value <> SmartVueSceneFunction.ExtendedDisplay Then

                If TypeOf e.NewValue Is SmartVueEnumRegister Then

                    ' While controls are being filled from an existing scene, the saved filter
                    ' must survive. Only a choice made by the user resets it.
                    If Not m_InitializingControls Then
                        ' New register is selected, we remove filter registers and set filter to no filters 
                        selectedScene.TextFilter.Value = "No Filters"
                        selectedScene.EnableEnumerationFilter.Value = False
                        selectedScene.IsStaticEnumerationFilter.Value = True
                        ' The filter register is replaced by a holder of 0, and the enumeration
                        ' selection below is reset, so no earlier filter choice is carried over to
                        ' the new register.
                        selectedScene.FilterRegister.Value = New SmartVueValueHolder(0)
                        selectedScene.EnumerationFilterSelection.Value.Reset()

                    End If

                    'Managing icon style
                    If TypeOf e.NewValue Is SmartVueEnumRegister AndAlso CType(e.NewValue, SmartVueEnumRegister).IsIconRegister Then

                        ' Matches the exact runtime type of the icon. A type derived from one of
                        ' these classes would fall through every Case.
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

            End If


        End Sub

        ''' <summary>
        ''' Triggered when the smartvue scene precision attributes value has changed
        ''' </summary>
        Private Sub SmartVueScenePrecisionValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            ' Reads the scene from the first selected node, just as SmartVueSceneValueChanged
            ' does.
            Dim selectedScene As SmartVueScene = utwMenu.SelectedNodes(0).Tag

            ' The increment editor is shown only when all three hold: the scene is being edited,
            ' its value is not the default static-enumeration register, and the new precision
            ' value differs from BooleanIcon.
            epeIncrement.Visible = (SmartVueSceneManager.IsEditingScene(selectedScene) AndAlso (selectedScene.SceneValue.Value IsNot m_SceneManager.DefaultRegisters(SmartVueRegisterType.StaticEnumeration)) AndAlso (e.NewValue <> SmartVueStaticBooleanIcon.BooleanIcon))

            ' Labels are rebuilt only when the editor is visible, because they depend on the
            ' precision of the selected scene.
            If epeIncrement.Visible Then
                UpdateIncrementValueLabels()
            End If

        End Sub

        ''' <summary>
        ''' Updates the increment value labels according to the scenes precision
        ''' </summary>
        Private Sub UpdateIncrementValueLabels()
            ' Each increment label is the step divided by ten to the power of the scene precision.
            ' For example, precision 2 and step 5 give 1/100*5 = 0.05. CStr formats the result
            ' with the current culture.
            Dim selectedScene As SmartVueScene = utwMenu.SelectedNodes(0).Tag
            epeIncrement.CustomEnumItems.Clear()

            For Each kvp As KeyValuePair(Of Integer, Double) In _IncrementSteps
                Dim Label = CStr(((1 / (10 ^ selectedScene.Precision.Value)) * kvp.Value))
                ' The dictionary key becomes the stored enum value, and the scaled number is both
                ' its display text and its tooltip text.
                epeIncrement.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(kvp.Key, Label, Label))
            Next

            ' Refreshing after the item list is replaced lets the editor show the label for its
            ' current value.
            epeIncrement.RefreshValue()
        End Sub

        Private Sub SmartVueEnumRegisterValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            ' TryCast yields Nothing when the property value is not a SmartVueEnumeration.
            ' LoadEnumRegisterDefaultValues then just clears the list.
            LoadEnumRegisterDefaultValues(TryCast(e.Property.Value, SmartVueEnumeration))
        End Sub


        ''' <summary>
        ''' Fills the default-value choices with one item per enumeration member, keyed by its
        ''' index. For example, members {"OFF","ON"} give item 0 "OFF" and item 1 "ON".
        ''' </summary>
        Private Sub LoadEnumRegisterDefaultValues(enumeration As SmartVueEnumeration)
            epeEnumRegisterDefault.CustomEnumItems.Clear()

            ' With no enumeration, the list stays empty and the editor is not refreshed.
            If enumeration IsNot Nothing Then
                For i = 0 To enumeration.Members.Count - 1
                    epeEnumRegisterDefault.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(i, enumeration.Members(i), enumeration.Members(i)))
                Next

                epeEnumRegisterDefault.RefreshValue()
            End If

        End Sub

        ''' <summary>
        ''' Enables the write priorities according to the value of the register bacnet object
        ''' </summary>
        Private Sub SmartVueRegisterBacnetObjectValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            Dim ShowWritePriorities As Boolean

            ' Every object identifier except exactly &HFFFFFFFFUI enables the four write-priority
            ' editors below. That one value disables them all.
            If e.NewValue <> &HFFFFFFFFUI Then
                ShowWritePriorities = True
            Else
                ShowWritePriorities = False
            End If

            npeValueRegisterWritePriority.Enabled = ShowWritePriorities
            npeEnumRegisterWritePriority.Enabled = ShowWritePriorities
            npeDelayRegisterWritePriority.Enabled = ShowWritePriorities
            npeValidityRegisterWritePriority.Enabled = ShowWritePriorities
        End Sub

        ''' <summary>
        ''' Updates the enumerations view
        ''' </summary>
        Private Sub SmartVueEnumerationBaseValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            ' Without a selected node nothing is rebuilt. A selected node is assumed to hold a
            ' SmartVueEnumeration.
            If utwMenu.SelectedNodes.Count > 0 Then
                InitializeEnumerationView(CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration))
            End If
        End Sub

        Private Sub SmartVueIconRegisterChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            ' The owner of the changed property is the icon register whose StartBaseIcon or Offset
            ' changed; Disposed removes this same handler from both.
            RefreshIconsEnumeration(CType(e.Property.Owner, SmartVueEnumRegister))
        End Sub

        Private Sub SmartVueIconRegisterOffsetValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        End Sub

        ''' <summary>
        ''' Unlike the object-identifier handler, this one switches only the value register's write
        ''' priority. It turns on for any binding value above zero and off for zero or below.
        ''' </summary>
        Private Sub SmartVueRegisterBindingValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            Dim IsBacnetPathDefined As Boolean

            If e.NewValue > 0 Then
                IsBacnetPathDefined = True
            Else
                IsBacnetPathDefined = False
            End If

            npeValueRegisterWritePriority.Enabled = IsBacnetPathDefined

        End Sub

        Private Sub dgvEnumMembers_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvEnumMembers.CellBeginEdit
            ' A member with no value yet gets the enumeration's StartBase plus its row index. For
            ' example, StartBase 1 on row 3 shows 4, which keeps values contiguous with the row
            ' order.
            If String.IsNullOrEmpty(CStr(dgvEnumMembers.Rows(e.RowIndex).Cells("MemberValue").Value)) Then
                dgvEnumMembers.Rows(e.RowIndex).Cells("MemberValue").Value = CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).StartBase.Value + e.RowIndex
            End If
        End Sub

        ''' <summary>
        ''' Stores the edited name in upper case. It overwrites the member at the current row, or
        ''' appends a new one when the row lies past the existing members. An empty name changes
        ''' nothing, so clearing a cell never removes a member.
        ''' </summary>
        Private Sub dgvEnumMembers_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEnumMembers.CellEndEdit
            Dim inputValue As String

            inputValue = CStr(dgvEnumMembers.Rows(e.RowIndex).Cells("MemberName").Value)

            If Not String.IsNullOrEmpty(inputValue) Then
                If dgvEnumMembers.CurrentCell.RowIndex < CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members.Count Then
                    CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members(dgvEnumMembers.CurrentCell.RowIndex) = inputValue.ToUpper
                Else
                    CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members.Add(inputValue.ToUpper())
                End If

                ' The view is rebuilt from the model so that values and the trailing entry row
                ' match the updated member list.
                InitializeEnumerationView(CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration))
            End If

        End Sub

        ''' <summary>
        ''' Delete outside edit mode removes the member on the current row, rebuilds the grid and
        ''' puts the cursor back at the same row and column. Rows at or beyond the member count are
        ''' not members, so they are ignored.
        ''' </summary>
        Private Sub dgvEnumMembers_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles dgvEnumMembers.KeyDown
            Dim RowIndex As Integer = dgvEnumMembers.CurrentCell.RowIndex
            Dim ColIndex As Integer = dgvEnumMembers.CurrentCell.ColumnIndex
            Dim members As List(Of String) = CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration).Members

            If Not dgvEnumMembers.IsCurrentCellInEditMode Then
                If e.KeyCode = Keys.Delete Then
                    If RowIndex < members.Count Then
                        members.RemoveAt(RowIndex)
                        InitializeEnumerationView(CType(utwMenu.SelectedNodes(0).Tag, SmartVueEnumeration))
                        dgvEnumMembers.CurrentCell = dgvEnumMembers.Rows(RowIndex).Cells(ColIndex)
                    End If
                End If
            End If
        End Sub


#Region " ContextMenu Registers Tab "
        ''' <summary>
        ''' m_SelectAddedTreeNode is cleared while the modal dialog edits the scene and set back to
        ''' True afterwards, whatever its earlier value was. The Using block disposes the dialog
        ''' once it closes.
        ''' </summary>
        Private Sub btnConfigLimits_Click(sender As System.Object, e As System.EventArgs) Handles btnConfigLimits.Click
            m_SelectAddedTreeNode = False

            Using configDialog As SmartVueLimitsConfiguration = New SmartVueLimitsConfiguration
                configDialog.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
                configDialog.ShowDialog()
            End Using

            m_SelectAddedTreeNode = True
        End Sub

        ''' <summary>
        ''' Same pattern as btnConfigLimits_Click, but it opens the enumeration filter dialog for
        ''' the selected scene.
        ''' </summary>
        Private Sub btnStringFilter_Click(sender As System.Object, e As System.EventArgs) Handles btnStringFilter.Click
            m_SelectAddedTreeNode = False

            Using configDialog As SmartVueEnumerationFilterConfiguration = New SmartVueEnumerationFilterConfiguration
                configDialog.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
                configDialog.ShowDialog()
            End Using

            m_SelectAddedTreeNode = True
        End Sub

        ''' <summary>
        ''' Opens the same enumeration filter dialog as btnStringFilter_Click, with the same flag
        ''' handling.
        ''' </summary>
        Private Sub btnStringValueFilter_Click(sender As System.Object, e As System.EventArgs) Handles btnStringValueFilter.Click
            m_SelectAddedTreeNode = False

            Using configDialog As SmartVueEnumerationFilterConfiguration = New SmartVueEnumerationFilterConfiguration
                configDialog.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
                configDialog.ShowDialog()
            End Using

            m_SelectAddedTreeNode = True

        End Sub

        ''' <summary>
        ''' Also opens the same enumeration filter dialog, with the flag cleared while it is shown.
        ''' </summary>
        Private Sub btnIconFilter_Click(sender As System.Object, e As System.EventArgs) Handles btnIconFilter.Click
            m_SelectAddedTreeNode = False

            Using configDialog As SmartVueEnumerationFilterConfiguration = New SmartVueEnumerationFilterConfiguration
                configDialog.Scene = CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene)
                configDialog.ShowDialog()
            End Using

            m_SelectAddedTreeNode = True

        End Sub
#End Region

        ''' <summary>
        ''' Double-clicking a compilation error jumps to the tree node of the entity stored in the
        ''' row Tag. Row index -1 is the header, and rows without a Tag are ignored. Here the search
        ''' starts from Nothing instead of a named tree section.
        ''' </summary>
        Private Sub dgvCompilationErrors_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvCompilationErrors.CellDoubleClick
            If e.RowIndex <> -1 Then

                If dgvCompilationErrors.Rows(e.RowIndex).Tag IsNot Nothing Then
                    Dim treeNode As Infragistics.Win.UltraWinTree.UltraTreeNode

                    treeNode = GetAssociatedTreeNode(Nothing, dgvCompilationErrors.Rows(e.RowIndex).Tag)
                    ' The node is selected, made active and scrolled into view. The three steps
                    ' together make it both highlighted and visible.
                    treeNode.Selected = True
                    utwMenu.ActiveNode = treeNode
                    treeNode.BringIntoView()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same jump as for compilation errors, but the search is limited to the "Registers"
        ''' section of the tree.
        ''' </summary>
        Private Sub dgvRegisters_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllRegisters.CellDoubleClick
            If e.RowIndex <> -1 Then

                If dgvAllRegisters.Rows(e.RowIndex).Tag IsNot Nothing Then
                    Dim treeNode As Infragistics.Win.UltraWinTree.UltraTreeNode

                    treeNode = GetAssociatedTreeNode(utwMenu.Nodes("Registers"), dgvAllRegisters.Rows(e.RowIndex).Tag)
                    treeNode.Selected = True
                    utwMenu.ActiveNode = treeNode
                    treeNode.BringIntoView()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same jump, searching under the "Conditions" section.
        ''' </summary>
        Private Sub dgvCondition_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllConditions.CellDoubleClick
            If e.RowIndex <> -1 Then

                If dgvAllConditions.Rows(e.RowIndex).Tag IsNot Nothing Then
                    Dim treeNode As Infragistics.Win.UltraWinTree.UltraTreeNode

                    treeNode = GetAssociatedTreeNode(utwMenu.Nodes("Conditions"), dgvAllConditions.Rows(e.RowIndex).Tag)
                    treeNode.Selected = True
                    utwMenu.ActiveNode = treeNode
                    treeNode.BringIntoView()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same jump, searching under the "Enumerations" section.
        ''' </summary>
        Private Sub dgvEnumeration_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllEnumerations.CellDoubleClick
            If e.RowIndex <> -1 Then

                If dgvAllEnumerations.Rows(e.RowIndex).Tag IsNot Nothing Then
                    Dim treeNode As Infragistics.Win.UltraWinTree.UltraTreeNode

                    treeNode = GetAssociatedTreeNode(utwMenu.Nodes("Enumerations"), dgvAllEnumerations.Rows(e.RowIndex).Tag)
                    treeNode.Selected = True
                    utwMenu.ActiveNode = treeNode
                    treeNode.BringIntoView()
                End If
            End If
        End Sub


        ''' <summary>
        ''' Same jump, searching under the "Scenes" section.
        ''' </summary>
        Private Sub dgvScene_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAllScenes.CellDoubleClick
            If e.RowIndex <> -1 Then

                If dgvAllScenes.Rows(e.RowIndex).Tag IsNot Nothing Then
                    Dim treeNode As Infragistics.Win.UltraWinTree.UltraTreeNode

                    treeNode = GetAssociatedTreeNode(utwMenu.Nodes("Scenes"), dgvAllScenes.Rows(e.RowIndex).Tag)
                    treeNode.Selected = True
                    utwMenu.ActiveNode = treeNode
                    treeNode.BringIntoView()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runtime setup is skipped in the designer. Splitter distances are rescaled first, then
        ''' the configurator is initialized, and then any customizable image list overrides the node
        ''' images.
        ''' </summary>
        Private Sub SmartVueSceneConfigurator_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            If Not DesignMode Then

                ' Split container min size do not get properly scaled
                SplitContainer2.SplitterDistance = ScalingHelper.ScaleX(SplitContainer2.SplitterDistance)
                ' The vertical splitter distance is scaled with ScaleY, while the horizontal one
                ' above uses ScaleX.
                Me.SplitContainer1.SplitterDistance = ScalingHelper.ScaleY(SplitContainer1.SplitterDistance)

                ' Runs before the image override, so the tree and its nodes already exist when
                ' imglstNodes is replaced.
                InitializeConfigurator()

                ' Drill fieldpoint images list
                If CustomizablePropertyManager.Exists(Me.GetType, "Images") Then
                    ' The image list is replaced only when a customizable "Images" value exists
                    ' for this control type.
                    CustomizablePropertyManager.InvokeMethod("Window", Me, "Override")
                    CustomizablePropertyManager.InvokeMethod("ImageList", imglstNodes, CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Images"))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Detaches the model event handlers when the control is disposed, then releases the scene
        ''' manager and the draw filter. Nothing is done in design mode.
        ''' </summary>
        Private Sub SmartVueSceneConfigurator_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed

            If Not DesignMode Then
                ' Only non-default registers are visited. The enumeration-value handler, the two
                ' icon handlers and the binding object-identifier handler are removed according to
                ' each register's kind.
                For Each Register As SmartVueRegister In m_SceneManager.GetAllRegisters()

                    If Not Register.IsDefaultRegister Then

                        If TypeOf Register Is SmartVueEnumRegister Then
                            RemoveHandler CType(Register, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged

                            If CType(Register, SmartVueEnumRegister).IsIconRegister Then
                                RemoveHandler CType(Register, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
                                RemoveHandler CType(Register, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
                            End If
                        End If

                        ' GetRegisterBindingInfo is evaluated again on the next line, so it must
                        ' return the same object both times for the removal to reach the right
                        ' event.
                        If GetRegisterBindingInfo(Register) IsNot Nothing Then
                            RemoveHandler GetRegisterBindingInfo(Register).NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
                        End If

                    End If
                Next

                ' Each enumeration loses its StartBase handler, which otherwise rebuilds the
                ' enumeration view.
                For Each enumeration As SmartVueEnumeration In m_SceneManager.Enumerations

                    RemoveHandler enumeration.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged

                Next

                ' Scene handlers are removed starting from each root scene through
                ' RemoveSceneHandlers.
                For Each rootScene As SmartVueScene In m_SceneManager.RootScenes
                    RemoveSceneHandlers(rootScene)
                Next

                ' Assumes the first three module objects are
                ' BacnetObjectAndAlarmParametersProperty instances, each with the unit handler
                ' named for it.
                RemoveHandler CType(Resource.ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty).ObjectUnit.ValueChanged, AddressOf OnSpaceTempObjectUnitChanged
                RemoveHandler CType(Resource.ModuleObjects.Elements(1), BacnetObjectAndAlarmParametersProperty).ObjectUnit.ValueChanged, AddressOf OnHumidityObjectUnitChanged
                RemoveHandler CType(Resource.ModuleObjects.Elements(2), BacnetObjectAndAlarmParametersProperty).ObjectUnit.ValueChanged, AddressOf OnCO2ObjectUnitChanged


                ' The manager and draw filter are cleared only after every handler that needs them
                ' has been removed.
                m_SceneManager = Nothing
                m_DrawFilter = Nothing
            End If

        End Sub
#End Region

#Region " Initialization "
        ''' <summary>
        ''' Configurator initialization
        ''' </summary>
        Private Sub InitializeConfigurator()
            ' Scene
            '---------------------
            ' Set flag to refresh icon registers on initialization
            m_SceneManager.IconRegistersUpdated = True

            ' Fill model type selection combobox
            LoadModelTypes()

            ' Tree and data grids
            '---------------------

            ' We load nodes
            InitializeTreeViewNodes()

            ' Tree objects are loaded before the collapse, expand and selection steps below,
            ' because those steps look up the root nodes by key.
            LoadTreeViewObjects()

            utwMenu.CollapseAll()
            utwMenu.Nodes("Scenes").Expanded = True
            utwMenu.Nodes("Registers").Expanded = True

            ' The draw filter is attached, then the "Scenes" root becomes the only selected and
            ' active node. Handlers that read SelectedNodes(0) then find a node.
            utwMenu.DrawFilter = m_DrawFilter
            utwMenu.SelectedNodes.Clear()
            utwMenu.Nodes("Scenes").Selected = True
            utwMenu.ActiveNode = utwMenu.Nodes("Scenes")

            ' On platforms without the "Alarms" requirement, the four alarm group boxes are
            ' hidden.
            If Not Resource.DevicePlatform.SupportsRequirement("Alarms") Then
                ogbSpaceTempAlarms.ProgrammerVisible = False
                ogbHumidityAlarms.ProgrammerVisible = False
                ogbCO2Alarms.ProgrammerVisible = False
                ogbOccupancyAlarms.ProgrammerVisible = False
            End If

            ' The name map is rebuilt from scratch, with each standard and shared register name
            ' mapped to itself, and the changed flag is cleared.
            m_RegisterNameChanges.Clear()
            m_RegisterNamesHasChanged = False

            For Each treeNode As UltraTreeNode In utwMenu.Nodes("Registers").Nodes("StandardRegisters").Nodes
                m_RegisterNameChanges.Add(treeNode.Text, treeNode.Text)
            Next

            For Each treeNode As UltraTreeNode In utwMenu.Nodes("Registers").Nodes("SharedRegisters").Nodes
                m_RegisterNameChanges.Add(treeNode.Text, treeNode.Text)
            Next

            ' We compile entities to catch any existing error ans to create datagridview rows (this allows displaying entities not yet compiled in datagridview)
            CompileEntities()

        End Sub

        ''' <summary>
        ''' Load the different model supported
        ''' </summary>
        Private Sub LoadModelTypes()

            ' Builds the SmartVue model list from OdmInfo entries, skipping empty ones and keeping
            ' this fixed order.
            Dim modelTypes As List(Of String) = New List(Of String)
            Dim modelTypeName As String
            Dim modelTypeValue As Integer

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVue) Then
                modelTypes.Add(OdmInfo.ECSmartVue)
            End If

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueC) Then
                modelTypes.Add(OdmInfo.ECSmartVueC)
            End If

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueH) Then
                modelTypes.Add(OdmInfo.ECSmartVueH)
            End If

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueCH) Then
                modelTypes.Add(OdmInfo.ECSmartVueCH)
            End If

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueM) Then
                modelTypes.Add(OdmInfo.ECSmartVueM)
            End If

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueCM) Then
                modelTypes.Add(OdmInfo.ECSmartVueCM)
            End If

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueHM) Then
                modelTypes.Add(OdmInfo.ECSmartVueHM)
            End If

            If Not String.IsNullOrEmpty(OdmInfo.ECSmartVueCHM) Then
                modelTypes.Add(OdmInfo.ECSmartVueCHM)
            End If


            ' Each entry is split on ";": the first part is the display name and the second is
            ' parsed with CInt as the stored value. For example, "Model;3" becomes item 3 labelled
            ' "Model". An entry without ";" or with a non-numeric value throws.
            epeSmartVueModelType.CustomEnumItems.Clear()

            For Each model As String In modelTypes
                modelTypeName = Split(model, ";")(0)
                modelTypeValue = CInt(Split(model, ";")(1))
                epeSmartVueModelType.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(modelTypeValue, modelTypeName, modelTypeName))
            Next

        End Sub

#End Region

    End Class

End Namespace
