' Fills the tree menu from the scene manager and switches the main tab to show whichever item is
' selected. As conditions, enumerations, registers and scenes are added to the tree, ValueChanged
' handlers are attached to their model values. Scenes are added recursively by AddSceneBranch, and
' RemoveSceneHandlers detaches the same three scene handlers over the same tree. The
' Initialize*View methods select a tab and set ObjectToBind on group boxes. The menu is expected
' to already hold keyed nodes named "Conditions", "Enumerations", "Registers" (with
' "StandardRegisters" and "SharedRegisters"), "Scenes", "SharedOptions" and "CompilationErrors".
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Win.Controls
Imports Infragistics.Win.UltraWinTabControl
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ValueEditors
Imports Braretix.Gpl.UI.Subsystem.GroupEvents
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Utilities
Imports Braretix.Shared.Collections

Namespace UIPlatforms.Bacnet
Partial Public Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region "Public methods"

    ''' <summary>
    ''' Builds every tree branch from m_SceneManager and sizes the enumeration member grid. Default
    ''' conditions and default registers are left out of the tree. Apart from scene handlers,
    ''' nothing here removes the handlers it attaches.
    ''' </summary>
    Private Sub LoadTreeViewObjects()

        ' With no scene manager loaded, the tree and the member grid are left unchanged.
        If m_SceneManager Is Nothing Then
            Return
        End If

        ' Conditions
        For Each condition As SmartVueCondition In m_SceneManager.Conditions
            If Not condition.IsDefaultCondition Then
                AddItemIntoView(condition, utwMenu.Nodes("Conditions"), -1, False, False)
            End If
        Next

        'Enumerations
        For Each enum1 As SmartVueEnumeration In m_SceneManager.Enumerations
            ' InitializeEnumerationView derives each member value from StartBase, so each
            ' enumeration's StartBase changes are routed to SmartVueEnumerationBaseValueChanged.
            AddHandler enum1.StartBase.ValueChanged, AddressOf SmartVueEnumerationBaseValueChanged
            AddItemIntoView(enum1, utwMenu.Nodes("Enumerations"), -1, False, False)
        Next

        ' Appends 15 rows (0 to 14 inclusive). InitializeEnumerationView only fills rows that
        ' already exist, so an enumeration with 20 members shows only its first 15.
        For i As Integer = 0 To 14 Step 1
            dgvEnumMembers.Rows.Add()
        Next

        For Each register As SmartVueRegister In m_SceneManager.GetAllRegisters()
            If Not register.IsDefaultRegister Then
                If TypeOf register Is SmartVueEnumRegister Then
                    ' The cast is safe because of the TypeOf check above. Icon registers also send
                    ' StartBaseIcon and Offset changes to a shared icon handler.
                    AddHandler CType(register, SmartVueEnumRegister).EnumerationValue.ValueChanged, AddressOf SmartVueEnumRegisterValueChanged

                    If CType(register, SmartVueEnumRegister).IsIconRegister Then
                        AddHandler CType(register, SmartVueEnumRegister).StartBaseIcon.ValueChanged, AddressOf SmartVueIconRegisterChanged
                        AddHandler CType(register, SmartVueEnumRegister).Offset.ValueChanged, AddressOf SmartVueIconRegisterChanged
                    End If
                End If

                ' When no binding info is found, no BACnet object handler is attached for that
                ' register.
                Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(register)
                If bindingInfo IsNot Nothing Then
                    AddHandler bindingInfo.NumericObjectIdentifier.ValueChanged, AddressOf SmartVueRegisterBacnetObjectValueChanged
                End If

                ' Only the two listed sections get a node. A register in any other section still
                ' has its handlers attached but does not appear in the tree.
                If register.Section = SmartVueRegisterSection.StandardRegisters Then
                    AddItemIntoView(register, utwMenu.Nodes("Registers").Nodes("StandardRegisters"), -1, False, False)
                ElseIf register.Section = SmartVueRegisterSection.SharedRegisters Then
                    AddItemIntoView(register, utwMenu.Nodes("Registers").Nodes("SharedRegisters"), -1, False, False)
                End If
            End If
        Next

        'Scenes
        For Each rootscene As SmartVueScene In m_SceneManager.RootScenes
            ' Each root scene brings its whole child subtree into the tree through AddSceneBranch.
            AddSceneBranch(rootscene, utwMenu.Nodes("Scenes"), -1, False, False)
        Next

    End Sub

    ' Index that makes AddItemIntoView append the node after its siblings.
    Private Const LastItemIndex As Integer = -1

    ''' <summary>
    ''' Attaches the three scene handlers, adds the scene's node, then recurses into its children.
    ''' Only the top call uses the caller's index, selection and edit flags; children are always
    ''' appended without being selected or edited. Any handler added here must also be removed in
    ''' RemoveSceneHandlers.
    ''' </summary>
    Private Sub AddSceneBranch(currentScene As SmartVueScene, parentNode As UltraTreeNode, Optional index As Integer = LastItemIndex, Optional selectNode As Boolean = False, Optional invokeBeginEdit As Boolean = False)
        AddHandler currentScene.TextSectionData.ValueChanged, AddressOf SmartVueTextSectionValueChanged
        AddHandler currentScene.SceneValue.ValueChanged, AddressOf SmartVueSceneValueChanged
        AddHandler currentScene.Precision.ValueChanged, AddressOf SmartVueScenePrecisionValueChanged

        AddItemIntoView(currentScene, parentNode, index, selectNode, invokeBeginEdit)

        For Each childScene As SmartVueScene In currentScene.ChildrenScenes
            ' The parent for the children is the node AddItemIntoView just created for
            ' currentScene, so it must be looked up after that call.
            AddSceneBranch(childScene, GetAssociatedTreeNode(parentNode, currentScene), -1, False, False)
        Next
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Tags the two register section nodes with their section value and tags the shared options
    ''' node with the shared config. The handlers assume fixed positions in ModuleObjects: element 0
    ''' is space temperature, 1 is humidity and 2 is CO2. Each of those elements must be a
    ''' BacnetObjectParametersProperty, or the cast fails.
    ''' </summary>
    Private Sub InitializeTreeViewNodes()
        utwMenu.Nodes("Registers").Nodes("StandardRegisters").Tag = SmartVueRegisterSection.StandardRegisters
        utwMenu.Nodes("Registers").Nodes("SharedRegisters").Tag = SmartVueRegisterSection.SharedRegisters

        utwMenu.Nodes("SharedOptions").Tag = Resource.Config
        utwMenu.Nodes("CompilationErrors").Visible = False

        AddHandler CType(Resource.ModuleObjects.Elements(0), BacnetObjectParametersProperty).ObjectUnit.ValueChanged, AddressOf OnSpaceTempObjectUnitChanged
        AddHandler CType(Resource.ModuleObjects.Elements(1), BacnetObjectParametersProperty).ObjectUnit.ValueChanged, AddressOf OnHumidityObjectUnitChanged
        AddHandler CType(Resource.ModuleObjects.Elements(2), BacnetObjectParametersProperty).ObjectUnit.ValueChanged, AddressOf OnCO2ObjectUnitChanged
    End Sub

    ''' <summary>
    ''' Mirrors AddSceneBranch by detaching the same three handlers from the scene and, recursively,
    ''' from every descendant. Removing a handler that is not attached has no effect in VB.
    ''' </summary>
    Private Sub RemoveSceneHandlers(currentScene As SmartVueScene)
        RemoveHandler currentScene.TextSectionData.ValueChanged, AddressOf SmartVueTextSectionValueChanged
        RemoveHandler currentScene.SceneValue.ValueChanged, AddressOf SmartVueSceneValueChanged
        RemoveHandler currentScene.Precision.ValueChanged, AddressOf SmartVueScenePrecisionValueChanged

        For Each childScene As SmartVueScene In currentScene.ChildrenScenes
            RemoveSceneHandlers(childScene)
        Next
    End Sub

#End Region

#Region "Events Handler"

    ''' <summary>
    ''' Creates an inactive time-sync resource of type BacnetManualTimeSyncResource and edits it in
    ''' a modal dialog. The Using block disposes the dialog after it closes.
    ''' </summary>
    Private Sub lblConfigureTimeSyncRecipient_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblConfigureTimeSyncRecipient.LinkClicked
        Using configuration As New ManualTimeSyncConfiguration
            configuration.Application = Application
            configuration.Resource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetManualTimeSyncResource), 0), AdvancedConfigurableResource)
            configuration.ShowDialog()
        End Using

    End Sub

#End Region

#Region "Modifier les informations relatives aux registres"

    ''' <summary>
    ''' Root scenes (no parent) leave the view unchanged. Enumeration, EnumerationBacnet and UpLevel
    ''' scenes show the submenu tab. Every other scene shows the scene tab with function-specific
    ''' controls.
    ''' </summary>
    Private Sub InitializeSceneView(currentScene As SmartVueScene)
        If currentScene.ParentScene IsNot Nothing Then

            ' The tab is cleared so that the one read later comes only from the function
            ' initializer chosen in InitializeSceneControls.
            utabFunction.SelectedTab = Nothing

            If currentScene.SceneType = SmartVueSceneType.Enumeration OrElse
                currentScene.SceneType = SmartVueSceneType.EnumerationBacnet OrElse
                currentScene.SceneType = SmartVueSceneType.UpLevel Then

                utabMain.SelectedTab = utabpSubMenu.Tab
                LoadConditions(epeMenuSceneCondition)
                ' Both enumeration types get the "Menu Scene" caption; UpLevel gets "Up One Level
                ' Scene".
                ogbSceneMenu.Text = CType(IIf(currentScene.SceneType = SmartVueSceneType.Enumeration OrElse
                                              currentScene.SceneType = SmartVueSceneType.EnumerationBacnet, "Menu Scene", "Up One Level Scene"), String)

                ogbSceneMenu.ObjectToBind = currentScene
            Else
                utabMain.SelectedTab = utabpScene.Tab

                InitializeSceneControls(currentScene)

                SmartVueIconSelection.LoadIconGroups(currentScene)
                ' The icon selection group is hidden only for ChangeRegister scenes.
                ogbIconsSelection.SetProgrammerVisible(Not currentScene.SceneFunction.Value = SmartVueSceneFunction.ChangeRegister, True)

                ' Relies on InitializeSceneControls having set utabFunction.SelectedTab. The scene
                ' is pushed to every bound control on that tab's page.
                ObjectBindingHelper.DistributeObjectToChildren(utabFunction.SelectedTab.TabPage, currentScene)

                ogbIconsSelection.ObjectToBind = currentScene
            End If

        End If
    End Sub

    ''' <summary>
    ''' Chooses the function tab and editor setup from SceneFunction while layout of the right panel
    ''' is suspended. Three edit functions share one initializer, and any function not listed falls
    ''' through to the group enumeration display.
    ''' </summary>
    Private Sub InitializeSceneControls(currentScene As SmartVueScene)
        LayoutLogic.SuspendLayout(SplitContainer2.Panel2)

        Select Case currentScene.SceneFunction.Value
            Case SmartVueSceneFunction.NormalDisplay
                InitializeControlsInNormalDisplay(currentScene)
            Case SmartVueSceneFunction.EditWithUpAndDown, SmartVueSceneFunction.DisplayEditWithUpAndDown, SmartVueSceneFunction.UseRotarySelector
                InitializeControlsInEditDisplay(currentScene)
            Case SmartVueSceneFunction.EditInternalConfiguration
                InitializeControlsInEditInternalConfiguration(currentScene)
            Case SmartVueSceneFunction.PasswordValidation
                InitializeControlsInPasswordDisplay()
            Case SmartVueSceneFunction.ChangeRegister
                InitializeControlsInChangeRegisterDisplay()
            Case SmartVueSceneFunction.ShowHardwareInfo
                InitializeControlsInHardwareInfoDisplay()
            Case SmartVueSceneFunction.SelectStringEnumeration
                InitializeControlsInStringEnumerationDisplay()
            Case SmartVueSceneFunction.SelectValueEnumeration
                InitializeControlsInValueEnumerationDisplay(currentScene)
            Case SmartVueSceneFunction.EditDateTime
                InitializeControlsInEditDateTimeDisplay(currentScene)
            Case Else
                InitializeControlsInGroupEnumerationDisplay()
        End Select
        ' Calls the text section handler directly with the current value so that dependent
        ' controls match the scene without waiting for a change event.
        SmartVueTextSectionValueChanged(currentScene.TextSectionData.Value)

        LayoutLogic.ResumeLayout(SplitContainer2.Panel2)
    End Sub

    ''' <summary>
    ''' Only four register types change the view; any other type leaves it as it is. Each cast
    ''' assumes the register's class matches its Type value.
    ''' </summary>
    Private Sub InitializeRegisterView(register As SmartVueRegister)

        Select Case register.Type.Value

            Case SmartVueRegisterType.EnumerationList
                InitializeEnumerationRegisterControls(CType(register, SmartVueEnumRegister))

            Case SmartVueRegisterType.Delay
                InitializeDelayRegisterControls(CType(register, SmartVueDelayRegister))

            Case SmartVueRegisterType.LimitCosseur
                InitializeValidityBitFieldRegisterControls(CType(register, SmartVueValidityBitRegister))

            Case SmartVueRegisterType.AnalogInput
                InitializeValueRegisterControls(CType(register, SmartVueValueRegister))

        End Select
    End Sub

    ''' <summary>
    ''' Writes consecutive values starting at StartBase beside each member name. For example,
    ''' StartBase 10 with members A, B, C gives rows 0 to 2 the values 10, 11, 12, and rows 3 to 14
    ''' get empty strings in both cells.
    ''' </summary>
    Private Sub InitializeEnumerationView(enum1 As SmartVueEnumeration)
        LayoutLogic.SuspendLayout(dgvEnumMembers)
        Dim start As Integer = enum1.StartBase.Value
        For i As Integer = 0 To dgvEnumMembers.Rows.Count - 1
            If (i < enum1.Members.Count) Then
                dgvEnumMembers.Rows(i).Cells("MemberValue").Value = start
                dgvEnumMembers.Rows(i).Cells("MemberName").Value = enum1.Members(i)
            Else
                dgvEnumMembers.Rows(i).Cells("MemberValue").Value = String.Empty
                dgvEnumMembers.Rows(i).Cells("MemberName").Value = String.Empty
            End If
            start += 1
        Next i

        utabMain.SelectedTab = utabEnumerations.Tab
        ogbEnumeration.ObjectToBind = enum1
        LayoutLogic.ResumeLayout(dgvEnumMembers)
    End Sub

    Private Sub InitializeConditionView(condition As SmartVueCondition)
        utabMain.SelectedTab = utabConditions.Tab
        ogbConditions.ObjectToBind = condition
    End Sub

    ''' <summary>
    ''' The template argument is not read; selecting a template only shows the compilation errors
    ''' tab.
    ''' </summary>
    Private Sub InitializeTemplateView(template As SmartVueTemplate)
        utabMain.SelectedTab = utabCompilationErrors.Tab
    End Sub

    ''' <summary>
    ''' Binds the selected module section's editors to moduleResource only when neither of its two
    ''' group boxes is already bound to it. Selecting the same node again then just switches tabs.
    ''' Each alarm enable editor reads the ModuleAlarmsEnable element whose index matches that
    ''' module object's index. A key not listed here changes neither the bindings nor the tab.
    ''' </summary>
    Private Sub InitializeModuleOptionsView(moduleResource As BacnetSmartVueModuleResource, nodeKey As String)
        Select Case nodeKey
            Case "SpaceTempProps"
                If ogbSpaceTempProps.ObjectToBind IsNot moduleResource AndAlso ogbSpaceTempAlarms.ObjectToBind IsNot moduleResource Then
                    SpaceTempAnalogValueAlarmConfigurator.bpeEnableAlarms.ObjectQuery = "ModuleAlarmsEnable/Elements(0)"
                    SpaceTempAnalogValueAlarmConfigurator.bpeEnableAlarms.InheritObject = False
                    SpaceTempAnalogValueAlarmConfigurator.bpeEnableAlarms.ObjectToBind = moduleResource
                    ogbSpaceTempProps.ObjectToBind = moduleResource
                    ogbSpaceTempAlarms.ObjectToBind = moduleResource
                    ' Runs the unit handler once so that unit-dependent controls match the newly
                    ' bound resource.
                    OnSpaceTempObjectUnitChanged()
                End If
                utabMain.SelectedTab = uTabSpaceTempProps.Tab
            Case "HumidityProps"
                If ogbHumidityProps.ObjectToBind IsNot moduleResource AndAlso ogbHumidityAlarms.ObjectToBind IsNot moduleResource Then
                    HumidityAnalogValueAlarmConfigurator.bpeEnableAlarms.ObjectQuery = "ModuleAlarmsEnable/Elements(1)"
                    HumidityAnalogValueAlarmConfigurator.bpeEnableAlarms.InheritObject = False
                    HumidityAnalogValueAlarmConfigurator.bpeEnableAlarms.ObjectToBind = moduleResource
                    ogbHumidityProps.ObjectToBind = moduleResource
                    ogbHumidityAlarms.ObjectToBind = moduleResource
                    OnHumidityObjectUnitChanged()
                End If
                utabMain.SelectedTab = uTabHumidityProps.Tab
            Case "CO2Props"
                If ogbCO2Props.ObjectToBind IsNot moduleResource AndAlso ogbCO2Alarms.ObjectToBind IsNot moduleResource Then
                    CO2AnalogValueAlarmConfigurator.bpeEnableAlarms.ObjectQuery = "ModuleAlarmsEnable/Elements(2)"
                    CO2AnalogValueAlarmConfigurator.bpeEnableAlarms.InheritObject = False
                    CO2AnalogValueAlarmConfigurator.bpeEnableAlarms.ObjectToBind = moduleResource
                    ogbCO2Props.ObjectToBind = moduleResource
                    ogbCO2Alarms.ObjectToBind = moduleResource
                    OnCO2ObjectUnitChanged()
                End If
                utabMain.SelectedTab = uTabCO2Props.Tab
            Case "OccupancyProps"
                If ogbOccupancyProps.ObjectToBind IsNot moduleResource AndAlso ogbOccupancyAlarms.ObjectToBind IsNot moduleResource Then
                    OccupancyBinaryValueAlarmConfigurator.bpeEnableAlarms.ObjectQuery = "ModuleAlarmsEnable/Elements(3)"
                    OccupancyBinaryValueAlarmConfigurator.bpeEnableAlarms.InheritObject = False
                    OccupancyBinaryValueAlarmConfigurator.bpeEnableAlarms.ObjectToBind = moduleResource
                    ogbOccupancyProps.ObjectToBind = moduleResource
                    ' Occupancy has no unit handler to run, unlike the three analog sections.
                    ogbOccupancyAlarms.ObjectToBind = moduleResource
                End If
                utabMain.SelectedTab = uTabOccupancyProps.Tab
        End Select
    End Sub

    Private Sub InitializeSharedOptionsView(sharedResource As SmartVueResource)
        utabMain.SelectedTab = utabGeneralOptions.Tab
        ogbGeneralOptions.ObjectToBind = sharedResource
    End Sub

    ''' <summary>
    ''' Blocks adding a date-time display member when the shared config reports its numeric value as
    ''' obsolete. The error message that comes back is not used.
    ''' </summary>
    Private Sub OnAddingDefaultDatetimeDisplayMember(sender As Object, e As AddingEnumMemberEventArgs) Handles epeDefaultDatetimeDisplay.AddingEnumMember
        Dim sharedConfig As SmartVueResource = Resource.Config
        Dim index As Integer = CInt(e.Item.NumericValue)
        Dim errorMessage As String = Nothing
        If sharedConfig.IsGlobalDateTimePropertyObsolete(index, errorMessage) Then
            e.Cancel = True
        End If
    End Sub

