' Fills the configurator's tabbed pages and property-editor drop-downs from the scene manager and
' the resource. Each Initialize…View method selects its tab in utabMain, clears and refills a
' grid, and puts a count in the group caption. Grid rows keep their entity in Tag, so a row can be
' mapped back to its register, condition, enumeration, scene or entity in error. Register bindings
' are read from Resource.RegisterBindings for standard registers and from
' Resource.Config.RegisterBindings for shared ones. CompileEntities sets m_CompilationOutput,
' which InitializeErrorsView reads, so compiling has to happen before the error page is shown.
Option Strict On
Option Explicit On
Option Infer Off

Partial Public Class IPSmartVueSceneConfigurator
    Inherits Win.Controls.ScalableUserControl

    ''' <summary>
    ''' Shows the enum-register page in one of two modes, icon register or enumeration register, and
    ''' toggles which editors are visible. It then loads the BACnet object list, binds the binding
    ''' editors and the group box, and loads the default values last.
    ''' </summary>
    Private Sub InitializeEnumerationRegisterControls(register As Model.Configuration.Common.SmartVueEnumRegister)
        Me.utabMain.SelectedTab = Me.utabEnumRegister.Tab
        If register.IsIconRegister Then
            ' The attribute is looked up directly on IconType without inheritance. When it is
            ' absent the call returns Nothing, and the caption falls back to the generic icon
            ' text.
            Dim iecAttribute As ComponentModel.DescriptionAttribute = CType(System.Attribute.GetCustomAttribute(register.IconType, GetType(ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute)
            If iecAttribute IsNot Nothing Then
                Me.ogbEnumRegister.Text = $"{iecAttribute.Description} Value"
            Else
                Me.ogbEnumRegister.Text = $"Icon Value"
            End If
            Me.epeEnum.ProgrammerVisible = False
            Me.epeEnumRegisterDefault.ProgrammerVisible = False
            ' The Is comparison tests exact type identity, so unit selection is shown only when
            ' IconType is SmartVueUnitIcon itself and not a subclass.
            Me.epeUnitRegisterSelection.ProgrammerVisible = CType(IIf(register.IconType Is GetType(Model.Configuration.Common.SmartVueUnitIcon), True, False), Boolean)
            Me.npeIconStartBase.ProgrammerVisible = True
            Me.dgvIconMembers.Visible = True
            RefreshIconsEnumeration(register)
        Else
            Me.ogbEnumRegister.Text = $"Enumeration Value"
            Me.epeEnum.ProgrammerVisible = True
            Me.epeEnumRegisterDefault.ProgrammerVisible = True
            Me.epeUnitRegisterSelection.ProgrammerVisible = False
            Me.npeIconStartBase.ProgrammerVisible = False
            Me.dgvIconMembers.Visible = False

            ' Both editors are cleared, but only epeEnum is refilled here. The default-value
            ' editor is filled by LoadEnumRegisterDefaultValues at the end of this method.
            Me.epeEnum.CustomEnumItems.Clear()
            Me.epeEnumRegisterDefault.CustomEnumItems.Clear()
            For Each enumeration As Model.Configuration.Common.SmartVueEnumeration In Me.m_SceneManager.Enumerations
                Dim enumItem As Network.Win.CustomEnumItem = New Network.Win.CustomEnumItem(enumeration)
                enumItem.DisplayMode = Network.Win.CustomEnumDisplayMode.CustomName
                Me.epeEnum.CustomEnumItems.Add(enumItem)
            Next
        End If

        ' The selectable object list is rebuilt before the binding info is assigned to the editor.
        LoadBacnetObjects(Me.epeEnumRegisterBacnetObj)

        ' This is Nothing for registers that are in neither the standard nor the shared section,
        ' and both binding editors are then bound to Nothing.
        Dim bindingInfo As Model.Configuration.IP.SmartVueBindingInfo = GetRegisterBindingInfo(register)

        Me.epeEnumRegisterBacnetObj.ObjectToBind = bindingInfo
        Me.npeEnumRegisterWritePriority.ObjectToBind = bindingInfo

        Me.ogbEnumRegister.ObjectToBind = register
        ' Refreshes the enumeration editor after the group box is bound, so its displayed value
        ' matches the register against the newly loaded items.
        Me.epeEnum.RefreshValue()

        ' Default values are loaded for the enumeration the register currently points to.
        LoadEnumRegisterDefaultValues(register.EnumerationValue.Value)
    End Sub

    Private Sub RefreshIconsEnumeration(iconRegister As Model.Configuration.Common.SmartVueEnumRegister)
        ' Layout is suspended while rows are rebuilt and resumed only after the selection is
        ' cleared.
        Win.Controls.LayoutLogic.SuspendLayout(Me.dgvIconMembers)
        Dim enumMembers As Dictionary(Of Long, String) = [Shared].Tools.EnumTools.GetEnumMembersUsingDescription(iconRegister.IconType)
        ' Offset and the selectable-icon count give an inclusive window of member positions. For
        ' example, Offset 3 with 4 selectable icons gives positions 3 to 6.
        Dim firstValue As Integer = iconRegister.Offset.Value
        Dim lastValue As Integer = firstValue + iconRegister.GetNumberOfSelectableIcons() - 1
        Me.dgvIconMembers.Rows.Clear()
        Dim index As Integer = 0
        For Each enumeration As KeyValuePair(Of Long, String) In enumMembers
            ' index is the member's position in the dictionary's enumeration order, not its key.
            ' An Offset of 0 shows every member.
            If firstValue = 0 OrElse (index >= firstValue AndAlso index <= lastValue) Then
                ' The displayed value is rebased from the key. For example, key 1005 with Offset 3
                ' and StartBaseIcon 1 gives 1005 - 3 - 1000 + 1 = 3. CInt throws if the result
                ' leaves the Integer range.
                Dim val As Integer = CInt(enumeration.Key - firstValue - 1000L + iconRegister.StartBaseIcon.Value)
                Me.dgvIconMembers.Rows.Add(New Object() {val, enumeration.Value})
            End If
            index += 1
        Next

        Me.dgvIconMembers.ClearSelection()
        Win.Controls.LayoutLogic.ResumeLayout(Me.dgvIconMembers)
    End Sub

    ''' <summary>
    ''' nodeKey chooses which registers are listed. An unrecognised key leaves the list empty and
    ''' the format string empty, so the caption becomes empty.
    ''' </summary>
    Private Sub InitializeAllRegistersView(nodeKey As String)
        Dim registerList As New List(Of Model.Configuration.Common.SmartVueRegister)
        Dim count As String = String.Empty

        Select Case nodeKey
            Case "Registers"
                count = "Value List ({0})"
                For Each register As Model.Configuration.Common.SmartVueRegister In Me.m_SceneManager.GetAllRegisters
                    If register.IsVisibleToUser Then
                        ' The combined list keeps only standard and shared registers, and hidden
                        ' registers are skipped in every case.
                        If register.Section = Model.Configuration.Common.SmartVueRegisterSection.StandardRegisters OrElse register.Section = Model.Configuration.Common.SmartVueRegisterSection.SharedRegisters Then
                            registerList.Add(register)
                        End If
                    End If
                Next
            Case "StandardRegisters"
                count = "Local Value List ({0})"
                For Each register As Model.Configuration.Common.SmartVueRegister In Me.m_SceneManager.StandardRegisters
                    If register.IsVisibleToUser Then
                        registerList.Add(register)
                    End If
                Next
            Case "SharedRegisters"
                count = "Global Value List ({0})"
                For Each register As Model.Configuration.Common.SmartVueRegister In Me.m_SceneManager.SharedRegisters
                    If register.IsVisibleToUser Then
                        registerList.Add(register)
                    End If
                Next
        End Select

        Me.utabMain.SelectedTab = Me.utabAllRegisters.Tab
        Me.gbAllRegisters.Text = String.Format(count, registerList.Count)
        Me.dgvAllRegisters.Rows.Clear()
        For Each register As Model.Configuration.Common.SmartVueRegister In registerList
            Dim bindingInfo As Model.Configuration.IP.SmartVueBindingInfo = Nothing
            ' Registers in any other section get no binding, so their binding column stays empty.
            If register.Section = Model.Configuration.Common.SmartVueRegisterSection.StandardRegisters Then
                bindingInfo = Model.Configuration.IP.SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.RegisterBindings, register)
            ElseIf register.Section = Model.Configuration.Common.SmartVueRegisterSection.SharedRegisters Then
                bindingInfo = Model.Configuration.IP.SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.Config.RegisterBindings, register)
            End If

            Dim bindingText As String = String.Empty
            If bindingInfo IsNot Nothing Then
                Dim bindingObjectIdentifier As String = bindingInfo.GetResourceNameFromObjectIdentifier(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager)
                Dim bindingObject As Model.Configuration.IP.BacnetIPObjectResource = bindingInfo.GetResourceFromObjectIdentifier(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager)
                ' The identifier name is shown whether or not it resolves to an actual object.
                ' When it does not resolve, the name is shown only if it is non-empty.
                If bindingObject IsNot Nothing Then
                    bindingText = bindingObjectIdentifier
                ElseIf bindingObject Is Nothing AndAlso Not String.IsNullOrEmpty(bindingObjectIdentifier) Then
                    bindingText = bindingObjectIdentifier
                End If
            End If

            ' GetIndex(True) is shown one-based. The row's Tag is set right after Add by
            ' addressing the last row.
            Me.dgvAllRegisters.Rows.Add(New Object() {register.GetIndex(True) + 1, register.Name.Value, bindingText})
            Me.dgvAllRegisters.Rows(Me.dgvAllRegisters.Rows.Count - 1).Tag = register
        Next
        Me.dgvAllRegisters.ClearSelection()
    End Sub

    ''' <summary>
    ''' Lists every condition except default ones. The caption count covers only the rows actually
    ''' added, which starts at 0 when nothing is shown.
    ''' </summary>
    Private Sub InitializeAllConditionsView()
        Dim count As Integer

        Me.utabMain.SelectedTab = Me.utabAllConditions.Tab
        Me.dgvAllConditions.Rows.Clear()
        For Each condition As Model.Configuration.Common.SmartVueCondition In Me.m_SceneManager.Conditions
            If Not condition.IsDefaultCondition Then
                Me.dgvAllConditions.Rows.Add(New Object() {condition.Index + 1, condition.Name.Value})
                Me.dgvAllConditions.Rows(Me.dgvAllConditions.Rows.Count - 1).Tag = condition
                count += 1
            End If
        Next
        Me.dgvAllConditions.ClearSelection()
        Me.gbAllConditions.Text = $"Condition List ({count})"
    End Sub

    Private Sub InitializeAllEnumerationsView()
        Me.utabMain.SelectedTab = Me.utabAllEnumerations.Tab
        Me.dgvAllEnumerations.Rows.Clear()
        For Each enumeration As Model.Configuration.Common.SmartVueEnumeration In Me.m_SceneManager.Enumerations
            ' The columns are the name, the number of members, and a comma-separated list of the
            ' register names linked to that enumeration.
            Me.dgvAllEnumerations.Rows.Add(New Object() {enumeration.Name.Value, enumeration.Members.Count, String.Join(", ", enumeration.GetRegisterNamesLinkedToEnumeration.ToArray())})
            Me.dgvAllEnumerations.Rows(Me.dgvAllEnumerations.Rows.Count - 1).Tag = enumeration
        Next
        Me.dgvAllEnumerations.ClearSelection()
        ' Every enumeration gets a row, so the caption count equals the row count.
        Me.gbAllEnumerations.Text = $"Enumeration List ({Me.m_SceneManager.Enumerations.Count})"
    End Sub

    ''' <summary>
    ''' Also selects the CompilationErrors node in the menu tree. It needs m_CompilationOutput to
    ''' have been set by CompileEntities.
    ''' </summary>
    Friend Overloads Sub InitializeErrorsView()
        Me.utwMenu.Nodes("CompilationErrors").Selected = True
        Me.utabMain.SelectedTab = Me.utabCompilationErrors.Tab
        ' The caption shows the fatal-error count even when compilation did not fail and no rows
        ' are added.
        Me.gbErrorList.Text = $"Error List ({Me.m_CompilationOutput.NumberOfFatalErrors})"
        Me.dgvCompilationErrors.Rows.Clear()
        If Me.m_CompilationOutput.CompilationFailed Then
            For Each compilationError As Model.Configuration.Common.SmartVueCompilationError In Me.m_CompilationOutput.Errors
                ' Only fatal errors get rows. The row Tag holds the entity in error, not the error
                ' object.
                If compilationError.Fatal Then
                    Me.dgvCompilationErrors.Rows.Add(New Object() {compilationError.EntityInError.Name.Value, compilationError.ErrorMessage})
                    Me.dgvCompilationErrors.Rows(Me.dgvCompilationErrors.Rows.Count - 1).Tag = compilationError.EntityInError
                End If
            Next
        End If
        Me.dgvCompilationErrors.ClearSelection()
    End Sub

    ''' <summary>
    ''' "Scenes" lists every scene, and the other keys filter by section. An unknown key gives an
    ''' empty grid and an empty caption.
    ''' </summary>
    Private Sub InitializeAllScenesView(nodeKey As String)
        Dim sceneList As New List(Of Model.Configuration.Common.SmartVueScene)
        Dim count As String = String.Empty

        Select Case nodeKey
            Case "Scenes"
                count = "Scene List ({0})"
                sceneList.AddRange(Me.m_SceneManager.GetAllScenes)
            Case "MainRollingScenes"
                count = "Main Rolling Scene List ({0})"
                For Each scene As Model.Configuration.Common.SmartVueScene In Me.m_SceneManager.GetAllScenes
                    If scene.Section = Model.Configuration.Common.SmartVueSceneSection.MainRollingScenes Then
                        sceneList.Add(scene)
                    End If
                Next
            Case "QuickEditScenes"
                count = "Quick Edit Scene List ({0})"
                For Each scene As Model.Configuration.Common.SmartVueScene In Me.m_SceneManager.GetAllScenes
                    If scene.Section = Model.Configuration.Common.SmartVueSceneSection.QuickEdit Then
                        sceneList.Add(scene)
                    End If
                Next
            Case "MenuScenes"
                count = "Menu Scene List ({0})"
                For Each scene As Model.Configuration.Common.SmartVueScene In Me.m_SceneManager.GetAllScenes
                    If scene.Section = Model.Configuration.Common.SmartVueSceneSection.MenuScenes Then
                        sceneList.Add(scene)
                    End If
                Next
            Case "AdvancedMenuScenes"
                count = "Advanced Menu Scene List ({0})"
                For Each scene As Model.Configuration.Common.SmartVueScene In Me.m_SceneManager.GetAllScenes
                    If scene.Section = Model.Configuration.Common.SmartVueSceneSection.AdvancedMenuScenes Then
                        sceneList.Add(scene)
                    End If
                Next
        End Select

        Me.utabMain.SelectedTab = Me.utabAllScenes.Tab
        Me.dgvAllScenes.Rows.Clear()
        For Each scene As Model.Configuration.Common.SmartVueScene In sceneList
            ' The second column shows the description text of the scene's SceneFunction value
            ' rather than its raw name.
            Me.dgvAllScenes.Rows.Add(New Object() {scene.Name.Value, [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(Model.Configuration.Common.SmartVueSceneFunction), scene.SceneFunction.Value)})
            Me.dgvAllScenes.Rows(Me.dgvAllScenes.Rows.Count - 1).Tag = scene
        Next
        Me.dgvAllScenes.ClearSelection()
        Me.gbAllScenes.Text = String.Format(count, sceneList.Count)
    End Sub

    Private Sub CompileEntities()
        ' Compiles the scenes against the shared Config. The output is then passed to both binding
        ' sets, so it must exist before either CompileRegisterBindings call.
        Me.m_CompilationOutput = Me.m_SceneManager.Compile(Me.m_Resource.Config)
        Me.m_Resource.CompileRegisterBindings(Me.m_CompilationOutput)
        Me.m_Resource.Config.CompileRegisterBindings(Me.m_CompilationOutput)
        Me.utwMenu.BeginUpdate()
        ' The error node is visible only when compilation failed, so errors from a successful
        ' compile stay hidden.
        Me.utwMenu.Nodes("CompilationErrors").Visible = Me.m_CompilationOutput.CompilationFailed
        Me.utwMenu.EndUpdate()
    End Sub

    ''' <summary>
    ''' The configuration is reset and the configurator rebuilt between BeginUpdate and EndUpdate,
    ''' so the menu tree redraws once at the end.
    ''' </summary>
    Public Sub ResetConfiguration()
        Me.utwMenu.BeginUpdate()
        Me.Resource.Config.ResetConfiguration()
        InitializeConfigurator()
        Me.utwMenu.EndUpdate()
    End Sub

    ''' <summary>
    ''' Unlike the grid view, this list includes the default conditions. RefreshValue lets the
    ''' editor match its current value against the new items.
    ''' </summary>
    Private Sub LoadConditions(editor As Network.Win.EnumPropertyEditor)
        editor.CustomEnumItems.Clear()

        For Each condition As Model.Configuration.Common.SmartVueCondition In Me.m_SceneManager.Conditions
            Dim sceneVoice As New Network.Win.CustomEnumItem(condition)
            sceneVoice.DisplayMode = Network.Win.CustomEnumDisplayMode.CustomName
            editor.CustomEnumItems.Add(sceneVoice)
        Next

        editor.RefreshValue()
    End Sub

    ''' <summary>
    ''' Keeps registers that are not default registers, are visible, and whose type is registerType
    ''' or derives from it. For SmartVueEnumRegister itself, a register is kept only when its icon
    ''' flag equals includeIconEnumRegisters.
    ''' </summary>
    Private Sub LoadRegisters(editor As Network.Win.EnumPropertyEditor, registerType As Type, includeIconEnumRegisters As Boolean)
        editor.CustomEnumItems.Clear()

        For Each register As Model.Configuration.Common.SmartVueRegister In Me.m_SceneManager.GetAllRegisters
            If Not register.IsDefaultRegister AndAlso register.IsVisibleToUser AndAlso registerType.IsAssignableFrom(register.GetType) Then
                ' The cast only runs when registerType is SmartVueEnumRegister, and the
                ' IsAssignableFrom test has already passed for that type.
                If registerType IsNot GetType(Model.Configuration.Common.SmartVueEnumRegister) OrElse CType(register, Model.Configuration.Common.SmartVueEnumRegister).IsIconRegister = includeIconEnumRegisters Then
                    Dim registerVoice As New Network.Win.CustomEnumItem(register)
                    registerVoice.DisplayMode = Network.Win.CustomEnumDisplayMode.CustomName
                    editor.CustomEnumItems.Add(registerVoice)
                End If
            End If
        Next

        'Special case for DelayRegisters
        If registerType Is GetType(Model.Configuration.Common.SmartVueDelayRegister) Then
            'Add separator
            If editor.CustomEnumItems.Count > 0 Then
                ' The separator is a dash string whose length equals the editor width. It carries
                ' value -1 and is added only when at least one register precedes it.
                Dim sepText As String = New String("-"c, editor.EditingControlWidth).ToString
                editor.CustomEnumItems.Add(New Network.Win.CustomEnumItem(-1, sepText, sepText, New Model.Configuration.Common.SmartVueValueHolder(-1)))
            End If

            'Add special option
            Dim specialRegisterVoice As New Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(9))
            specialRegisterVoice.DisplayMode = Network.Win.CustomEnumDisplayMode.CustomName
            editor.CustomEnumItems.Add(specialRegisterVoice)

            'Add Date options
            Dim dateText As String
            ' The date and time options are added only when the first selected menu node holds a
            ' scene whose function is MainRolling.
            If utwMenu.SelectedNodes.Count > 0 AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is Model.Configuration.Common.SmartVueScene AndAlso CType(utwMenu.SelectedNodes(0).Tag, Model.Configuration.Common.SmartVueScene).SceneFunction.Value = Model.Configuration.Common.SmartVueSceneFunction.MainRolling Then

                dateText = [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(Model.Configuration.Common.SmartVueDateTimeFormat), Model.Configuration.Common.SmartVueDateTimeFormat.Year)
                editor.CustomEnumItems.Add(New Network.Win.CustomEnumItem(3, dateText, dateText, New Model.Configuration.Common.SmartVueValueHolder(Model.Configuration.Common.SmartVueDateTimeFormat.Year)))

                dateText = [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(Model.Configuration.Common.SmartVueDateTimeFormat), Model.Configuration.Common.SmartVueDateTimeFormat.Time)
                editor.CustomEnumItems.Add(New Network.Win.CustomEnumItem(5, dateText, dateText, New Model.Configuration.Common.SmartVueValueHolder(Model.Configuration.Common.SmartVueDateTimeFormat.Time)))

                dateText = [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(Model.Configuration.Common.SmartVueDateTimeFormat), Model.Configuration.Common.SmartVueDateTimeFormat.[Date])
                editor.CustomEnumItems.Add(New Network.Win.CustomEnumItem(6, dateText, dateText, New Model.Configuration.Common.SmartVueValueHolder(Model.Configuration.Common.SmartVueDateTimeFormat.[Date])))
            End If

            'Add Text option
            editor.CustomEnumItems.Add(New Network.Win.CustomEnumItem(0, "Text", "Text", New Model.Configuration.Common.SmartVueValueHolder(Model.Configuration.Common.SmartVueDateTimeFormat.Text)))
        End If

        editor.RefreshValue()
    End Sub

    ''' <summary>
    ''' Builds the list of BACnet objects a register can bind to, sorted and headed by a "Disabled"
    ''' entry. Each entry's value is the object identifier as UInt32 and its label is the object
    ''' name.
    ''' </summary>
    Private Sub LoadBacnetObjects(editor As Network.Win.EnumPropertyEditor)
        editor.CustomEnumItems.Clear()

        Dim resources As New List(Of Model.Configuration.ResourceUsageInfo)
        ' The analog, binary, multi-state value and hardware input resources are taken from the
        ' resource manager, all four requested with the same True argument.
        resources.AddRange(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.GetResources(GetType(Model.Configuration.IP.BacnetIPAnalogValueResource), True))
        resources.AddRange(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.GetResources(GetType(Model.Configuration.IP.BacnetIPBinaryValueResource), True))
        resources.AddRange(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.GetResources(GetType(Model.Configuration.IP.BacnetIPMultiStateValueResource), True))
        resources.AddRange(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.GetResources(GetType(Model.Configuration.IP.BacnetIPHardwareInputResource), True))
        ' VAV resources are added as inactive instances only when the device platform supports
        ' them. When the actuator command is supported, the actuator position is added with it.
        If CType(Me.Resource, Model.Configuration.ResourceUsageInfo).DevicePlatform.IsResourceSupported(GetType(Model.Configuration.IP.BacnetIPVavDiffPressureResource)) Then

            resources.Add(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(Model.Configuration.IP.BacnetIPVavDiffPressureResource), 0))
        End If
        If CType(Me.Resource, Model.Configuration.ResourceUsageInfo).DevicePlatform.IsResourceSupported(GetType(Model.Configuration.IP.BacnetIPVavActuatorCommandResource)) Then
            resources.Add(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(Model.Configuration.IP.BacnetIPVavActuatorCommandResource), 0))
            resources.Add(CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(Model.Configuration.IP.BacnetIPVavActuatorPositionResource), 0))
        End If
        For Each res As Model.Configuration.IP.BacnetIPHardwareOutputResource In CType(Me.Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.GetResources(GetType(Model.Configuration.IP.BacnetIPHardwareOutputResource), True)
            ' Pulse-width-modulated outputs are excluded here. Outputs whose signal type is
            ' NotAvailable are excluded in the loop below.
            If res.SignalType.Value <> Model.Configuration.IP.BacnetIPOutputSignalType.PulseWidthModulation Then
                resources.Add(res)

            End If
        Next
        For Each resourceInfo As Model.Configuration.ResourceUsageInfo In resources
            ' Hardware inputs read as thermistors are left out. Every other resource passes this
            ' test.
            If TypeOf resourceInfo IsNot Model.Configuration.IP.BacnetIPHardwareInputResource OrElse CType(resourceInfo, Model.Configuration.IP.BacnetIPHardwareInputResource).SignalInterpretation.Value <> Model.Configuration.IP.BacnetIPInputSignalInterpretation.Thermistor Then
                If TypeOf resourceInfo IsNot Model.Configuration.IP.BacnetIPHardwareOutputResource OrElse CType(resourceInfo, Model.Configuration.IP.BacnetIPHardwareOutputResource).SignalType.Value <> Model.Configuration.IP.BacnetIPOutputSignalType.NotAvailable Then

                    ' Only resources that are BACnet object resources become items. Anything else
                    ' that was gathered is skipped.
                    If TypeOf resourceInfo Is Model.Configuration.IP.BacnetIPObjectResource Then
                        Dim bacnetObj As Model.Configuration.IP.BacnetIPObjectResource = CType(resourceInfo, Model.Configuration.IP.BacnetIPObjectResource)
                        editor.CustomEnumItems.Add(New Network.Win.CustomEnumItem(bacnetObj.GetObjectIdentifier.ToUInt32, bacnetObj.ObjectName.Value, bacnetObj.ObjectName.Value))
                    End If
                End If
            End If
        Next

        editor.CustomEnumItems.Sort(AddressOf SortBacnetObjects)
        ' 4294967295 is UInt32.MaxValue, kept separate from real identifiers. It is inserted after
        ' sorting so that it always stays first.
        Dim disableObject As New Network.Win.CustomEnumItem(4294967295, "Disabled", "Disabled")
        editor.CustomEnumItems.Insert(0, disableObject)
        editor.RefreshValue()
    End Sub

    ''' <summary>
    ''' Tries numbered names from 1 upward until the scene manager has no entity of that kind with
    ''' the name. For example, if "New Value 1" and "New Value 2" exist, a register becomes "New
    ''' Value 3".
    ''' </summary>
    Private Sub SetUniqueName(entity As Model.Configuration.Common.ISmartVueEntity)
        Dim count As Integer = 1

        While True
            Select Case True
                Case TypeOf entity Is Model.Configuration.Common.SmartVueRegister
                    If Me.m_SceneManager.GetRegister(String.Format("New Value {0}", count)) Is Nothing Then
                        entity.Name.Value = $"New Value {count}"
                        Exit While
                    End If
                Case TypeOf entity Is Model.Configuration.Common.SmartVueCondition
                    If Me.m_SceneManager.GetCondition(String.Format("New Condition {0}", count)) Is Nothing Then
                        entity.Name.Value = $"New Condition {count}"
                        Exit While
                    End If
                Case TypeOf entity Is Model.Configuration.Common.SmartVueEnumeration
                    If Me.m_SceneManager.GetEnumeration(String.Format("New Enumeration {0}", count)) Is Nothing Then
                        entity.Name.Value = $"New Enumeration {count}"
                        Exit While
                    End If
                ' Entity types other than registers, conditions and enumerations leave the loop
                ' without their name being changed.
                Case Else
                    Exit While
            End Select
            count += 1
        End While
    End Sub

    ''' <summary>
    ''' The binding is looked up in the resource's own bindings for standard registers and in
    ''' Config's bindings for shared registers. It returns Nothing for any other section.
    ''' </summary>
    Private Function GetRegisterBindingInfo(register As Model.Configuration.Common.SmartVueRegister) As Model.Configuration.IP.SmartVueBindingInfo
        If register.Section = Model.Configuration.Common.SmartVueRegisterSection.StandardRegisters Then
            Return Model.Configuration.IP.SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.RegisterBindings, register)
        ElseIf register.Section = Model.Configuration.Common.SmartVueRegisterSection.SharedRegisters Then
            Return Model.Configuration.IP.SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.Config.RegisterBindings, register)
        End If

        Return Nothing
    End Function

End Class
