' Part of the scene configurator control that fills its tabbed grid views, choice lists and alarm
' unit labels from the shared m_SceneManager, Resource and compilation output. Each
' Initialize*View method selects its tab, clears its grid, adds one row per entity with the entity
' stored in the row's Tag, clears the selection and writes a counted title. Register bindings live
' in two places: standard registers use Resource.RegisterBindings and shared registers use
' Resource.Config.RegisterBindings, and the view, lookup and removal helpers all follow that
' split. CompileEntities stores the output that InitializeErrorsView later reads, so compilation
' must run before the error view is shown.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Devices
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Shared.I18n
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Infragistics.Win.UltraWinTree

Namespace UIPlatforms.Bacnet
    Partial Public Class SmartVueSceneConfigurator
        Inherits Braretix.Win.Controls.ScalableUserControl

#Region "Private and public members"

        ''' <summary>
        ''' Every member has an explicit integer value, so the numbers stay fixed if members are
        ''' reordered; the sensor entries continue from 10 after Error.
        ''' </summary>
        Private Enum NodeImage
            Scene = 0
            SubMenu = 1
            Register = 2
            Enumeration = 3
            MainRolling = 4
            QuikEdit = 5
            Menu = 6
            AdvancedMenu = 7
            Condition = 8
            [Error] = 9

            Temperature = 10
            Dew = 11
            Co2 = 12
            Motion = 13

        End Enum

#End Region