#Region "Affichage des cribles"

    ''' <summary>
    ''' Sets up the display tab. The text section list offers delay registers and the scene register
    ''' list offers value registers. The StText, StRh and Co2 scene types also offer default
    ''' register 0, 1 or 2 respectively, and StDate makes the register editor read-only.
    ''' </summary>
    Private Sub InitializeControlsInNormalDisplay(currentScene As SmartVueScene)
        utabFunction.SelectedTab = utabDisplayOrEdit.Tab
        LoadRegisters(epeTextSection, GetType(SmartVueDelayRegister), False)
        LoadRegisters(epeSceneRegisters, GetType(SmartVueValueRegister), False)
        LoadConditions(epeConditions)

        'Add "No values"
        epeSceneRegisters.CustomEnumItems.Insert(0, New CustomEnumItem(0, "No values", "No values", New SmartVueValueHolder(0)))

        If (currentScene.SceneType = SmartVueSceneType.StText) Then
            ' The DefaultRegisters positions 0, 1 and 2 follow the same space temperature,
            ' humidity and CO2 order as ModuleObjects.
            Dim scenespace As New CustomEnumItem(m_SceneManager.DefaultRegisters(0))
            scenespace.DisplayMode = CustomEnumDisplayMode.CustomName
            epeSceneRegisters.CustomEnumItems.Add(scenespace)

            ogbSceneParameters.Text = "Display Space Temp Scene"
        ElseIf (currentScene.SceneType = SmartVueSceneType.StRh) Then
            Dim sceneHumidity As New CustomEnumItem(m_SceneManager.DefaultRegisters(1))
            sceneHumidity.DisplayMode = CustomEnumDisplayMode.CustomName
            epeSceneRegisters.CustomEnumItems.Add(sceneHumidity)

            ogbSceneParameters.Text = "Display Relative Humidity Scene"
        ElseIf (currentScene.SceneType = SmartVueSceneType.Co2) Then
            Dim sceneCO2 As New CustomEnumItem(m_SceneManager.DefaultRegisters(2))
            sceneCO2.DisplayMode = CustomEnumDisplayMode.CustomName
            epeSceneRegisters.CustomEnumItems.Add(sceneCO2)

            ogbSceneParameters.Text = "Display CO2 Scene"

        Else
            ogbSceneParameters.Text = "Display Scene"
        End If
        ' Refreshes the editor after its item list is changed.
        epeSceneRegisters.RefreshValue()

        epeSceneRegisters.DisplayMode = CType(IIf(currentScene.SceneType = SmartVueSceneType.StDate, PropertyEditorDisplayMode.[ReadOnly], PropertyEditorDisplayMode.Standard), PropertyEditorDisplayMode)

        ' The normal display shows only the scene register and decimals editors. The edit-only
        ' controls, including real-time edit, allow-null, edited registers, increment and limits,
        ' are hidden.
        tpeSceneRegisters.ProgrammerVisible = False
        bpeEditRealTime.ProgrammerVisible = False
        lblEditRealTime.Visible = False
        bpeAllowNull.ProgrammerVisible = False
        lblAllowNull.Visible = False
        epeSceneRegisters.ProgrammerVisible = True
        epeEditedSceneRegisters.ProgrammerVisible = False
        epeDecimals.ProgrammerVisible = True
        epeIncrement.ProgrammerVisible = False
        pnlLimits.ProgrammerVisible = False
    End Sub
#End Region


#End Region

End Class
End Namespace
