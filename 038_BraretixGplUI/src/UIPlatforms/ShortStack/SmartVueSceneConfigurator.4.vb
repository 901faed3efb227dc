' Handles the toolbar and the menu tree of the SmartVue scene configurator, turning tool keys into
' new scenes, registers, enumerations and conditions through m_SceneManager. The first selected
' tree node supplies the context for every add: its Tag is the parent SmartVueScene for scenes and
' an integer register section for registers. Label edits rename the entity held in a node's Tag,
' after checking for an empty or duplicate name. Selecting a single node compiles the entities and
' then shows the matching view, keyed by the node's Key or the type of its Tag. A right-click
' first moves the selection to the node under the cursor, so menu commands act on that node.
#Region "Directives"

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Win
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Controls
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports System.Collections.Generic
Imports Infragistics.Shared

#End Region

Namespace UIPlatforms.ShortStack

    Partial Public Class SmartVueSceneConfigurator : Inherits UserControl

#Region "Member Variables"

#End Region

#Region "Properties"



#End Region

#Region "Events"

        Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles utmMain.ToolClick

            ' A key with no matching case does nothing. Menu-scene keys all create a NormalScene
            ' and differ only in function, while quick-edit and advanced keys vary the scene type
            ' itself.
            Select Case e.Tool.Key

                ' Menu Scenes
                Case "NormalDisplay"
                    Me.AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.NormalDisplay)
                Case "EditValue"
                    Me.AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.EditWithUpAndDown)
                Case "DisplayEditValue"
                    Me.AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.DisplayEditWithUpAndDown)
                Case "ChangeRegister"
                    Me.AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.ChangeRegister)
                Case "SelectStringEnumeration"
                    Me.AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.SelectStringEnumeration)
                Case "SelectValueEnumeration"
                    Me.AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.SelectValueEnumeration)
                Case "SelectGroupEnumeration"
                    Me.AddNewScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.SelectGroupEnumeration)
                Case "PasswordValidation"
                    Me.AddNewScene(SmartVueSceneType.PasswordValidation, SmartVueSceneFunction.PasswordValidation)
                Case "Exit"
                    ' An exit scene is created with the NormalDisplay function.
                    Me.AddNewScene(SmartVueSceneType.ExitScene, SmartVueSceneFunction.NormalDisplay)

                    ' Quick Edit Scenes
                Case "DisplaySpaceTemp"
                    Me.AddNewScene(SmartVueSceneType.DisplaySpaceTemperature, SmartVueSceneFunction.NormalDisplay)
                Case "DisplayRelativeHumidity"
                    Me.AddNewScene(SmartVueSceneType.DisplayRelativeHumidity, SmartVueSceneFunction.NormalDisplay)
                Case "DisplayCO2"
                    Me.AddNewScene(SmartVueSceneType.DisplayCO2, SmartVueSceneFunction.NormalDisplay)
                Case "HardwareInfo"
                    Me.AddNewScene(SmartVueSceneType.DisplayHardwareInfo, SmartVueSceneFunction.ShowHardwareInfo)
                Case "CalibrateSpaceTemp"
                    Me.AddNewScene(SmartVueSceneType.CalibrateSpaceTemp, SmartVueSceneFunction.EditWithUpAndDown)
                Case "CalibrateHumidity"
                    Me.AddNewScene(SmartVueSceneType.CalibrateHumidity, SmartVueSceneFunction.EditWithUpAndDown)
                Case "CalibrateCO2"
                Case "WirelessCommissioning"
                    Me.AddNewScene(SmartVueSceneType.WirelessCommissioning, SmartVueSceneFunction.SelectValueEnumeration)

                    ' Advanced Edit Scenes
                Case "EditSubnetId"
                    Me.AddNewScene(SmartVueSceneType.EditSubnetId, SmartVueSceneFunction.PerformAction)
                Case "EditDateTime"
                    Me.AddNewScene(SmartVueSceneType.EditDateTime, SmartVueSceneFunction.EditDateTime)
                Case "AdjustContrast"
                    Me.AddNewScene(SmartVueSceneType.AdjustBacklight, SmartVueSceneFunction.PerformAction)
                Case "AdjustMotionSensitivity"
                    Me.AddNewScene(SmartVueSceneType.AdjustMotionSensitivity, SmartVueSceneFunction.PerformAction)

                    ' Registers
                Case "AddSubMenu"
                    ' A sub menu is added as a scene, so the selected node must hold a
                    ' SmartVueScene like the other scene keys.
                    Me.AddNewScene(SmartVueSceneType.SubMenu, SmartVueSceneFunction.NormalDisplay)
                Case "AddValueRegister"
                    ' Register keys expect the selected node's Tag to be an integer section
                    ' number, not a scene.
                    Me.AddNewRegister(GetType(SmartVueValueRegister))

                    ' Icon Registers
                Case "EcoVueIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueEcoVueIcon))
                Case "FanSpeedIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueFanSpeedIcon))
                Case "HvacModeIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueHvacModeIcon))
                Case "OccupancyIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueOccupancyIcon))
                Case "TemperatureIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueTemperatureIcon))
                Case "AlarmIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueAlarmIcon))
                Case "BlindIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueBlindIcon))
                Case "ClockIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueClockIcon))
                Case "LightIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueLightIcon))
                Case "UnitIconRegister"
                    Me.AddNewEnumerationRegister(GetType(SmartVueUnitIcon))

                Case "AddEnumRegister"
                    ' Passing Nothing creates an enumeration register with no icon type.
                    Me.AddNewEnumerationRegister(Nothing)
                Case "AddDelayRegister"
                    Me.AddNewRegister(GetType(SmartVueDelayRegister))
                Case "AddValidityRegister"
                    Me.AddNewRegister(GetType(SmartVueValidityBitRegister))

                Case "AddEnumeration"
                    Me.AddNewEnumeration()
                Case "AddCondition"
                    Me.AddNewCondition()

                    ' Other menus
                Case "Rename"
                    ' Needs at least one selected node, or the index fails. The edit that starts
                    ' here is finished in utwMenu_AfterLabelEdit.
                    utwMenu.SelectedNodes(0).BeginEdit()
                Case "Delete"
                    Me.DeleteSelectedItems()
            End Select
        End Sub

        ''' <summary>
        ''' Builds a scene under the first selected node, whose Tag must be a SmartVueScene. The new
        ''' scene takes that parent's Section and is appended to its ChildrenScenes only after all
        ''' defaults are set.
        ''' </summary>
        Private Sub AddNewScene(ByVal sceneType As SmartVueSceneType, ByVal sceneFunction As SmartVueSceneFunction)

            Dim errorMessage As String = String.Empty

            ' When the manager refuses, the reason it gives in errorMessage is shown and nothing
            ' is created.
            If m_SceneManager.CanAddNewScene(errorMessage) = False Then
                MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim newScene As SmartVueScene = m_SceneManager.CreateScene(sceneType, sceneFunction, CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section)

            ' Every new scene starts with the configured default timeout, converted with CInt, so
            ' a fractional setting is rounded.
            newScene.Timeout.Value = CInt(Resource.Config.SceneTimeout.Value)

            If newScene.SceneType = SmartVueSceneType.DisplaySpaceTemperature OrElse newScene.SceneType = SmartVueSceneType.CalibrateSpaceTemp Then

                ' IIf evaluates both icons and returns an Object that is converted to
                ' SmartVueUnit. A Metric project gets DegreesCelsius and any other system gets
                ' DegreesFahrenheit.
                Dim defaultUnit As SmartVueUnit = IIf(Me.Resource.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric, SmartVueUnitIcon.DegreesCelsius, SmartVueUnitIcon.DegreesFahrenheit)

                newScene.UnitIcon.Value = New SmartVueValueHolder(defaultUnit)

            End If

            If newScene.SceneType = SmartVueSceneType.AdjustMotionSensitivity Then
                ' This runs after the default timeout has been set, so motion-sensitivity scenes
                ' always end up with 600 instead.
                newScene.Timeout.Value = 600
            End If

            CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ChildrenScenes.Add(newScene)

        End Sub

        ''' <summary>
        ''' registerType must derive from SmartVueRegister and have a parameterless constructor;
        ''' otherwise CreateInstance or DirectCast throws.
        ''' </summary>
        Private Sub AddNewRegister(ByVal registerType As Type)

            Dim errorMessage As String = String.Empty

            ' The capacity check is made per section, taken from the selected node's integer Tag.
            If m_SceneManager.CanAddNewRegister(CType(CInt(utwMenu.SelectedNodes(0).Tag), SmartVueRegisterSection), errorMessage) = False Then
                MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim newRegister As SmartVueRegister = DirectCast(Activator.CreateInstance(registerType), SmartVueRegister)

            ' Section is read from the same node again and set before naming, so the register
            ' carries its section when SetUniqueName and AddRegister see it.
            newRegister.Section = CType(CInt(utwMenu.SelectedNodes(0).Tag), SmartVueRegisterSection)

            ' The name is made unique before the register reaches the manager, so it never holds
            ' an unnamed entry.
            SetUniqueName(newRegister)

            m_SceneManager.AddRegister(newRegister)

        End Sub

        ''' <summary>
        ''' Same flow as AddNewRegister, except the register is always a SmartVueEnumRegister built
        ''' for the given icon type, which may be Nothing.
        ''' </summary>
        Private Sub AddNewEnumerationRegister(ByVal iconType As Type)

            Dim errorMessage As String = String.Empty

            If m_SceneManager.CanAddNewRegister(CType(CInt(utwMenu.SelectedNodes(0).Tag), SmartVueRegisterSection), errorMessage) = False Then
                MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim newRegister As New SmartVueEnumRegister(iconType)

            newRegister.Section = CType(CInt(utwMenu.SelectedNodes(0).Tag), SmartVueRegisterSection)

            SetUniqueName(newRegister)

            m_SceneManager.AddRegister(newRegister)

        End Sub

        ''' <summary>
        ''' Conditions are not tied to the selected node; after the manager's check, the condition
        ''' is named and appended to its Conditions list.
        ''' </summary>
        Private Sub AddNewCondition()

            Dim errorMessage As String = String.Empty

            If m_SceneManager.CanAddNewCondition(errorMessage) = False Then
                MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim newCondition As New SmartVueCondition()

            SetUniqueName(newCondition)

            m_SceneManager.Conditions.Add(newCondition)

        End Sub

        ''' <summary>
        ''' Runs no capacity check, so an enumeration is always added once it has a unique name.
        ''' </summary>
        Private Sub AddNewEnumeration()

            Dim newEnumeration As New SmartVueEnumeration

            SetUniqueName(newEnumeration)

            m_SceneManager.Enumerations.Add(newEnumeration)

        End Sub

        Private Sub DeleteSelectedItems()

            ' The selection is copied first so the loop below does not iterate SelectedNodes while
            ' Remove calls may change the tree.
            Dim selectedItems As New List(Of UltraTreeNode)

            For Each item As UltraTreeNode In utwMenu.SelectedNodes
                selectedItems.Add(item)
            Next

            For Each item As UltraTreeNode In selectedItems
                ' Every selected node's Tag must implement ISmartVueEntity, or the cast throws
                ' partway through, after earlier items were already removed.
                CType(item.Tag, ISmartVueEntity).Remove()
            Next

        End Sub

        ''' <summary>
        ''' Nodes without a Tag, such as group headers, are ignored. An empty label reverts to the
        ''' stored name. A label equal to the stored name in ordinal terms changes nothing.
        ''' Otherwise the new name is refused and reverted only when it differs beyond case and
        ''' another entity already has it.
        ''' </summary>
        Private Sub utwMenu_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeEventArgs) Handles utwMenu.AfterLabelEdit

            If e.TreeNode.Tag Is Nothing = False Then

                ' Check if the name changes.
                If String.IsNullOrEmpty(e.TreeNode.Text) = True Then
                    MessageBox.Show("The object name cannot be empty.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.TreeNode.Text = CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value
                Else
                    ' A rename that only changes the case, "Fan" to "FAN", skips the uniqueness
                    ' check but is stored.
                    If String.Equals(e.TreeNode.Text, CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, StringComparison.Ordinal) = False Then
                        ' Example: renaming "Fan" to "Fan2" when "Fan2" exists is refused;
                        ' renaming "Fan" to "FAN" skips NameAlreadyExist and is accepted.
                        If String.Equals(e.TreeNode.Text, CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, StringComparison.InvariantCultureIgnoreCase) = False AndAlso CType(e.TreeNode.Tag, ISmartVueEntity).NameAlreadyExist(e.TreeNode.Text) = True Then
                            MessageBox.Show(String.Format("The object name '{0}' is already in use.", e.TreeNode.Text), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            e.TreeNode.Text = CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value
                        Else
                            ' Register references are updated while Name still holds the old
                            ' value, so this call must come before the assignment on the next
                            ' line.
                            UpdateRegisterNameChanges(CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, e.TreeNode.Text)
                            CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value = e.TreeNode.Text
                            ' Re-sorts the node among its siblings so the tree stays in ascending
                            ' order after the rename.
                            SortTreeNodeCollection(e.TreeNode, SortType.Ascending)
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub utwMenu_AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs) Handles utwMenu.AfterSelect

            ' Views change only when exactly one node is newly selected. A multi-selection leaves
            ' the current view as it is.
            If e.NewSelections.Count = 1 Then

                ' Entities are compiled before any view is built, so views such as the errors view
                ' reflect the latest state.
                Me.CompileEntities()

                LayoutLogic.SuspendLayout(Me)

                ' The flag stays raised while the views are populated and is cleared once the
                ' Select Case finishes.
                m_InitializingControls = True

                ' Select Case True runs the first case that holds. Fixed group keys are tested
                ' first, and ShortStackSmartVueModuleResource is tested before SmartVueResource,
                ' so a Tag that matches both gets the module view.
                Select Case True

                    Case e.NewSelections(0).Key = "Scenes" OrElse e.NewSelections(0).Key = "MainRollingScenes" OrElse e.NewSelections(0).Key = "QuickEditScenes" OrElse e.NewSelections(0).Key = "MenuScenes" OrElse e.NewSelections(0).Key = "AdvancedMenuScenes"
                        InitializeAllScenesView(e.NewSelections(0).Key)

                    Case TypeOf e.NewSelections(0).Tag Is SmartVueScene
                        Me.InitializeSceneView(CType(e.NewSelections(0).Tag, SmartVueScene))

                    Case TypeOf e.NewSelections(0).Tag Is SmartVueRegister
                        Me.InitializeRegisterView(CType(e.NewSelections(0).Tag, SmartVueRegister))

                    Case TypeOf e.NewSelections(0).Tag Is SmartVueEnumeration
                        Me.InitializeEnumerationView(CType(e.NewSelections(0).Tag, SmartVueEnumeration))

                    Case TypeOf e.NewSelections(0).Tag Is SmartVueCondition
                        Me.InitializeConditionView(CType(e.NewSelections(0).Tag, SmartVueCondition))

                    Case TypeOf e.NewSelections(0).Tag Is SmartVueTemplate
                        Me.InitializeTemplateView(CType(e.NewSelections(0).Tag, SmartVueTemplate))

                    Case TypeOf e.NewSelections(0).Tag Is ShortStackSmartVueModuleResource
                        ' The node key is passed along because the module options view is chosen
                        ' per node as well as per resource.
                        Me.InitializeModuleOptionsView(CType(e.NewSelections(0).Tag, ShortStackSmartVueModuleResource), e.NewSelections(0).Key)

                    Case TypeOf e.NewSelections(0).Tag Is SmartVueResource
                        Me.InitializeSharedOptionsView(CType(e.NewSelections(0).Tag, SmartVueResource))

                    Case e.NewSelections(0).Key = "Registers" OrElse e.NewSelections(0).Key = "StandardRegisters" OrElse e.NewSelections(0).Key = "SharedRegisters"
                        ' All three register group keys share one view, which receives the key to
                        ' decide which registers to list.
                        Me.InitializeAllRegistersView(e.NewSelections(0).Key)

                    Case e.NewSelections(0).Key = "Conditions"
                        Me.InitializeAllConditionsView()

                    Case e.NewSelections(0).Key = "Enumerations"
                        Me.InitializeAllEnumerationsView()

                    Case e.NewSelections(0).Key = "CompilationErrors"
                        Me.InitializeErrorsView()

                    Case Else
                        ' A node that matches nothing clears the selected tab, so no stale view
                        ' stays shown.
                        Me.utabMain.SelectedTab = Nothing

                End Select

                m_InitializingControls = False

                ' Take care of visibility
                ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(Me.utabMain)

                ' Layout resumes only after the visibility pass, so controls are laid out once
                ' with their final visibility.
                LayoutLogic.ResumeLayout(Me)

            End If
        End Sub

        ''' <summary>
        ''' A right-click on a node outside the selection replaces the selection with that node. A
        ''' right-click inside a multi-selection keeps it, so Delete acts on all selected nodes.
        ''' </summary>
        Private Sub utwMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utwMenu.MouseDown
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim node As UltraTreeNode = Me.utwMenu.GetNodeFromPoint(e.Location)

                If node IsNot Nothing AndAlso Me.utwMenu.SelectedNodes.Contains(node) = False Then
                    Me.utwMenu.SelectedNodes.Clear()
                    node.Selected = True
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