#Region "View population helpers"


        ''' <summary>
        ''' The node key picks the register set and the title format. "Registers" keeps only visible
        ''' registers whose section is standard or shared, and the other two keys keep the visible
        ''' members of one collection. An unknown key leaves the list empty and the format empty, so
        ''' the title becomes an empty string and the grid is cleared.
        ''' </summary>
        Private Sub InitializeAllRegistersView(ByVal nodeKey As String)
            Dim displayedRegisters As New List(Of SmartVueRegister)()
            Dim lbTitleFormat As String = String.Empty
            Select Case nodeKey
                Case "Registers"
                    lbTitleFormat = "Value List ({0})"
                    For Each register As SmartVueRegister In m_SceneManager.GetAllRegisters()
                        If register.IsVisibleToUser Then
                            ' Registers from any other section are left out of the combined list
                            ' even when they are visible.
                            If register.Section = SmartVueRegisterSection.StandardRegisters OrElse register.Section = SmartVueRegisterSection.SharedRegisters Then
                                displayedRegisters.Add(register)
                            End If
                        End If
                    Next
                    Exit Select

                Case "StandardRegisters"
                    lbTitleFormat = "Local Value List ({0})"
                    For Each register As SmartVueRegister In m_SceneManager.StandardRegisters
                        If register.IsVisibleToUser Then
                            displayedRegisters.Add(register)
                        End If
                    Next
                    Exit Select

                Case "SharedRegisters"
                    lbTitleFormat = "Global Value List ({0})"
                    For Each register As SmartVueRegister In m_SceneManager.SharedRegisters
                        If register.IsVisibleToUser Then
                            displayedRegisters.Add(register)
                        End If
                    Next
                    Exit Select

            End Select

            Me.utabMain.SelectedTab = Me.utabAllRegisters.Tab
            ' The count is taken after filtering, so three visible local registers give "Local
            ' Value List (3)".
            Me.gbAllRegisters.Text = String.Format(lbTitleFormat, displayedRegisters.Count)
            Me.dgvAllRegisters.Rows.Clear()
            For Each register As SmartVueRegister In displayedRegisters
                Dim registerBindingInfo As SmartVueBindingInfo = Nothing

                ' The binding is looked up in the collection that matches the register's section;
                ' a register from any other section gets no binding and a blank binding cell.
                If register.Section = SmartVueRegisterSection.StandardRegisters Then
                    registerBindingInfo = SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Resource.RegisterBindings, register)

                ElseIf register.Section = SmartVueRegisterSection.SharedRegisters Then
                    registerBindingInfo = SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Resource.Config.RegisterBindings, register)
                End If


                Dim bacnetBindingStr As String = String.Empty
                Dim boundBacnetObjectName As String = Nothing
                ' The binding cell shows the bound object's name when the identifier resolves to a
                ' resource, or a non-empty name even when it does not; otherwise it stays an empty
                ' string.
                If registerBindingInfo IsNot Nothing Then
                    boundBacnetObjectName = registerBindingInfo.GetResourceNameFromObjectIdentifier(CType(Resource, ResourceUsageInfo).ResourceManager)
                    Dim boundBacnetObject = registerBindingInfo.GetResourceFromObjectIdentifier(CType(Resource, ResourceUsageInfo).ResourceManager)
                    If boundBacnetObject IsNot Nothing Then
                        bacnetBindingStr = boundBacnetObjectName
                    ElseIf boundBacnetObject Is Nothing AndAlso Not String.IsNullOrEmpty(boundBacnetObjectName) Then
                        bacnetBindingStr = boundBacnetObjectName
                    End If
                End If

                ' GetIndex(True) is shown one-based, so index 0 displays as 1; the Tag holds the
                ' register so the row can be mapped back to its entity.
                Me.dgvAllRegisters.Rows.Add(New Object() {register.GetIndex(True) + 1, register.Name.Value, bacnetBindingStr})
                Me.dgvAllRegisters.Rows(Me.dgvAllRegisters.Rows.Count - 1).Tag = register


            Next

            ' Clearing after filling leaves no row highlighted when the tab opens.
            Me.dgvAllRegisters.ClearSelection()

        End Sub

        ''' <summary>
        ''' The default condition is skipped, so the title counts only the rows actually added
        ''' rather than Conditions.Count.
        ''' </summary>
        Private Sub InitializeAllConditionsView()
            Me.utabMain.SelectedTab = Me.utabAllConditions.Tab
            Me.dgvAllConditions.Rows.Clear()

            Dim conditionCount As Integer
            For Each condition As SmartVueCondition In m_SceneManager.Conditions
                If Not condition.IsDefaultCondition Then
                    ' Condition indexes are shown one-based, so index 4 displays as 5.
                    Me.dgvAllConditions.Rows.Add(New Object() {condition.Index + 1, condition.Name.Value})
                    Me.dgvAllConditions.Rows(Me.dgvAllConditions.Rows.Count - 1).Tag = condition
                    conditionCount += 1
                End If
            Next

            Me.dgvAllConditions.ClearSelection()
            Me.gbAllConditions.Text = String.Format("Condition List ({0})", conditionCount)

        End Sub

        Private Sub InitializeAllEnumerationsView()
            Me.utabMain.SelectedTab = Me.utabAllEnumerations.Tab
            Me.dgvAllEnumerations.Rows.Clear()
            For Each enumeration As SmartVueEnumeration In m_SceneManager.Enumerations
                ' The columns are the name, the member count and the names of the registers linked
                ' to the enumeration, joined by ", "; two linked registers A and B give "A, B",
                ' and none gives an empty cell.
                Me.dgvAllEnumerations.Rows.Add(New Object() {enumeration.Name.Value, enumeration.Members.Count, String.Join(", ", enumeration.GetRegisterNamesLinkedToEnumeration().ToArray())})
                Me.dgvAllEnumerations.Rows(Me.dgvAllEnumerations.Rows.Count - 1).Tag = enumeration
            Next

            Me.dgvAllEnumerations.ClearSelection()
            ' No enumeration is filtered out, so the collection count matches the number of rows.
            Me.gbAllEnumerations.Text = String.Format("Enumeration List ({0})", m_SceneManager.Enumerations.Count)

        End Sub

        ''' <summary>
        ''' Selects the CompilationErrors tree node and its tab, then lists the errors from the last
        ''' CompileEntities run. The title comes from NumberOfFatalErrors, and rows are added only
        ''' when compilation failed and only for fatal errors.
        ''' </summary>
        Friend Sub InitializeErrorsView()
            Me.utwMenu.Nodes("CompilationErrors").Selected = True
            Me.utabMain.SelectedTab = Me.utabCompilationErrors.Tab

            Dim errorCount As Integer = CompilationOutput.NumberOfFatalErrors
            Me.gbErrorList.Text = String.Format("Error List ({0})", errorCount)


            Me.dgvCompilationErrors.Rows.Clear()
            If CompilationOutput.CompilationFailed Then


                ' Populate error view.
                For Each [error] In CompilationOutput.Errors

                    If [error].Fatal Then

                        ' The Tag holds the entity in error so the row points back to it.
                        Me.dgvCompilationErrors.Rows.Add(New Object() {[error].EntityInError.Name.Value, [error].ErrorMessage})
                        Me.dgvCompilationErrors.Rows(Me.dgvCompilationErrors.Rows.Count - 1).Tag = [error].EntityInError

                    End If
                Next
            End If

            Me.dgvCompilationErrors.ClearSelection()
        End Sub

        ''' <summary>
        ''' "Scenes" lists every scene, and the other keys keep only scenes whose Section matches.
        ''' As in the register view, an unknown key gives an empty grid and an empty title.
        ''' </summary>
        Private Sub InitializeAllScenesView(ByVal nodeKey As String)
            Dim displayedScenes As New List(Of SmartVueScene)()
            Dim lbTitleFormat As String = String.Empty

            Select Case nodeKey
                Case "Scenes"
                    lbTitleFormat = "Scene List ({0})"
                    displayedScenes.AddRange(m_SceneManager.GetAllScenes())
                    Exit Select

                Case "MainRollingScenes"
                    lbTitleFormat = "Main Rolling Scene List ({0})"
                    For Each scene As SmartVueScene In m_SceneManager.GetAllScenes()
                        If scene.Section = SmartVueSceneSection.MainRollingScenes Then
                            displayedScenes.Add(scene)
                        End If
                    Next
                    Exit Select

                Case "QuickEditScenes"
                    lbTitleFormat = "Quick Edit Scene List ({0})"
                    For Each scene As SmartVueScene In m_SceneManager.GetAllScenes()
                        If scene.Section = SmartVueSceneSection.QuickEdit Then
                            displayedScenes.Add(scene)
                        End If
                    Next
                    Exit Select

                Case "MenuScenes"
                    lbTitleFormat = "Menu Scene List ({0})"
                    For Each scene As SmartVueScene In m_SceneManager.GetAllScenes()
                        If scene.Section = SmartVueSceneSection.MenuScenes Then
                            displayedScenes.Add(scene)
                        End If
                    Next
                    Exit Select

                Case "AdvancedMenuScenes"
                    lbTitleFormat = "Advanced Menu Scene List ({0})"
                    For Each scene As SmartVueScene In m_SceneManager.GetAllScenes()
                        If scene.Section = SmartVueSceneSection.AdvancedMenuScenes Then
                            displayedScenes.Add(scene)
                        End If
                    Next
                    Exit Select
            End Select

            Me.utabMain.SelectedTab = Me.utabAllScenes.Tab
            Me.dgvAllScenes.Rows.Clear()
            For Each scene As SmartVueScene In displayedScenes
                ' The second column shows the description text of the scene's SceneFunction
                ' member, looked up through EnumTools.
                Me.dgvAllScenes.Rows.Add(New Object() {scene.Name.Value, EnumTools.GetEnumMemberDescription(GetType(SmartVueSceneFunction), scene.SceneFunction.Value)})
                Me.dgvAllScenes.Rows(Me.dgvAllScenes.Rows.Count - 1).Tag = scene
            Next

            Me.dgvAllScenes.ClearSelection()
            Me.gbAllScenes.Text = String.Format(lbTitleFormat, displayedScenes.Count)
        End Sub


        ''' <summary>
        ''' Stops a date/time format member from being added to the editor when the global
        ''' configuration reports its numeric id as obsolete; other members are added normally.
        ''' </summary>
        Private Sub OnAddingEditDateTimeFormatMember(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeEditDateTimeFormats.AddingEnumMember
            Dim globalConfig As SmartVueResource = Resource.Config

            ' The member's numeric value is narrowed with CInt to form the id passed to the
            ' obsolete check.
            Dim id As Integer = CInt(e.Item.NumericValue)
            Dim obsoleteCaption As String = Nothing
            If globalConfig.IsGlobalDateTimePropertyObsolete(id, obsoleteCaption) Then
                e.Cancel = True
            End If

        End Sub

        ''' <summary>
        ''' Compiles the scenes against the global configuration, then checks the local and the
        ''' global register bindings against the same output, so all problems collect in one result.
        ''' The errors node is shown only when that result reports a failure.
        ''' </summary>
        Private Sub CompileEntities()
            m_CompilationOutput = m_SceneManager.Compile(CType(m_Resource.Config, ISmartVueSceneConfigurationResource))

            m_Resource.CompileRegisterBindings(CompilationOutput)
            m_Resource.Config.CompileRegisterBindings(CompilationOutput)

            ' BeginUpdate and EndUpdate wrap the visibility change so the tree redraws once.
            Me.utwMenu.BeginUpdate()
            Me.utwMenu.Nodes("CompilationErrors").Visible = CompilationOutput.CompilationFailed
            Me.utwMenu.EndUpdate()
        End Sub

