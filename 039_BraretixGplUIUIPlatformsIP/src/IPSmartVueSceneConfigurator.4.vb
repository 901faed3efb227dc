' Handles the toolbar and tree-menu events of the SmartVue scene configurator. Toolbar keys become
' new scenes, registers, enumerations or conditions, or rename and delete the tree selection.
' Scene and register creation reads the first selected tree node's Tag as the parent scene or
' register section and asks m_SceneManager whether the addition is allowed. When it is not, the
' error text returned by the manager is shown in a message box. Label edits on the tree validate
' and commit entity names, and a change to a single selection rebuilds the tab view while
' m_InitializingControls is raised. A right mouse press selects the node under the cursor first,
' so context-menu tools act on that node.
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinTree
Imports System.Collections.Generic
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Win
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars
Imports System.Runtime.Versioning
Imports Braretix.Win.Controls

Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region "Enum"
#End Region

#Region "Declarations"

#End Region

#Region "Toolbar Events"

    ''' <summary>
    ''' Handles the ToolClick event of the utmMain toolbar
    ''' </summary>
    Private Sub utmMain_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
        ' Each tool key maps to a scene type plus a scene function: NormalScene is paired with
        ' several different functions, while dedicated types such as ExitScene or DisplayCO2 reuse
        ' NormalDisplay. Keys not listed here do nothing.
        Select Case e.Tool.Key
            Case "NormalDisplay"
                AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.NormalDisplay)
            Case "EditValue"
                AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.EditWithUpAndDown)
            Case "DisplayEditValue"
                AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.DisplayEditWithUpAndDown)
            Case "ChangeRegister"
                AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.ChangeRegister)
            Case "SelectStringEnumeration"
                AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.SelectStringEnumeration)
            Case "SelectValueEnumeration"
                AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.SelectValueEnumeration)
            Case "SelectGroupEnumeration"
                AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.SelectGroupEnumeration)
            Case "PasswordValidation"
                AddNewScene(SmartVueSceneType.PasswordValidation, SmartVueSceneFunction.PasswordValidation)
            Case "Exit"
                AddNewScene(SmartVueSceneType.ExitScene, SmartVueSceneFunction.NormalDisplay)
            Case "DisplaySpaceTemp"
                AddNewScene(SmartVueSceneType.DisplaySpaceTemperature, SmartVueSceneFunction.NormalDisplay)
            Case "DisplayRelativeHumidity"
                AddNewScene(SmartVueSceneType.DisplayRelativeHumidity, SmartVueSceneFunction.NormalDisplay)
            Case "DisplayCO2"
                AddNewScene(SmartVueSceneType.DisplayCO2, SmartVueSceneFunction.NormalDisplay)
            Case "HardwareInfo"
                AddNewScene(SmartVueSceneType.DisplayHardwareInfo, SmartVueSceneFunction.ShowHardwareInfo)
            Case "CalibrateSpaceTemp"
                AddNewScene(SmartVueSceneType.CalibrateSpaceTemp, SmartVueSceneFunction.EditWithUpAndDown)
            Case "CalibrateHumidity"
                AddNewScene(SmartVueSceneType.CalibrateHumidity, SmartVueSceneFunction.EditWithUpAndDown)
            Case "CalibrateCO2"
            Case "EditSubnetId"
                AddNewScene(SmartVueSceneType.EditSubnetId, SmartVueSceneFunction.EditInternalConfiguration)
            Case "EditDateTime"
                AddNewScene(SmartVueSceneType.EditDateTime, SmartVueSceneFunction.EditDateTime)
            Case "AdjustContrast"
                AddNewScene(SmartVueSceneType.AdjustContrast, SmartVueSceneFunction.EditInternalConfiguration)
            Case "AdjustMotionSensitivity"
                AddNewScene(SmartVueSceneType.AdjustMotionSensitivity, SmartVueSceneFunction.EditInternalConfiguration)
            Case "AddSubMenu"
                AddNewScene(SmartVueSceneType.SubMenu, SmartVueSceneFunction.NormalDisplay)
            Case "AddValueRegister"
                ' Plain registers are built by reflection from the type passed here, so each type
                ' must derive from SmartVueRegister and have a public parameterless constructor.
                AddNewRegister(GetType(SmartVueValueRegister))
            Case "EcoVueIconRegister"
                ' All icon registers are SmartVueEnumRegister instances; only the icon enumeration
                ' type handed to its constructor differs between these tools.
                AddNewEnumerationRegister(GetType(SmartVueEcoVueIcon))
            Case "FanSpeedIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueFanSpeedIcon))
            Case "HvacModeIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueHvacModeIcon))
            Case "OccupancyIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueOccupancyIcon))
            Case "TemperatureIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueTemperatureIcon))
            Case "AlarmIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueAlarmIcon))
            Case "BlindIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueBlindIcon))
            Case "ClockIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueClockIcon))
            Case "LightIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueLightIcon))
            Case "UnitIconRegister"
                AddNewEnumerationRegister(GetType(SmartVueUnitIcon))
            Case "AddEnumRegister"
                ' The generic enumeration register passes Nothing as its icon type.
                AddNewEnumerationRegister(Nothing)
            Case "AddDelayRegister"
                AddNewRegister(GetType(SmartVueDelayRegister))
            Case "AddValidityRegister"
                AddNewRegister(GetType(SmartVueValidityBitRegister))
            Case "AddEnumeration"
                AddNewEnumeration()
            Case "AddCondition"
                AddNewCondition()
            Case "Rename"
                ' Starts in-place label editing on the first selected node; the typed name is
                ' validated and committed in utwMenu_AfterLabelEdit.
                Me.utwMenu.SelectedNodes(0).BeginEdit()
            Case "Delete"
                DeleteSelectedItems()
        End Select
    End Sub

    ''' <summary>
    ''' Adds a new SmartVue scene under the selected menu/scene
    ''' </summary>
    Private Sub AddNewScene(ByVal sceneType As SmartVueSceneType, ByVal sceneFunction As SmartVueSceneFunction)
        Dim errorMessage As String = String.Empty
        ' CanAddNewScene fills errorMessage by reference when it refuses the addition, and that
        ' text is shown unchanged in the Else branch.
        If m_SceneManager.CanAddNewScene(errorMessage) Then

            ' The parent is the first selected node's Tag, which must be a SmartVueScene; the new
            ' scene is created in the same section as that parent.
            Dim newScene As SmartVueScene = m_SceneManager.CreateScene(sceneType, sceneFunction, CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section)
            ' Every new scene starts with the configuration's default timeout; the
            ' motion-sensitivity case below overrides it.
            newScene.Timeout.Value = Me.Resource.Config.DefaultSceneTimeout.Value

            If (newScene.SceneType = SmartVueSceneType.DisplaySpaceTemperature) OrElse newScene.SceneType = SmartVueSceneType.CalibrateSpaceTemp Then
                ' Temperature scenes get a unit matching the project's measurement system: SI
                ' gives DegreesCelsius, any other system DegreesFahrenheit. The icon value goes
                ' through Integer into SmartVueUnit, so the conversion relies on both enums
                ' sharing numeric values.
                Dim unit As SmartVueUnit = CType(CInt(IIf(Me.Resource.ResourceManager.Project.MeasurementSystem = MeasurementSystem.SI, SmartVueUnitIcon.DegreesCelsius, SmartVueUnitIcon.DegreesFahrenheit)), SmartVueUnit)
                newScene.UnitIcon.Value = New SmartVueValueHolder(unit)
            End If

            If (newScene.SceneType = SmartVueSceneType.AdjustMotionSensitivity) Then
                ' Motion-sensitivity scenes replace the default timeout with a fixed 600.
                newScene.Timeout.Value = 600
            End If

            ' The scene is fully configured before it is attached by adding it to the parent's
            ' ChildrenScenes collection.
            CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueScene).ChildrenScenes.Add(newScene)
        Else
            MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Adds a new SmartVue register under the selected register
    ''' </summary>
    Private Sub AddNewRegister(ByVal registerType As Type)
        Dim errorMessage As String = String.Empty
        ' The first selected node's Tag must be a SmartVueRegisterSection; the manager checks the
        ' addition against that section.
        If m_SceneManager.CanAddNewRegister(CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection), errorMessage) Then

            ' The cast throws if registerType is not a SmartVueRegister.
            Dim newRegister As SmartVueRegister = CType(Activator.CreateInstance(registerType), SmartVueRegister)
            newRegister.Section = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection)
            ' The name is assigned before AddRegister, so the register is already named when the
            ' manager receives it.
            SetUniqueName(newRegister)

            m_SceneManager.AddRegister(newRegister)
        Else
            MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Adds a new SmartVue enumeration register under the selected register
    ''' </summary>
    Private Sub AddNewEnumerationRegister(ByVal iconType As Type)
        Dim errorMessage As String = String.Empty
        If m_SceneManager.CanAddNewRegister(CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection), errorMessage) Then

            ' iconType is Nothing for the AddEnumRegister tool and is passed to the constructor as
            ' it is.
            Dim newRegister As New SmartVueEnumRegister(iconType)
            newRegister.Section = CType(Me.utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection)
            SetUniqueName(newRegister)

            m_SceneManager.AddRegister(newRegister)
        Else
            MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Adds a new condition
    ''' </summary>
    Private Sub AddNewCondition()
        Dim errorMessage As String = String.Empty
        ' Conditions are not attached to the tree selection; only the manager's check decides
        ' whether one can be added.
        If m_SceneManager.CanAddNewCondition(errorMessage) Then

            Dim newCondition As New SmartVueCondition
            SetUniqueName(newCondition)

            m_SceneManager.Conditions.Add(newCondition)
        Else
            MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Adds a new SmartVue enumeration
    ''' </summary>
    Private Sub AddNewEnumeration()
        ' Enumerations are added without any manager check; they are named first and then appended
        ' to the manager's Enumerations list.
        Dim newEnumeration As New SmartVueEnumeration
        SetUniqueName(newEnumeration)

        m_SceneManager.Enumerations.Add(newEnumeration)
    End Sub

    ''' <summary>
    ''' Delete all the selected elements
    ''' </summary>
    Private Sub DeleteSelectedItems()
        ' The selection is copied into a separate list so the removal loop does not enumerate
        ' SelectedNodes itself while entities are being removed.
        Dim selectedNodes As New List(Of UltraTreeNode)

        For Each node As UltraTreeNode In Me.utwMenu.SelectedNodes
            selectedNodes.Add(node)
        Next

        For Each node As UltraTreeNode In selectedNodes
            ' Every selected node's Tag must implement ISmartVueEntity; the entity removes itself.
            CType(node.Tag, ISmartVueEntity).Remove()
        Next

    End Sub

    ''' <summary>
    ''' Commits a tree label edit to the entity in the node's Tag. An empty name is rejected and the
    ''' old name restored; identical text changes nothing; any other name must pass NameAlreadyExist
    ''' unless it differs only by case. Example: with entities "Temp" and "Fan", renaming "Temp" to
    ''' "TEMP" is stored, while renaming it to "Fan" shows the in-use error and reverts to "Temp".
    ''' </summary>
    Private Sub utwMenu_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeEventArgs) Handles utwMenu.AfterLabelEdit
        If e.TreeNode.Tag IsNot Nothing Then
            If String.IsNullOrEmpty(e.TreeNode.Text) Then
                'Cannot have an empty object name
                MessageBox.Show("The object name cannot be empty.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                'Put back the last name
                e.TreeNode.Text = CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value
            Else
                ' A rename that only changes casing skips the uniqueness check but is stored.
                If Not String.Equals(e.TreeNode.Text, CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, StringComparison.Ordinal) Then
                    'New name entered, check if valid
                    If Not String.Equals(e.TreeNode.Text, CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, StringComparison.InvariantCultureIgnoreCase) AndAlso CType(e.TreeNode.Tag, ISmartVueEntity).NameAlreadyExist(e.TreeNode.Text) Then
                        'The name was not valid, put back the last name
                        MessageBox.Show(String.Format("The object name '{0}' is already in use.", e.TreeNode.Text), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Restores the label to the entity's current name so the tree and the
                        ' model stay in agreement.
                        e.TreeNode.Text = CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value
                    Else
                        ' UpdateRegisterNameChanges receives the old and the new name, so it must
                        ' run before the entity's Name is overwritten on the next line, or the old
                        ' name would be lost.
                        UpdateRegisterNameChanges(CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, e.TreeNode.Text)

                        'change the name
                        CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value = e.TreeNode.Text
                        ' Siblings are re-sorted ascending so the renamed node moves to its
                        ' alphabetical place.
                        Me.SortTreeNodeCollection(e.TreeNode, SortType.Ascending)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Menu Events"
    ''' <summary>
    ''' Handles the AfterSelect event of the utwMenu control
    ''' </summary>
    Private Sub utwMenu_AfterSelect(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles utwMenu.AfterSelect
        ' No selection or a multi-selection shows no tab, since the views below edit exactly one
        ' node.
        If e.NewSelections.Count <> 1 Then
            Me.utabMain.SelectedTab = Nothing
        Else
            ' Entities are compiled on each single selection before the view is built, so views
            ' such as the errors view work from the latest model.
            CompileEntities()

            ' Layout stays suspended and m_InitializingControls stays True until the view is
            ' populated; both are reset after the Select Case.
            LayoutLogic.SuspendLayout(Me)

            m_InitializingControls = True

            ' Select Case True tests the cases in order and runs the first true one, so the scene
            ' folder keys are matched before any Tag type is checked.
            Select Case True
                Case e.NewSelections(0).Key = "Scenes" OrElse e.NewSelections(0).Key = "MainRollingScenes" OrElse e.NewSelections(0).Key = "QuickEditScenes" OrElse e.NewSelections(0).Key = "MenuScenes" OrElse e.NewSelections(0).Key = "AdvancedMenuScenes"
                    InitializeAllScenesView(e.NewSelections(0).Key)
                Case TypeOf e.NewSelections(0).Tag Is SmartVueScene
                    InitializeSceneView(CType(e.NewSelections(0).Tag, SmartVueScene))
                Case TypeOf e.NewSelections(0).Tag Is SmartVueRegister
                    InitializeRegisterView(CType(e.NewSelections(0).Tag, SmartVueRegister))
                Case TypeOf e.NewSelections(0).Tag Is SmartVueEnumeration
                    InitializeEnumerationView(CType(e.NewSelections(0).Tag, SmartVueEnumeration))
                Case TypeOf e.NewSelections(0).Tag Is SmartVueCondition
                    InitializeConditionView(CType(e.NewSelections(0).Tag, SmartVueCondition))
                Case TypeOf e.NewSelections(0).Tag Is SmartVueTemplate
                    InitializeTemplateView(CType(e.NewSelections(0).Tag, SmartVueTemplate))
                Case TypeOf e.NewSelections(0).Tag Is IPSmartVueSceneConfigurationResource
                    InitializeSharedOptionsView(CType(e.NewSelections(0).Tag, IPSmartVueSceneConfigurationResource))
                Case e.NewSelections(0).Key = "Registers" OrElse e.NewSelections(0).Key = "StandardRegisters" OrElse e.NewSelections(0).Key = "SharedRegisters"
                    InitializeAllRegistersView(e.NewSelections(0).Key)
                Case e.NewSelections(0).Key = "Conditions"
                    InitializeAllConditionsView()
                Case e.NewSelections(0).Key = "Enumerations"
                    InitializeAllEnumerationsView()
                Case e.NewSelections(0).Key = "CompilationErrors"
                    InitializeErrorsView()
                Case Else
                    Me.utabMain.SelectedTab = Nothing
            End Select

            m_InitializingControls = False

            ' After the view is built, programmer visibility of the tab controls is derived from
            ' their current control visibility.
            ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(Me.utabMain)

            LayoutLogic.ResumeLayout(Me)
        End If
    End Sub
    ''' <summary>
    ''' Does fake selection when right mouse down to activate right menu
    ''' </summary>
    Private Sub utwMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utwMenu.MouseDown
        ' GetNodeFromPoint returns Nothing over empty space, and the selection is then left
        ' unchanged.
        Dim menuItem As UltraTreeNode = Me.utwMenu.GetNodeFromPoint(e.Location)

        ' A node that is already selected keeps the whole multi-selection, so a context-menu
        ' delete still applies to every selected node.
        If menuItem IsNot Nothing AndAlso Not utwMenu.SelectedNodes.Contains(menuItem) Then
            utwMenu.SelectedNodes.Clear()
            menuItem.Selected = True
        End If
    End Sub

#End Region
End Class
