' Handles the toolbar and context-menu commands of the SmartVue scene configurator and validates
' renames typed into the menu tree. utmMain_ToolClick maps each tool key to a helper that adds a
' scene, register, enumeration or condition, starts a rename, or deletes the selection. Every
' helper works on the first selected node of utwMenu, whose Tag must hold the matching model
' object, and on m_SceneManager, which holds the collections and the limits. Adding follows one
' order: ask m_SceneManager whether the item may be added, create it, give it a unique name with
' SetUniqueName, then add it to the manager's collection.
#Region " Imports "

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Runtime

#End Region

Namespace UIPlatforms.Bacnet
Partial Public Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region " Declarations "


#End Region

#Region " Methods "

    ''' <summary>
    ''' Every case works on the current tree selection, so a command can only run while at least one
    ''' node is selected. Keys that match no case do nothing.
    ''' </summary>
    Private Sub utmMain_ToolClick(sender As Object, e As ToolClickEventArgs) Handles utmMain.ToolClick

        'Switch on the Tool key to get individual ToolClick event code.
        Select Case e.Tool.Key

            'Add button menu
            Case "NormalDisplay"
                ' Keys from the Add button menu create ordinary scenes. Only PasswordValidation
                ' and Exit use their own scene types.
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

                'Dynamic Menu (Context Menu or Edit Button Menu)
            Case "DisplaySpaceTemp"
                ' Keys from the dynamic menu pair a device-specific scene type with the function
                ' that edits or shows it. For example, EditBaudRate becomes an EditBaudRate scene
                ' that uses value enumeration selection.
                AddNewScene(SmartVueSceneType.PassiveInfo, SmartVueSceneFunction.NormalDisplay)
            Case "DisplayRelativeHumidity"
                AddNewScene(SmartVueSceneType.PassiveActive, SmartVueSceneFunction.NormalDisplay)
            Case "DisplayCO2"
                AddNewScene(SmartVueSceneType.PassiveCO2, SmartVueSceneFunction.NormalDisplay)
            Case "HardwareInfo"
                AddNewScene(SmartVueSceneType.InfoOnly, SmartVueSceneFunction.ShowHardwareInfo)
            Case "CalibrateSpaceTemp"
                AddNewScene(SmartVueSceneType.CalibrateSpaceTemp, SmartVueSceneFunction.EditWithUpAndDown)
            Case "CalibrateHumidity"
                AddNewScene(SmartVueSceneType.CalibrateHumidity, SmartVueSceneFunction.EditWithUpAndDown)
            Case "CalibrateCO2"
            Case "WirelessCommissioning"
                AddNewScene(SmartVueSceneType.WirelessCommissioning, SmartVueSceneFunction.SelectValueEnumeration)
            Case "EditBaudRate"
                AddNewScene(SmartVueSceneType.EditBaudRate, SmartVueSceneFunction.SelectValueEnumeration)
            Case "EditMacAddress"
                AddNewScene(SmartVueSceneType.EditMacAddress, SmartVueSceneFunction.DisplayEditWithUpAndDown)
            Case "EditSubnetId"
                AddNewScene(SmartVueSceneType.EditSubnetId, SmartVueSceneFunction.EditInternalConfiguration)
            Case "EditDateTime"
                AddNewScene(SmartVueSceneType.EditDateTime, SmartVueSceneFunction.EditDateTime)
            Case "AdjustContrast"
                AddNewScene(SmartVueSceneType.Brightness, SmartVueSceneFunction.EditInternalConfiguration)
            Case "AdjustMotionSensitivity"
                AddNewScene(SmartVueSceneType.AdjustMotionSensitivity, SmartVueSceneFunction.EditInternalConfiguration)
            Case "AddSubMenu"
                AddNewScene(SmartVueSceneType.Group, SmartVueSceneFunction.NormalDisplay)

                'Register Context Menu Add Register submenu
            Case "AddValueRegister"
                ' Plain registers are built by type through AddNewRegister. Icon registers are
                ' built through AddNewEnumerationRegister with the icon enumeration type, and
                ' AddEnumRegister passes Nothing, which creates an enumeration register with no
                ' icon type.
                AddNewRegister(GetType(SmartVueValueRegister))
            Case "EcoVueIconRegister"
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
                AddNewEnumerationRegister(Nothing)
            Case "AddDelayRegister"
                AddNewRegister(GetType(SmartVueDelayRegister))
            Case "AddValidityRegister"
                AddNewRegister(GetType(SmartVueValidityBitRegister))

                'Enumeration Entities Context Menu
            Case "AddEnumeration"
                AddNewEnumeration()
            Case "AddCondition"
                AddNewCondition()
            Case "Rename"

                'Switch on edit mode on the selected node.
                utwMenu.SelectedNodes(0).BeginEdit()

            Case "Delete"
                DeleteSelectedItems()
        End Select
    End Sub

    ''' <summary>
    ''' The selected node's Tag must be a SmartVueScene, because the new scene takes its Section
    ''' from it and becomes one of its child scenes. If the manager refuses, its error text is shown
    ''' and nothing is created.
    ''' </summary>
    Private Sub AddNewScene(sceneType As SmartVueSceneType, sceneFunction As SmartVueSceneFunction)

        Dim errorText As String = String.Empty

        If Not m_SceneManager.CanAddNewScene(errorText) Then
            MessageBox.Show(errorText, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        'Create the new scene.
        Dim scene As SmartVueScene = m_SceneManager.CreateScene(sceneType, sceneFunction, CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section)
        ' Every new scene starts with the timeout from the resource configuration. Some scene
        ' types override this value below.
        scene.Timeout.Value = CInt(Resource.Config.SceneTimeout.Value)

        ' Temperature scenes get a unit icon that follows the project's measurement system,
        ' degrees Celsius for Metric and degrees Fahrenheit for any other system.
        If scene.SceneType = SmartVueSceneType.PassiveInfo OrElse scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp Then
            Dim unitIcon As SmartVueUnit = IIf(Resource.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric, SmartVueUnitIcon.DegreesCelsius, SmartVueUnitIcon.DegreesFahrenheit)
            scene.UnitIcon.Value = New SmartVueValueHolder(unitIcon)
        End If

        ' This has to run after the default timeout above, otherwise the configured timeout would
        ' replace the 600 set here.
        If scene.SceneType = SmartVueSceneType.AdjustMotionSensitivity Then
            scene.Timeout.Value = 600
        End If

        'Add the scene to the parent scene or menu.
        CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ChildrenScenes.Add(scene)
    End Sub

    ''' <summary>
    ''' registerType must derive from SmartVueRegister and have a public parameterless constructor,
    ''' because Activator.CreateInstance builds it. The selected node's Tag must be the
    ''' SmartVueRegisterSection that receives the register.
    ''' </summary>
    Private Sub AddNewRegister(registerType As Type)
        Dim errorText As String = String.Empty

        If Not m_SceneManager.CanAddNewRegister(CType(utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection), errorText) Then
            MessageBox.Show(errorText, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim register As SmartVueRegister = Activator.CreateInstance(registerType)
        ' The section is set before SetUniqueName and AddRegister, so the register already belongs
        ' to its section when it is named and stored.
        register.Section = CType(utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection)

        SetUniqueName(register)
        m_SceneManager.AddRegister(register)
    End Sub

    ''' <summary>
    ''' This works like AddNewRegister, except the register is always a SmartVueEnumRegister built
    ''' from iconType. Nothing gives a plain enumeration register.
    ''' </summary>
    Private Sub AddNewEnumerationRegister(iconType As Type)
        Dim errorText As String = String.Empty

        'Add a new enumeration register to the device object.
        If Not m_SceneManager.CanAddNewRegister(CType(utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection), errorText) Then
            MessageBox.Show(errorText, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        'Create the Register.
        Dim register As New SmartVueEnumRegister(iconType)
        register.Section = CType(utwMenu.SelectedNodes(0).Tag, SmartVueRegisterSection)

        SetUniqueName(register)
        m_SceneManager.AddRegister(register)
    End Sub

    ''' <summary>
    ''' Conditions are not tied to the tree selection. The new condition goes straight into the
    ''' manager's Conditions list after the manager allows it.
    ''' </summary>
    Private Sub AddNewCondition()
        Dim errorText As String = String.Empty
        If Not m_SceneManager.CanAddNewCondition(errorText) Then
            MessageBox.Show(errorText, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        'Create the new Condition.
        Dim newCondition As New SmartVueCondition()
        SetUniqueName(newCondition)

        'Add the Condition to the Condition list.
        m_SceneManager.Conditions.Add(newCondition)
    End Sub

    ''' <summary>
    ''' Unlike conditions and registers, enumerations are added without asking m_SceneManager first.
    ''' </summary>
    Private Sub AddNewEnumeration()
        'Create the new enumeration.
        Dim newEnumeration As New SmartVueEnumeration()
        SetUniqueName(newEnumeration)

        'Add the enumeration to the enumeration list.
        m_SceneManager.Enumerations.Add(newEnumeration)
    End Sub

    ''' <summary>
    ''' The selection is copied first, so the loop below walks a fixed list even if removing an
    ''' entity changes utwMenu.SelectedNodes.
    ''' </summary>
    Private Sub DeleteSelectedItems()

        'Keep a local list of the selected nodes
        Dim lstSelected As New List(Of UltraTreeNode)
        For Each oneNode As UltraTreeNode In utwMenu.SelectedNodes
            lstSelected.Add(oneNode)
        Next

        For Each oneSelected As UltraTreeNode In lstSelected
            ' Each selected node's Tag must implement ISmartVueEntity. The entity removes itself
            ' from the model.
            CType(oneSelected.Tag, ISmartVueEntity).Remove()
        Next

    End Sub

    ''' <summary>
    ''' Nodes without a Tag are ignored. For other nodes, a rename is accepted only if the text is
    ''' not empty and not already used, and otherwise the entity's stored name is put back on the
    ''' node.
    ''' </summary>
    Private Sub utwMenu_AfterLabelEdit(sender As Object, e As NodeEventArgs) Handles utwMenu.AfterLabelEdit

        If e.TreeNode.Tag IsNot Nothing Then

            If String.IsNullOrEmpty(e.TreeNode.Text) Then
                MessageBox.Show("The object name cannot be empty.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                'Reset initial node text
                e.TreeNode.Text = CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value
                Return
            End If

            'If the node text was really changed
            If Not String.Equals(e.TreeNode.Text, CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, StringComparison.Ordinal) Then
                'Check if the new node name does not already exist in all entity collection
                If Not String.Equals(e.TreeNode.Text, CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, StringComparison.InvariantCultureIgnoreCase) AndAlso CType(e.TreeNode.Tag, ISmartVueEntity).NameAlreadyExist(e.TreeNode.Text) Then
                    MessageBox.Show($"The object name '{e.TreeNode.Text}' is already in use.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    'Reset initial node text
                    e.TreeNode.Text = CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value
                    Return
                End If

                'Update name changes in the whole configuration
                UpdateRegisterNameChanges(CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value, e.TreeNode.Text)

                'Set the updated name in the entity
                CType(e.TreeNode.Tag, ISmartVueEntity).Name.Value = e.TreeNode.Text
                'Reorder the sibling nodes of the selected node
                SortTreeNodeCollection(e.TreeNode, SortType.Ascending)

            End If
        End If
    End Sub

#End Region

End Class
End Namespace