#End Region


        ''' <summary>
        ''' Resets the global configuration and rebuilds the whole configurator from it; the tree
        ''' stays in update mode throughout so it repaints only once, after the rebuild.
        ''' </summary>
        Public Sub ResetConfiguration()
            Me.utwMenu.BeginUpdate()

            Resource.Config.ResetConfiguration()

            InitializeConfigurator()

            Me.utwMenu.EndUpdate()
        End Sub

#Region "Property editors initialization"


        ''' <summary>
        ''' Unlike the condition grid, this list keeps the default condition. RefreshValue runs
        ''' after the list is rebuilt so the editor shows its current value against the new items.
        ''' </summary>
        Private Sub LoadConditions(ByVal editor As EnumPropertyEditor)
            editor.CustomEnumItems.Clear()
            For Each condition As SmartVueCondition In m_SceneManager.Conditions
                Dim customEnumItem As New CustomEnumItem(condition)
                customEnumItem.DisplayMode = CustomEnumDisplayMode.CustomName
                editor.CustomEnumItems.Add(customEnumItem)
            Next

            editor.RefreshValue()
        End Sub

        ''' <summary>
        ''' Fills a register picker with registers of the requested type, and for delay registers it
        ''' also appends date/time format choices. The list is cleared first, so each call replaces
        ''' the previous items.
        ''' </summary>
        Private Sub LoadRegisters(ByVal editor As EnumPropertyEditor, ByVal registerType As Type, ByVal includeIconEnumRegisters As Boolean)
            editor.CustomEnumItems.Clear()
            For Each register As SmartVueRegister In m_SceneManager.GetAllRegisters()
                ' A register is offered only if it is not a default register, is visible, and is
                ' of registerType or a derived type. The icon flag is checked only when
                ' registerType is exactly SmartVueEnumRegister: with includeIconEnumRegisters
                ' False, only non-icon enum registers pass.
                If Not register.IsDefaultRegister AndAlso register.IsVisibleToUser Then
                    ' Make sure the right register type is added.
                    If registerType.IsAssignableFrom(register.GetType()) Then
                        ' Make sure the right type of enum register is added (icon enum vs non-icon enum)
                        If registerType IsNot GetType(SmartVueEnumRegister) OrElse CType(register, SmartVueEnumRegister).IsIconRegister = includeIconEnumRegisters Then
                            Dim customEnumItem As New CustomEnumItem(register)
                            customEnumItem.DisplayMode = CustomEnumDisplayMode.CustomName
                            editor.CustomEnumItems.Add(customEnumItem)
                        End If
                    End If
                End If
            Next

            ' For timers, add the combos to choose the editor date format.
            If registerType Is GetType(SmartVueDelayRegister) Then

                ' A separator goes in only when at least one user register was listed. It is made
                ' of dashes repeated EditingControlWidth times, so a width of 120 gives 120
                ' dashes, and it carries -1 as its value.
                If editor.CustomEnumItems.Count > 0 Then
                    Dim separator As String = New StringBuilder().Append("-"c, editor.EditingControlWidth).ToString()
                    editor.CustomEnumItems.Add(New CustomEnumItem(-1, separator, separator, New SmartVueValueHolder(-1)))
                End If


                ' The default register at position 9 of DefaultRegisters is always offered for
                ' delay registers, after the user registers and the separator.
                Dim defaultCustomEnumItem As New CustomEnumItem(m_SceneManager.DefaultRegisters(9))
                defaultCustomEnumItem.DisplayMode = CustomEnumDisplayMode.CustomName
                editor.CustomEnumItems.Add(defaultCustomEnumItem)

                ' The Date, Time24h and Time choices appear only when the first selected tree
                ' node's Tag is a scene whose function is MainRolling.
                If Me.utwMenu.SelectedNodes.Count > 0 AndAlso TypeOf CType(Me.utwMenu.SelectedNodes(0), UltraTreeNode).Tag Is SmartVueScene AndAlso CType(CType(Me.utwMenu.SelectedNodes(0), UltraTreeNode).Tag, SmartVueScene).SceneFunction.Value = SmartVueSceneFunction.MainRolling Then
                    Dim cadidateCustomEnumItemName As String = EnumTools.GetEnumMemberDescription(GetType(SmartVueDateTimeFormat), SmartVueDateTimeFormat.[Date])
                    editor.CustomEnumItems.Add(New CustomEnumItem(SmartVueDateTimeFormat.[Date], cadidateCustomEnumItemName, cadidateCustomEnumItemName, New SmartVueValueHolder(SmartVueDateTimeFormat.[Date])))

                    cadidateCustomEnumItemName = EnumTools.GetEnumMemberDescription(GetType(SmartVueDateTimeFormat), SmartVueDateTimeFormat.Time24h)
                    editor.CustomEnumItems.Add(New CustomEnumItem(SmartVueDateTimeFormat.Time24h, cadidateCustomEnumItemName, cadidateCustomEnumItemName, New SmartVueValueHolder(SmartVueDateTimeFormat.Time24h)))

                    cadidateCustomEnumItemName = EnumTools.GetEnumMemberDescription(GetType(SmartVueDateTimeFormat), SmartVueDateTimeFormat.Time)
                    editor.CustomEnumItems.Add(New CustomEnumItem(SmartVueDateTimeFormat.Time, cadidateCustomEnumItemName, cadidateCustomEnumItemName, New SmartVueValueHolder(SmartVueDateTimeFormat.Time)))
                End If

                ' The Text format is added for every delay register editor, whatever node is
                ' selected.
                editor.CustomEnumItems.Add(New CustomEnumItem(SmartVueDateTimeFormat.text, "Text", "Text", New SmartVueValueHolder(SmartVueDateTimeFormat.text)))


            End If

            editor.RefreshValue()
        End Sub

        ''' <summary>
        ''' Builds the BACnet binding choices from value objects, hardware inputs, supported VAV
        ''' resources and non-PWM outputs. Each item is keyed by its object identifier as UInt32 and
        ''' labelled with the object name. The items are then sorted by name, and Disabled is placed
        ''' first.
        ''' </summary>
        Private Sub LoadBacnetObjects(ByVal editor As EnumPropertyEditor)
            editor.CustomEnumItems.Clear()

            Dim bacnetObjects As New List(Of ResourceUsageInfo)()

            bacnetObjects.AddRange(CType(Resource, ResourceUsageInfo).ResourceManager.GetResources(GetType(BacnetAnalogValueResource), True))
            bacnetObjects.AddRange(CType(Resource, ResourceUsageInfo).ResourceManager.GetResources(GetType(BacnetBinaryValueResource), True))
            bacnetObjects.AddRange(CType(Resource, ResourceUsageInfo).ResourceManager.GetResources(GetType(BacnetMultiStateValueResource), True))


            'to show AI, BI, MI pin available
            bacnetObjects.AddRange(CType(Resource, ResourceUsageInfo).ResourceManager.GetResources(GetType(BacnetHardwareInputResource), True))

            If CType(Resource, ResourceUsageInfo).DevicePlatform.IsResourceSupported(GetType(BacnetVavDiffPressureResource)) Then
                ' The VAV resource is created as an inactive resource and added, so its objects
                ' appear in the list even though it is not among the active resources.
                bacnetObjects.Add(CType(Resource, ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(BacnetVavDiffPressureResource), 0))
            End If

            If CType(Resource, ResourceUsageInfo).DevicePlatform.IsResourceSupported(GetType(BacnetVavActuatorResource)) Then
                bacnetObjects.Add(CType(Resource, ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(BacnetVavActuatorResource), 0))
            End If


            ' Only allow binding to outputs that are not PWM
            For Each outputResource As BacnetHardwareOutputResource In _
                CType(Resource, ResourceUsageInfo).ResourceManager.GetResources(GetType(BacnetHardwareOutputResource), True)

                ' Outputs set to pulse-width modulation are left out of the list.
                If outputResource.SignalType.Value <> OutputSignalType.PulseWidthModulation Then
                    bacnetObjects.Add(outputResource)
                End If
            Next


            ' Then, add all active BACnet objects to the list.

            For Each bacnetObject As ResourceUsageInfo In bacnetObjects
                ' Actuators are tested first and give two entries: the damper command identifier
                ' labelled with the setpoint name, and the damper position identifier labelled
                ' with the position name. Objects that match neither type add nothing.
                If TypeOf bacnetObject Is BacnetVavActuatorResource Then
                    Dim vavActuatorResource As BacnetVavActuatorResource = CType(bacnetObject, BacnetVavActuatorResource)
                    editor.CustomEnumItems.Add(New CustomEnumItem(vavActuatorResource.GetDamperCommandObjectIdentifier().ToUInt32(), vavActuatorResource.ActuatorSetpoint.ObjectName.Value, vavActuatorResource.ActuatorSetpoint.ObjectName.Value))
                    editor.CustomEnumItems.Add(New CustomEnumItem(vavActuatorResource.GetDamperPositionObjectIdentifier().ToUInt32(), vavActuatorResource.ActuatorPosition.ObjectName.Value, vavActuatorResource.ActuatorPosition.ObjectName.Value))
                ElseIf TypeOf bacnetObject Is BacnetObjectResource Then
                    Dim bacnetObjectResource As BacnetObjectResource = CType(bacnetObject, BacnetObjectResource)
                    editor.CustomEnumItems.Add(New CustomEnumItem(bacnetObjectResource.GetObjectIdentifier().ToUInt32(), bacnetObjectResource.ObjectName.Value, bacnetObjectResource.ObjectName.Value))
                End If
            Next

            ' Sorting by MemberName ignores case and culture, so "AV1" and "av1" compare as equal.
            editor.CustomEnumItems.Sort(AddressOf SortBacnetObjects)

            ' Finally, add the 'disabled' option to the list.

            Dim disabledOption As New CustomEnumItem(UInteger.MaxValue, "Disabled", "Disabled")
            ' Disabled is inserted after sorting so it always stays at index 0, with
            ' UInteger.MaxValue as its value.
            editor.CustomEnumItems.Insert(0, disabledOption)

            editor.RefreshValue()
        End Sub

#End Region

#Region "Unique name naming helper"

        ''' <summary>
        ''' Tries "New Value 1", "New Value 2" and so on until the manager finds no entity of the
        ''' same kind with that name, then assigns it. If names 1 and 2 already exist, the entity
        ''' becomes "New Value 3". Names are checked per kind, so a register and a condition can
        ''' both end in 1.
        ''' </summary>
        Private Sub SetUniqueName(ByVal entity As ISmartVueEntity)
            Dim index As Integer = 1
            Dim found As Boolean
            Do While Not found
                Select Case True
                    Case TypeOf entity Is SmartVueRegister

                        If m_SceneManager.GetRegister(String.Format("New Value {0}", index)) Is Nothing Then
                            found = True
                            entity.Name.Value = String.Format("New Value {0}", index)
                        End If
                        Exit Select

                    Case TypeOf entity Is SmartVueCondition

                        If m_SceneManager.GetCondition(String.Format("New Condition {0}", index)) Is Nothing Then
                            found = True
                            entity.Name.Value = String.Format("New Condition {0}", index)
                        End If
                        Exit Select

                    Case TypeOf entity Is SmartVueEnumeration

                        If m_SceneManager.GetEnumeration(String.Format("New Enumeration {0}", index)) Is Nothing Then
                            found = True
                            entity.Name.Value = String.Format("New Enumeration {0}", index)
                        End If
                        Exit Select

                    Case Else

                        ' Any other entity type leaves the loop at once, and its name is not
                        ' changed.
                        Exit Do
                End Select

                index += 1
            Loop
        End Sub


#End Region


        ''' <summary>
        ''' Returns the binding from the collection that matches the register's section, or Nothing
        ''' for any other section.
        ''' </summary>
        Private Function GetRegisterBindingInfo(ByVal register As SmartVueRegister) As SmartVueBindingInfo
            If register.Section = SmartVueRegisterSection.StandardRegisters Then
                Return SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Resource.RegisterBindings, register)

            ElseIf register.Section = SmartVueRegisterSection.SharedRegisters Then
                Return SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Resource.Config.RegisterBindings, register)
            End If


            Return Nothing
        End Function

        ''' <summary>
        ''' Does nothing when the binding or its register is null. Otherwise it removes the binding
        ''' from the local or the global collection, chosen by the register's section.
        ''' </summary>
        Private Sub RemoveRegisterBindingInfo(ByVal bindingInfo As SmartVueBindingInfo)
            If bindingInfo IsNot Nothing AndAlso bindingInfo.Register.Value IsNot Nothing Then
                If bindingInfo.Register.Value.Section = SmartVueRegisterSection.StandardRegisters Then
                    Resource.RegisterBindings.Remove(bindingInfo)
                ElseIf bindingInfo.Register.Value.Section = SmartVueRegisterSection.SharedRegisters Then
                    Resource.Config.RegisterBindings.Remove(bindingInfo)
                End If
            End If
        End Sub


        ''' <summary>
        ''' The event handler forwards to the parameterless overload, so the same update can also be
        ''' run directly.
        ''' </summary>
        Private Sub OnSpaceTempObjectUnitChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            OnSpaceTempObjectUnitChanged()
        End Sub

        ''' <summary>
        ''' Runs only on platforms that support "Alarms". It copies the selected unit's short name
        ''' into both limit editors of the space temperature alarm, and uses a single space when no
        ''' unit or NoUnits is selected.
        ''' </summary>
        Private Sub OnSpaceTempObjectUnitChanged()
            If (CType(Resource, ResourceUsageInfo).DevicePlatform.SupportsRequirement("Alarms")) Then
                Dim unitName As String
                If SpaceTempUnitProperty.SelectedUnit Is Nothing OrElse SpaceTempUnitProperty.SelectedUnit.Id = EngineeringUnits.NoUnits Then
                    unitName = " "
                Else
                    unitName = SpaceTempUnitProperty.SelectedUnit.ShortName
                End If

                SpaceTempAnalogValueAlarmConfigurator.npeLowLimit.CustomUnits = unitName
                SpaceTempAnalogValueAlarmConfigurator.npeHighLimit.CustomUnits = unitName
            End If
        End Sub

        Private Sub OnHumidityObjectUnitChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            OnHumidityObjectUnitChanged()
        End Sub

        ''' <summary>
        ''' Same rule as the space temperature update, applied to the humidity alarm's low and high
        ''' limit editors.
        ''' </summary>
        Private Sub OnHumidityObjectUnitChanged()
            If (CType(Resource, ResourceUsageInfo).DevicePlatform.SupportsRequirement("Alarms")) Then
                Dim unitName As String
                If HumidityUnitProperty.SelectedUnit Is Nothing OrElse HumidityUnitProperty.SelectedUnit.Id = EngineeringUnits.NoUnits Then
                    unitName = " "
                Else
                    unitName = HumidityUnitProperty.SelectedUnit.ShortName
                End If

                HumidityAnalogValueAlarmConfigurator.npeLowLimit.CustomUnits = unitName
                HumidityAnalogValueAlarmConfigurator.npeHighLimit.CustomUnits = unitName
            End If
        End Sub

        Private Sub OnCO2ObjectUnitChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            OnCO2ObjectUnitChanged()
        End Sub

        ''' <summary>
        ''' Same rule again, applied to the CO2 alarm's limit editors.
        ''' </summary>
        Private Sub OnCO2ObjectUnitChanged()
            If (CType(Resource, ResourceUsageInfo).DevicePlatform.SupportsRequirement("Alarms")) Then
                Dim unitName As String
                If CO2UnitProperty.SelectedUnit Is Nothing OrElse CO2UnitProperty.SelectedUnit.Id = EngineeringUnits.NoUnits Then
                    unitName = " "
                Else
                    unitName = CO2UnitProperty.SelectedUnit.ShortName
                End If
                CO2AnalogValueAlarmConfigurator.npeLowLimit.CustomUnits = unitName
                CO2AnalogValueAlarmConfigurator.npeHighLimit.CustomUnits = unitName
            End If
        End Sub


        ''' <summary>
        ''' Comparison used by the BACnet list sort. It orders items by MemberName with an
        ''' invariant, case-insensitive string comparison.
        ''' </summary>
        Private Function SortBacnetObjects(customEnumItem1 As CustomEnumItem, customEnumItem2 As CustomEnumItem) As Integer
            Return String.Compare(customEnumItem1.MemberName, customEnumItem2.MemberName, StringComparison.InvariantCultureIgnoreCase)
        End Function

    End Class
End Namespace
