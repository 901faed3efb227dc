' Switches the configurator's tabs and editors to match the selected model item: a register,
' enumeration, condition, template, the shared options, or a scene of a given function. Each
' Initialize method selects a tab in utabMain or utabFunction and binds the item to a group box or
' property editor through ObjectToBind. Scene methods first fill drop-down editors through
' LoadRegisters and LoadConditions, then append fixed entries taken from m_SceneManager and call
' RefreshValue. The scene methods share one set of controls and set their visibility flags
' themselves, so a flag left unset keeps the state the previously shown scene gave it.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win

Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Partial Public Class IPSmartVueSceneConfigurator
   Inherits Braretix.Win.Controls.ScalableUserControl

   ''' <summary>
   ''' Initializes the register view depending of the type of the register.
   ''' </summary>
   ''' <param name="register">Register to initialize.</param>
   Private Sub InitializeRegisterView(ByVal register As SmartVueRegister)
      ' Dispatches on the register's declared Type and casts to the matching subclass; if Type and
      ' the object's runtime class disagree, CType throws InvalidCastException. A type value with
      ' no Case here leaves the current view unchanged.
      Select Case register.Type.Value

         Case SmartVueRegisterType.Value
            Me.InitializeValueRegisterControls(CType(register, SmartVueValueRegister))
         Case SmartVueRegisterType.Enumeration
            Me.InitializeEnumerationRegisterControls(CType(register, SmartVueEnumRegister))
         Case SmartVueRegisterType.EnumValidityBitField
            Me.InitializeValidityBitFieldRegisterControls(CType(register, SmartVueValidityBitRegister))
         Case SmartVueRegisterType.Delay
            Me.InitializeDelayRegisterControls(CType(register, SmartVueDelayRegister))
      End Select
   End Sub

   ''' <summary>
   ''' Initializes the enumeration view.
   ''' </summary>
   ''' <param name="enum">Enumeration to initialize.</param>
   Private Sub InitializeEnumerationView(ByVal [enum] As SmartVueEnumeration)
      ' Layout is suspended while every grid cell is rewritten so the grid does not re-lay itself
      ' out per cell; ResumeLayout at the end restores it.
      Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me.dgvEnumMembers)

      ' Member values are consecutive from StartBase. For example, StartBase 5, members A and B,
      ' and a 4-row grid give rows 5/A and 6/B, with rows 2 and 3 blanked.
      Dim baseValue As Integer = [enum].StartBase.Value
      ' The loop runs over the grid's existing rows, not over the members, so members beyond the
      ' row count are not shown.
      For i As Integer = 0 To Me.dgvEnumMembers.Rows.Count - 1
         If i < [enum].Members.Count Then
            Me.dgvEnumMembers.Rows(i).Cells("MemberValue").Value = baseValue
            Me.dgvEnumMembers.Rows(i).Cells("MemberName").Value = [enum].Members(i)
         Else
            Me.dgvEnumMembers.Rows(i).Cells("MemberValue").Value = String.Empty
            Me.dgvEnumMembers.Rows(i).Cells("MemberName").Value = String.Empty
         End If
         ' The counter also advances on blank rows; it is only read while i is still within the
         ' member list.
         baseValue += 1
      Next

      Me.utabMain.SelectedTab = Me.utabEnumerations.Tab

      ' The enumeration is bound after the grid is filled, so the group box shows the same object
      ' whose members were just listed.
      Me.ogbEnumeration.ObjectToBind = [enum]

      Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me.dgvEnumMembers)
   End Sub

   ''' <summary>
   ''' Initializes the condition view.
   ''' </summary>
   ''' <param name="condition">Condition to initialize.</param>
   Private Sub InitializeConditionView(ByVal condition As SmartVueCondition)
      Me.utabMain.SelectedTab = Me.utabConditions.Tab
      Me.ogbConditions.ObjectToBind = condition
   End Sub

   ''' <summary>
   ''' Initializes the template view.
   ''' </summary>
   ''' <param name="template">Template to initialize.</param>
   Private Sub InitializeTemplateView(ByVal template As SmartVueTemplate)
      ' Only the compilation errors tab is selected; nothing is bound to the template here.
      Me.utabMain.SelectedTab = Me.utabCompilationErrors.Tab
   End Sub

   ''' <summary>
   ''' Initializes the shared options view.
   ''' </summary>
   ''' <param name="resource">Resource to initialize.</param>
   Private Sub InitializeSharedOptionsView(ByVal resource As IPSmartVueSceneConfigurationResource)
      Me.utabMain.SelectedTab = Me.utabGeneralOptions.Tab
      Me.ogbGeneralOptions.ObjectToBind = resource
   End Sub

   ''' <summary>
   ''' Initializes the Normal Display controls.
   ''' </summary>
   ''' <param name="scene">Scene to initialize.</param>
   Private Sub InitializeControlsInNormalDisplay(ByVal scene As SmartVueScene)
      ' Plain display scenes use the shared display/edit tab, so the controls on it are hidden or
      ' shown below to fit this function.
      Me.utabFunction.SelectedTab = Me.utabDisplayOrEdit.Tab

      Me.LoadRegisters(Me.epeTextSection, GetType(SmartVueDelayRegister), False)
      Me.LoadRegisters(Me.epeSceneRegisters, GetType(SmartVueValueRegister), False)
      Me.LoadConditions(Me.epeConditions)

      ' "No values" is inserted at index 0, ahead of the loaded value registers, so it is the
      ' first choice; its value holder carries 0.
      Me.epeSceneRegisters.CustomEnumItems.Insert(0, New Braretix.Network.Win.CustomEnumItem(0.0, "No values", "No values", New Braretix.Gpl.Model.Configuration.Common.SmartVueValueHolder(0)))
      ' Each display type adds one fixed register, DefaultRegisters(0), (1) or (2). The calibrate
      ' scenes in InitializeControlsInEditDisplay use the same indices, so the display and
      ' calibrate scenes for one quantity offer the same entry.
      If scene.SceneType = SmartVueSceneType.DisplaySpaceTemperature Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(0))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSceneRegisters.CustomEnumItems.Add(item)
         Me.ogbSceneParameters.Text = "Display Space Temp Scene"
      ElseIf scene.SceneType = SmartVueSceneType.DisplayRelativeHumidity Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(1))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSceneRegisters.CustomEnumItems.Add(item)
         Me.ogbSceneParameters.Text = "Display Relative Humidity Scene"
      ElseIf scene.SceneType = SmartVueSceneType.DisplayCO2 Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(2))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSceneRegisters.CustomEnumItems.Add(item)
         Me.ogbSceneParameters.Text = "Display CO2 Scene"
      Else
         Me.ogbSceneParameters.Text = "Display Scene"
      End If
      ' RefreshValue runs after all custom items are added so the editor resolves its current
      ' value against the complete list.
      Me.epeSceneRegisters.RefreshValue()

      ' Only NormalScene lets the user pick the register; every other type shows it in Label mode.
      ' IIf returns Object, hence the CType back to the display mode enum.
      Me.epeSceneRegisters.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.NormalScene, Braretix.Network.Win.PropertyEditorDisplayMode.Standard, Braretix.Network.Win.PropertyEditorDisplayMode.Label), Braretix.Network.Win.PropertyEditorDisplayMode)

      ' Edit-only controls (text editor, real-time edit, allow null, edited register, increment,
      ' limits) are hidden because a display scene does not change a value.
      Me.tpeSceneRegisters.ProgrammerVisible = False
      Me.bpeEditRealTime.ProgrammerVisible = False
      Me.lblEditRealTime.Visible = False

      Me.bpeAllowNull.ProgrammerVisible = False
      Me.lblAllowNull.Visible = False

      Me.epeSceneRegisters.ProgrammerVisible = True
      Me.epeEditedSceneRegisters.ProgrammerVisible = False
      Me.epeDecimals.ProgrammerVisible = True
      Me.epeIncrement.ProgrammerVisible = False

      Me.pnlLimits.ProgrammerVisible = False
   End Sub

   ''' <summary>
   ''' Initializes the Edit Display controls.
   ''' </summary>
   ''' <param name="scene">Scene to initialize.</param>
   Private Sub InitializeControlsInEditDisplay(ByVal scene As SmartVueScene)
      Me.utabFunction.SelectedTab = Me.utabDisplayOrEdit.Tab
      ' The title is set from the function first and is replaced further down for the MAC address
      ' and calibrate types.
      If scene.SceneFunction.Value = SmartVueSceneFunction.EditWithUpAndDown Then
         Me.ogbSceneParameters.Text = "Edit Scene"
      Else
         Me.ogbSceneParameters.Text = "Display and Edit Scene"
      End If
      Me.LoadRegisters(Me.epeTextSection, GetType(SmartVueDelayRegister), False)
      Me.LoadRegisters(Me.epeSceneRegisters, GetType(SmartVueValueRegister), False)
      ' The edited-register list is always loaded but shown only for DisplayEditWithUpAndDown, as
      ' set further down.
      Me.LoadRegisters(Me.epeEditedSceneRegisters, GetType(SmartVueValueRegister), False)
      Me.LoadConditions(Me.epeConditions)

      ' The same DefaultRegisters(8) item instance is appended to both the shown and the edited
      ' register editors, and each is refreshed after its add.
      If scene.SceneType = SmartVueSceneType.EditMacAddress Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(8))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSceneRegisters.CustomEnumItems.Add(item)
         Me.epeSceneRegisters.RefreshValue()
         Me.epeEditedSceneRegisters.CustomEnumItems.Add(item)
         Me.epeEditedSceneRegisters.RefreshValue()

         Me.ogbSceneParameters.Text = "Edit MAC Address Scene"

      ElseIf scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(0))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSceneRegisters.CustomEnumItems.Add(item)
         Me.epeSceneRegisters.RefreshValue()
         Me.ogbSceneParameters.Text = "Calibrate Space Temp Scene"
      ElseIf scene.SceneType = SmartVueSceneType.CalibrateHumidity Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(1))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSceneRegisters.CustomEnumItems.Add(item)
         Me.epeSceneRegisters.RefreshValue()
         Me.ogbSceneParameters.Text = "Calibrate Humidity Scene"
      ElseIf scene.SceneType = SmartVueSceneType.CalibrateCO2 Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(2))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSceneRegisters.CustomEnumItems.Add(item)
         Me.epeSceneRegisters.RefreshValue()
         Me.ogbSceneParameters.Text = "Calibrate CO2 Scene"
      End If

      ' As in the display case, both register editors are selectable only for NormalScene and
      ' shown in Label mode otherwise.
      Me.epeSceneRegisters.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.NormalScene, Braretix.Network.Win.PropertyEditorDisplayMode.Standard, Braretix.Network.Win.PropertyEditorDisplayMode.Label), Braretix.Network.Win.PropertyEditorDisplayMode)
      Me.epeEditedSceneRegisters.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.NormalScene, Braretix.Network.Win.PropertyEditorDisplayMode.Standard, Braretix.Network.Win.PropertyEditorDisplayMode.Label), Braretix.Network.Win.PropertyEditorDisplayMode)
      Me.epeEditedSceneRegisters.ProgrammerVisible = (scene.SceneFunction.Value = SmartVueSceneFunction.DisplayEditWithUpAndDown)

      Me.tpeSceneRegisters.ProgrammerVisible = False
      ' IIf(cond, False, True) equals Not cond: real-time edit is hidden only for the three
      ' calibrate types.
      Me.bpeEditRealTime.ProgrammerVisible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2, False, True), Boolean)
      Me.lblEditRealTime.Visible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2, False, True), Boolean)

      ' Allow null is hidden for the calibrate types and also for EditMacAddress.
      Me.bpeAllowNull.ProgrammerVisible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.EditMacAddress, False, True), Boolean)
      Me.lblAllowNull.Visible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.EditMacAddress, False, True), Boolean)

      Me.epeSceneRegisters.ProgrammerVisible = True
      ' The comparison uses Is, so it is by reference. Decimals are hidden when the scene value is
      ' the DefaultRegisters(8) entry, the one offered for EditMacAddress scenes. Visible is set
      ' here, while the other scene methods set epeDecimals.ProgrammerVisible.
      Me.epeDecimals.Visible = Not (scene.SceneValue.Value Is Me.m_SceneManager.DefaultRegisters(8))
      ' Increment is hidden for the DefaultRegisters(8) entry and also whenever Precision is 7.
      Me.epeIncrement.Visible = scene.SceneValue.Value IsNot Me.m_SceneManager.DefaultRegisters(8) AndAlso Not (scene.Precision.Value = 7)
      ' Limits are hidden for the DefaultRegisters(8) entry and for DefaultRegisters(1), the entry
      ' offered for humidity scenes. A scene bound to DefaultRegisters(0) therefore shows them.
      Me.pnlLimits.ProgrammerVisible = scene.SceneValue.Value IsNot Me.m_SceneManager.DefaultRegisters(8) AndAlso Not (scene.SceneValue.Value Is Me.m_SceneManager.DefaultRegisters(1))
      ' The limit text is recomputed only when the panel is shown and at least one of the low and
      ' high limits is enabled.
      If pnlLimits.ProgrammerVisible = True Then
         If scene.EnableLowLimit.Value = True OrElse scene.EnableHighLimit.Value = True Then
            scene.UpdateTextLimitsValue()
         End If
      End If

      ' The increment labels are refreshed only while the increment editor is visible.
      If Me.epeIncrement.Visible = True Then
         Me.UpdateIncrementValueLabels()
      End If
   End Sub

   ''' <summary>
   ''' Initializes the Advanced Settings controls.
   ''' </summary>
   ''' <param name="scene">Scene to initialize.</param>
   Private Sub InitializeControlsInEditInternalConfiguration(ByVal scene As SmartVueScene)
      Me.utabFunction.SelectedTab = Me.utabDisplayOrEdit.Tab

      ' Each handled type binds a new GenericProperty(Of String) built from Nothing, an empty
      ' string and a caption to the text editor. Any other type keeps the previous title and
      ' binding.
      If scene.SceneType = SmartVueSceneType.AdjustContrast Then
         Me.ogbSceneParameters.Text = "Adjust Contrast Scene"
         Me.tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Contrast")
      ElseIf scene.SceneType = SmartVueSceneType.EditSubnetId Then
         Me.ogbSceneParameters.Text = "Edit Subnet ID Scene"
         Me.tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Subnet ID")
      ElseIf scene.SceneType = SmartVueSceneType.AdjustMotionSensitivity Then
         Me.ogbSceneParameters.Text = "Adjust Motion Sensitivity Scene"
         Me.tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Motion Sensitivity")
      End If

      ' Only the text section and the conditions are loaded; these scenes use the text editor
      ' instead of a register list.
      Me.LoadRegisters(Me.epeTextSection, GetType(SmartVueDelayRegister), False)
      Me.LoadConditions(Me.epeConditions)

      ' The register editors, decimals, increment, limits and allow null are hidden, and real-time
      ' edit is shown, the opposite of the display case.
      Me.epeSceneRegisters.ProgrammerVisible = False
      Me.tpeSceneRegisters.ProgrammerVisible = True

      Me.epeEditedSceneRegisters.ProgrammerVisible = False
      Me.bpeEditRealTime.ProgrammerVisible = True
      Me.lblEditRealTime.Visible = True

      Me.bpeAllowNull.ProgrammerVisible = False
      Me.lblAllowNull.Visible = False

      Me.epeDecimals.ProgrammerVisible = False
      Me.epeIncrement.ProgrammerVisible = False

      Me.pnlLimits.ProgrammerVisible = False
   End Sub

   ''' <summary>
   ''' Initializes the password display controls.
   ''' </summary>
   Private Sub InitializeControlsInPasswordDisplay()
      ' Password scenes load only the text section register list; no conditions list is loaded.
      Me.utabFunction.SelectedTab = Me.utabPasswordValidation.Tab
      Me.ogbSceneParameters.Text = "Password Validation Scene"

      Me.LoadRegisters(Me.epePasswordTextSection, GetType(SmartVueDelayRegister), False)
   End Sub

   ''' <summary>
   ''' Initializes the String Enumeration display controls.
   ''' </summary>
   Private Sub InitializeControlsInStringEnumerationDisplay()
      Me.utabFunction.SelectedTab = Me.utabSelectStringEnum.Tab
      Me.ogbSceneParameters.Text = "String Enumeration Scene"

      ' String enumeration scenes choose among enumeration registers, so only SmartVueEnumRegister
      ' entries are requested.
      Me.LoadRegisters(Me.epeSelectStringRegisters, GetType(SmartVueEnumRegister), False)
      Me.LoadConditions(Me.epeStringEnumConditions)
   End Sub

   ''' <summary>
   ''' Initializes the hardware info display controls.
   ''' </summary>
   Private Sub InitializeControlsInHardwareInfoDisplay()
      Me.utabFunction.SelectedTab = Me.utabShowHardwareInfo.Tab
      Me.ogbSceneParameters.Text = "Hardware Info Scene"

      ' Hardware info scenes load conditions only; no register list is filled.
      Me.LoadConditions(Me.epeHardwareInfoConditions)
   End Sub

   ''' <summary>
   ''' Initializes the Change Value display controls.
   ''' </summary>
   Private Sub InitializeControlsInChangeRegisterDisplay()
      Me.utabFunction.SelectedTab = Me.utabChangeRegister.Tab
      Me.ogbSceneParameters.Text = "Change Value Scene"

      ' The base SmartVueRegister type is passed here, while the other scene methods pass a
      ' specific subclass.
      Me.LoadRegisters(Me.epeChangeRegisterValueRegisters, GetType(SmartVueRegister), False)
      Me.LoadConditions(Me.epeChangeRegisterConditions)
   End Sub

   ''' <summary>
   ''' Initializes the value enumeration display controls.
   ''' </summary>
   Private Sub InitializeControlsInValueEnumerationDisplay(ByVal scene As SmartVueScene)
      ' The title is not set before the branch below; each branch sets it.
      Me.utabFunction.SelectedTab = Me.utabSelectValueEnum.Tab

      Me.LoadRegisters(Me.epeValueEnumTextSection, GetType(SmartVueDelayRegister), False)
      Me.LoadRegisters(Me.epeSelectValueRegisters, GetType(SmartVueEnumRegister), False)
      Me.LoadConditions(Me.epeValueEnumConditions)

      ' Wireless commissioning appends fixed ConstantRegisters entries: (1) to the value register
      ' list and (2) to the text section list, refreshing each after its add.
      Dim isWirelessCommScene As Boolean = scene.SceneType = SmartVueSceneType.WirelessCommissioning
      If isWirelessCommScene Then
         Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.ConstantRegisters(1))
         item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeSelectValueRegisters.CustomEnumItems.Add(item)
         Me.epeSelectValueRegisters.RefreshValue()

         Dim item2 As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.ConstantRegisters(2))
         item2.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
         Me.epeValueEnumTextSection.CustomEnumItems.Add(item2)
         Me.epeValueEnumTextSection.RefreshValue()

         Me.ogbSceneParameters.Text = "Wireless Commissioning Scene"
      Else
         Me.ogbSceneParameters.Text = "Value Enumeration Scene"
      End If

      ' The string value filter panel is hidden for wireless commissioning and shown for other
      ' value enumeration scenes.
      opnlStringValueFilter.ProgrammerVisible = Not isWirelessCommScene

      ' For wireless commissioning the register is fixed, so the editor is shown in Label mode;
      ' other scenes keep it selectable.
      Me.epeSelectValueRegisters.DisplayMode = CType(IIf(isWirelessCommScene, Braretix.Network.Win.PropertyEditorDisplayMode.Label, Braretix.Network.Win.PropertyEditorDisplayMode.Standard), Braretix.Network.Win.PropertyEditorDisplayMode)

      ' Blink text and real-time edit are hidden for wireless commissioning, in both the editors
      ' and their labels.
      Me.bpeBlinkTextSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning
      Me.lblBlinkTextSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning
      Me.bpeEditRealTimeSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning
      Me.lblEditRealTimeSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning

      ' The text section is read-only for wireless commissioning, matching the register editor
      ' above.
      Me.epeValueEnumTextSection.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.WirelessCommissioning, Braretix.Network.Win.PropertyEditorDisplayMode.Label, Braretix.Network.Win.PropertyEditorDisplayMode.Standard), Braretix.Network.Win.PropertyEditorDisplayMode)
   End Sub

   ''' <summary>
   ''' Initializes the Edit Date or Time display controls.
   ''' </summary>
   ''' <param name="scene">Scene to initialize.</param>
   Private Sub InitializeControlsInEditDateTimeDisplay(ByVal scene As SmartVueScene)
      Me.utabFunction.SelectedTab = Me.utabEditDateTime.Tab
      Me.ogbSceneParameters.Text = "Edit Date or Time Scene"

      Me.LoadRegisters(Me.epeEditDateTimeTextSection, GetType(SmartVueDelayRegister), False)
      Me.LoadConditions(Me.epeEditDateTimeConditions)

      ' The DefaultRegisters(9) item is appended to the date/time register editor, which is not
      ' filled through LoadRegisters here, and then refreshed.
      Dim item As New Braretix.Network.Win.CustomEnumItem(Me.m_SceneManager.DefaultRegisters(9))
      item.DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.NumericValue
      Me.epeEditDateTimeRegisters.CustomEnumItems.Add(item)
      Me.epeEditDateTimeRegisters.RefreshValue()

      ' The time-sync labels are shown only when the device platform reports support for the
      ' "TimeSyncService" requirement.
      Dim supportTimeSyncService As Boolean = Resource.DevicePlatform.SupportsRequirement("TimeSyncService")
      Me.lblTimeSync.Visible = supportTimeSyncService
      Me.lblConfigureTimeSyncRecipient.Visible = supportTimeSyncService
   End Sub

   ''' <summary>
   ''' Initializes the Icon Enumeration display controls.
   ''' </summary>
   Private Sub InitializeControlsInGroupEnumerationDisplay()
      ' The title reads "Icon Enumeration Scene" for this group enumeration function.
      Me.utabFunction.SelectedTab = Me.utabSelectGroupEnum.Tab
      Me.ogbSceneParameters.Text = "Icon Enumeration Scene"

      Me.LoadRegisters(Me.epeGroupEnumTextSection, GetType(SmartVueDelayRegister), False)
      ' This is the only LoadRegisters call in this code that passes True as the third argument;
      ' every other call passes False.
      Me.LoadRegisters(Me.epeSelectIconRegisters, GetType(SmartVueEnumRegister), True)
      Me.LoadConditions(Me.epeIconEnumConditions)
   End Sub

   ''' <summary>
   ''' Initializes the Value Register controls.
   ''' </summary>
   ''' <param name="register">Register to initialize.</param>
   Private Sub InitializeValueRegisterControls(ByVal register As SmartVueValueRegister)
      ' Value registers get their own tab in utabMain, not a scene tab in utabFunction.
      Me.utabMain.SelectedTab = Me.utabValueRegister.Tab

      ' The unit list is built only while it is empty, so the SmartVueUnit descriptions are added
      ' on the first call and reused afterwards. Each enum key is converted to Double for the item
      ' value, and its description is used for both text fields.
      If Me.epeUnit.CustomEnumItems.Count = 0 Then
         For Each kvp As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueUnit))
            Me.epeUnit.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(CDbl(kvp.Key), kvp.Value, kvp.Value))
         Next
      End If

      ' BACnet objects are loaded into the editor before the binding info is bound to it.
      LoadBacnetObjects(Me.epeValueRegisterBacnetObj)

      ' One binding info instance is bound to both the BACnet object editor and the write priority
      ' editor, so both edit the same object. The register itself goes to the group box.
      Dim bindingInfo As SmartVueBindingInfo = Me.GetRegisterBindingInfo(register)
      Me.epeValueRegisterBacnetObj.ObjectToBind = bindingInfo
      Me.npeValueRegisterWritePriority.ObjectToBind = bindingInfo
      Me.ogbValueRegister.ObjectToBind = register
   End Sub

   ''' <summary>
   ''' Initializes the Validity Bit Field Register controls.
   ''' </summary>
   ''' <param name="register">Register to initialize.</param>
   Private Sub InitializeValidityBitFieldRegisterControls(ByVal register As SmartVueValidityBitRegister)
      ' Same sequence as the value register view, on the validity tab, without the unit list.
      Me.utabMain.SelectedTab = Me.utabValidityRegister.Tab

      LoadBacnetObjects(Me.epeValidityRegisterBacnetObj)
      Dim bindingInfo As SmartVueBindingInfo = Me.GetRegisterBindingInfo(register)
      Me.epeValidityRegisterBacnetObj.ObjectToBind = bindingInfo
      Me.npeValidityRegisterWritePriority.ObjectToBind = bindingInfo
      Me.ogbValidityRegister.ObjectToBind = register
   End Sub

   ''' <summary>
   ''' Initializes the delay register controls.
   ''' </summary>
   ''' <param name="register">Register to initialize.</param>
   Private Sub InitializeDelayRegisterControls(ByVal register As SmartVueDelayRegister)
      ' Same sequence as the value register view, on the delay tab, without the unit list.
      Me.utabMain.SelectedTab = Me.utabDelayRegister.Tab

      LoadBacnetObjects(Me.epeDelayRegisterBacnetObj)
      Dim bindingInfo As SmartVueBindingInfo = Me.GetRegisterBindingInfo(register)
      Me.epeDelayRegisterBacnetObj.ObjectToBind = bindingInfo
      Me.npeDelayRegisterWritePriority.ObjectToBind = bindingInfo
      Me.ogbDelayRegister.ObjectToBind = register
   End Sub


End Class
