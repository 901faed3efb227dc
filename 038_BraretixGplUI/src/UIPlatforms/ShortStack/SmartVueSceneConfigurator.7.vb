' Sets up the configurator's editing panels for whatever is selected: a template, a module input,
' the shared options, a scene (by its function and type) or a register (by its kind). Each method
' selects a page in utabMain or utabFunction, binds a model object to a group box, fills enum
' editors through LoadRegisters and LoadConditions, and shows or hides controls to suit the item.
' Scene and register setup draw their fixed registers and enumerations from m_SceneManager, using
' DefaultRegisters, ConstantRegisters and Enumerations. Wherever extra CustomEnumItems are
' appended to an editor, RefreshValue is called after the append, so the refresh runs against the
' complete item list.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls

Namespace UIPlatforms.ShortStack
    Partial Public Class SmartVueSceneConfigurator
        Inherits UserControl

#Region " Initialization "

        ''' <summary>
        ''' The template argument is not used here; the only effect is switching utabMain to the
        ''' compilation errors page.
        ''' </summary>
        Private Sub InitializeTemplateView(ByVal template As SmartVueTemplate)

            utabMain.SelectedTab = utabCompilationErrors.Tab

        End Sub

        ''' <summary>
        ''' The four recognised node keys differ only in the query string given to tpeInputName;
        ''' each binds the same resource to ogbInputProps and shows the input properties page. Any
        ''' other key matches no case, so the current view stays as it is.
        ''' </summary>
        Private Sub InitializeModuleOptionsView(ByVal resource As ShortStackSmartVueModuleResource, ByVal nodeKey As String)

            Select Case nodeKey

                Case "SpaceTempProps"
                    tpeInputName.ObjectQuery = "SpaceTempInputName"
                    ogbInputProps.ObjectToBind = resource
                    utabMain.SelectedTab = uTabInputProps.Tab

                Case "HumidityProps"
                    tpeInputName.ObjectQuery = "HumidityInputName"
                    ogbInputProps.ObjectToBind = resource
                    utabMain.SelectedTab = uTabInputProps.Tab

                Case "CO2Props"
                    tpeInputName.ObjectQuery = "CO2InputName"
                    ogbInputProps.ObjectToBind = resource
                    utabMain.SelectedTab = uTabInputProps.Tab

                Case "MotionProps"
                    tpeInputName.ObjectQuery = "MotionInputName"
                    ogbInputProps.ObjectToBind = resource
                    utabMain.SelectedTab = uTabInputProps.Tab

            End Select

        End Sub

        ''' <summary>
        ''' Shows the general options page and binds the shared resource to its group box, so edits
        ''' there go straight to that resource.
        ''' </summary>
        Private Sub InitializeSharedOptionsView(ByVal resource As SmartVueResource)

            utabMain.SelectedTab = utabGeneralOptions.Tab
            ogbGeneralOptions.ObjectToBind = resource

        End Sub


        ''' <summary>
        ''' Handles the adding of default datetime display member.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The <see cref="AddingEnumMemberEventArgs"/> instance containing the event data.</param>
        Private Sub OnAddingDefaultDatetimeDisplayMember(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeDefaultDatetimeDisplay.AddingEnumMember

            ' Filters the default date/time display list as it is built: for each member about to
            ' be added, the configuration is asked whether that numeric value is obsolete, and
            ' setting e.Cancel keeps it out of the editor. The second argument is passed as
            ' Nothing.
            Dim config As SmartVueResource = Resource.Config
            If config.IsGlobalDateTimePropertyObsolete(CInt(e.Item.NumericValue), Nothing) Then
                e.Cancel = True
            End If

        End Sub

#End Region

#Region " Scene Initialization "

        ''' <summary>
        ''' Prepares the page for a plain display scene: delay registers for the text section, value
        ''' registers for the displayed value, and the scene conditions, with every editing-related
        ''' control hidden afterwards.
        ''' </summary>
        Private Sub InitializeControlsInNormalDisplay(ByVal scene As SmartVueScene)

            utabFunction.SelectedTab = utabDisplayOrEdit.Tab

            LoadRegisters(Me.epeTextSection, GetType(SmartVueDelayRegister), False)
            LoadRegisters(Me.epeSceneRegisters, GetType(SmartVueValueRegister), False)
            LoadConditions(Me.epeConditions)

            ' Inserted at index 0 after the register list is loaded, so "No values" is always the
            ' first choice; it wraps a value holder built from 0.
            epeSceneRegisters.CustomEnumItems.Insert(0, New CustomEnumItem(0, "No values", "No values", New SmartVueValueHolder(0)))

            ' The three sensor display types each append their own default register (index 0, 1 or
            ' 2 of DefaultRegisters), shown by its custom name, and get a matching title. Every
            ' other type gets the generic "Display Scene" title and no extra item.
            If scene.SceneType = SmartVueSceneType.DisplaySpaceTemperature Then

                Dim currentSpaceTempDisplayRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(0))
                currentSpaceTempDisplayRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeSceneRegisters.CustomEnumItems.Add(currentSpaceTempDisplayRegister)
                ogbSceneParameters.Text = "Display Space Temp Scene"

            ElseIf scene.SceneType = SmartVueSceneType.DisplayRelativeHumidity Then

                Dim currentHumidityDisplayRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(1))
                currentHumidityDisplayRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeSceneRegisters.CustomEnumItems.Add(currentHumidityDisplayRegister)
                ogbSceneParameters.Text = "Display Relative Humidity Scene"

            ElseIf scene.SceneType = SmartVueSceneType.DisplayCO2 Then

                Dim currentCo2DisplayRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(2))
                currentCo2DisplayRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeSceneRegisters.CustomEnumItems.Add(currentCo2DisplayRegister)
                ogbSceneParameters.Text = "Display CO2 Scene"

            Else
                ogbSceneParameters.Text = "Display Scene"
            End If

            Me.epeSceneRegisters.RefreshValue()

            ' A CheckProxyKey scene shows its register read-only. IIf evaluates both arguments and
            ' returns Object, which is why the result is cast back to the display mode type.
            Me.epeSceneRegisters.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.CheckProxyKey, PropertyEditorDisplayMode.Readonly, PropertyEditorDisplayMode.Standard), PropertyEditorDisplayMode)
            ' A display-only scene keeps just the register selector and the decimals editor; the
            ' text register, real-time edit, allow-null, edited registers, increment and limits
            ' controls are all hidden.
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
        ''' Sets up scenes that let the value be edited. The title depends on the scene function:
        ''' EditWithUpAndDown gives "Edit Scene" and every other function gives "Display and Edit
        ''' Scene".
        ''' </summary>
        Private Sub InitializeControlsInEditDisplay(ByVal scene As SmartVueScene)

            utabFunction.SelectedTab = utabDisplayOrEdit.Tab

            If scene.SceneFunction.Value = SmartVueSceneFunction.EditWithUpAndDown Then
                ogbSceneParameters.Text = "Edit Scene"
            Else
                ogbSceneParameters.Text = "Display and Edit Scene"
            End If
            LoadRegisters(Me.epeTextSection, GetType(SmartVueDelayRegister), False)
            LoadRegisters(Me.epeSceneRegisters, GetType(SmartVueValueRegister), False)
            LoadRegisters(Me.epeEditedSceneRegisters, GetType(SmartVueValueRegister), False)
            LoadConditions(Me.epeConditions)

            ' Calibration types append the matching default register, as display scenes do, but no
            ' "No values" entry is added here. Other scene types keep the title set above and get
            ' no extra item.
            If scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp Then

                Dim currentSpaceTempDisplayRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(0))
                currentSpaceTempDisplayRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeSceneRegisters.CustomEnumItems.Add(currentSpaceTempDisplayRegister)

                Me.epeSceneRegisters.RefreshValue()
                ogbSceneParameters.Text = "Calibrate Space Temp Scene"

            ElseIf scene.SceneType = SmartVueSceneType.CalibrateHumidity Then

                Dim currentHumidityDisplayRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(1))
                currentHumidityDisplayRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeSceneRegisters.CustomEnumItems.Add(currentHumidityDisplayRegister)

                Me.epeSceneRegisters.RefreshValue()
                ogbSceneParameters.Text = "Calibrate Humidity Scene"

            ElseIf scene.SceneType = SmartVueSceneType.CalibrateCO2 Then

                Dim currentCo2DisplayRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(2))
                currentCo2DisplayRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeSceneRegisters.CustomEnumItems.Add(currentCo2DisplayRegister)

                Me.epeSceneRegisters.RefreshValue()
                ogbSceneParameters.Text = "Calibrate CO2 Scene"
            End If

            Me.epeSceneRegisters.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.CheckProxyKey, PropertyEditorDisplayMode.Readonly, PropertyEditorDisplayMode.Standard), PropertyEditorDisplayMode)
            Me.epeEditedSceneRegisters.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.CheckProxyKey, PropertyEditorDisplayMode.Readonly, PropertyEditorDisplayMode.Standard), PropertyEditorDisplayMode)
            ' The separate edited-value register list appears only for DisplayEditWithUpAndDown;
            ' with EditWithUpAndDown the value is edited in place.
            Me.epeEditedSceneRegisters.ProgrammerVisible = (scene.SceneFunction.Value = SmartVueSceneFunction.DisplayEditWithUpAndDown)
            Me.tpeSceneRegisters.ProgrammerVisible = False
            ' Real-time editing is hidden for the three calibration types. Allow-null is hidden
            ' for those three and also for SmartVueVerifiesProgramPassword.
            Me.bpeEditRealTime.ProgrammerVisible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2, False, True), Boolean)
            Me.lblEditRealTime.Visible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2, False, True), Boolean)
            Me.bpeAllowNull.ProgrammerVisible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.SmartVueVerifiesProgramPassword, False, True), Boolean)
            Me.lblAllowNull.Visible = CType(IIf(scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.SmartVueVerifiesProgramPassword, False, True), Boolean)
            Me.epeSceneRegisters.ProgrammerVisible = True
            ' These checks use Is, so they compare object identity with the default register
            ' instances, not equal values. Decimals and Increment change Visible rather than
            ' ProgrammerVisible. For example, a scene whose value is DefaultRegisters(1) and whose
            ' Precision is 3 shows decimals and increment but hides the limits panel; one whose
            ' value is DefaultRegisters(8) hides all three.
            Me.epeDecimals.Visible = Not (scene.SceneValue.Value Is Me.m_SceneManager.DefaultRegisters(8))
            Me.epeIncrement.Visible = (Not (scene.SceneValue.Value Is Me.m_SceneManager.DefaultRegisters(8))) AndAlso scene.Precision.Value <> 7
            Me.pnlLimits.ProgrammerVisible = (Not (scene.SceneValue.Value Is Me.m_SceneManager.DefaultRegisters(8))) AndAlso (Not (scene.SceneValue.Value Is Me.m_SceneManager.DefaultRegisters(1)))

            ' The limit text is recomputed only when the limits panel is shown and at least one of
            ' the low or high limits is enabled.
            If Me.pnlLimits.ProgrammerVisible Then
                If scene.EnableLowLimit.Value OrElse scene.EnableHighLimit.Value Then
                    scene.UpdateTextLimitsValue()
                End If
            End If

            ' The increment labels are refreshed only when the increment editor is visible, which
            ' follows the check made above.
            If Me.epeIncrement.Visible Then
                Me.UpdateIncrementValueLabels()
            End If

        End Sub

        ''' <summary>
        ''' Internal configuration scenes do not edit a register. Instead, tpeSceneRegisters is
        ''' bound to a new string property whose caption names the setting. A scene type outside the
        ''' three listed leaves the title and binding from the previous selection in place.
        ''' </summary>
        Private Sub InitializeControlsInEditInternalConfiguration(ByVal scene As SmartVueScene)

            utabFunction.SelectedTab = utabDisplayOrEdit.Tab

            If scene.SceneType = SmartVueSceneType.AdjustContrast Then

                ogbSceneParameters.Text = "Adjust Contrast Scene"
                tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Contrast")

            ElseIf scene.SceneType = SmartVueSceneType.EditSubnetId Then

                ogbSceneParameters.Text = "Edit Subnet ID Scene"
                tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Subnet ID")

            ElseIf scene.SceneType = SmartVueSceneType.AdjustMotionSensitivity Then

                ogbSceneParameters.Text = "Adjust Motion Sensitivity Scene"
                tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Motion Sensitivity")

            End If

            LoadRegisters(Me.epeTextSection, GetType(SmartVueDelayRegister), False)
            LoadConditions(Me.epeConditions)

            ' This layout always shows real-time edit and the text-based editor, and hides the
            ' register selector, decimals, increment, limits and allow-null.
            Me.epeSceneRegisters.ProgrammerVisible = False
            Me.tpeSceneRegisters.ProgrammerVisible = True
            Me.epeEditedSceneRegisters.ProgrammerVisible = False
            Me.bpeEditRealTime.ProgrammerVisible = True
            Me.lblEditRealTime.Visible = True
            Me.epeDecimals.ProgrammerVisible = False
            Me.epeIncrement.ProgrammerVisible = False
            Me.pnlLimits.ProgrammerVisible = False
            Me.bpeAllowNull.ProgrammerVisible = False
            Me.lblAllowNull.Visible = False

        End Sub

        ''' <summary>
        ''' Password validation loads only the delay text section; unlike the other scene pages, no
        ''' conditions are loaded.
        ''' </summary>
        Private Sub InitializeControlsInPasswordDisplay()

            utabFunction.SelectedTab = utabPasswordValidation.Tab
            ogbSceneParameters.Text = "Password Validation Scene"
            LoadRegisters(Me.epePasswordTextSection, GetType(SmartVueDelayRegister), False)

        End Sub

        ''' <summary>
        ''' Uses enumeration registers for the selectable strings and loads conditions into this
        ''' page's own editor.
        ''' </summary>
        Private Sub InitializeControlsInStringEnumerationDisplay()

            utabFunction.SelectedTab = utabSelectStringEnum.Tab
            ogbSceneParameters.Text = "String Enumeration Scene"
            LoadRegisters(Me.epeSelectStringRegisters, GetType(SmartVueEnumRegister), False)
            LoadConditions(epeStringEnumConditions)

        End Sub

        ''' <summary>
        ''' The hardware info page has no register list, only its conditions.
        ''' </summary>
        Private Sub InitializeControlsInHardwareInfoDisplay()

            utabFunction.SelectedTab = utabShowHardwareInfo.Tab
            ogbSceneParameters.Text = "Hardware Info Scene"
            LoadConditions(epeHardwareInfoConditions)

        End Sub

        ''' <summary>
        ''' Loads registers of the general SmartVueRegister type here, not a specific subtype, so
        ''' the list of value registers to change uses that type.
        ''' </summary>
        Private Sub InitializeControlsInChangeRegisterDisplay()

            utabFunction.SelectedTab = utabChangeRegister.Tab
            ogbSceneParameters.Text = "Change Value Scene"
            LoadRegisters(Me.epeChangeRegisterValueRegisters, GetType(SmartVueRegister), False)
            LoadConditions(Me.epeChangeRegisterConditions)

        End Sub

        ''' <summary>
        ''' Handles both value enumeration and wireless commissioning scenes. Wireless commissioning
        ''' adds two constant registers and reverses which editors can be edited.
        ''' </summary>
        Private Sub InitializeControlsInValueEnumerationDisplay(ByVal scene As SmartVueScene)

            utabFunction.SelectedTab = utabSelectValueEnum.Tab
            LoadRegisters(Me.epeValueEnumTextSection, GetType(SmartVueDelayRegister), False)
            LoadRegisters(Me.epeSelectValueRegisters, GetType(SmartVueEnumRegister), False)
            LoadConditions(Me.epeValueEnumConditions)

            ' In some case the header is not shown and the select enument is just a dictionary.
            Dim isHeaderHidden As Boolean

            ' ConstantRegisters(1) goes into the selectable values and ConstantRegisters(2) into
            ' the text section, each refreshed right after its append.
            If scene.SceneType = SmartVueSceneType.WirelessCommissioning Then

                Dim speedRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.ConstantRegisters(1))
                speedRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeSelectValueRegisters.CustomEnumItems.Add(speedRegister)
                Me.epeSelectValueRegisters.RefreshValue()

                Dim bacnetDeviceIDRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.ConstantRegisters(2))
                bacnetDeviceIDRegister.DisplayMode = CustomEnumDisplayMode.CustomName
                epeValueEnumTextSection.CustomEnumItems.Add(bacnetDeviceIDRegister)
                Me.epeValueEnumTextSection.RefreshValue()

                Me.ogbSceneParameters.Text = "Wireless Commissioning Scene"

            Else
                Me.ogbSceneParameters.Text = "Value Enumeration Scene"

            End If

            ' Only wireless commissioning hides the header. In that case the string filter panel
            ' is hidden and both the value selector and the text section become editable; for
            ' ordinary value enumerations those two editors are read-only.
            isHeaderHidden = scene.SceneType = SmartVueSceneType.WirelessCommissioning
            Me.opnlStringValueFilter.ProgrammerVisible = Not isHeaderHidden

            Me.epeSelectValueRegisters.DisplayMode = CType(IIf(isHeaderHidden, PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly), PropertyEditorDisplayMode)
            ' The blink and real-time toggles, with their labels, are shown for every scene type
            ' except wireless commissioning.
            Me.bpeBlinkTextSelectValueEnum.Visible = scene.SceneType <> SmartVueSceneType.WirelessCommissioning
            Me.lblBlinkTextSelectValueEnum.Visible = scene.SceneType <> SmartVueSceneType.WirelessCommissioning
            Me.bpeEditRealTimeSelectValueEnum.Visible = scene.SceneType <> SmartVueSceneType.WirelessCommissioning
            Me.lblEditRealTimeSelectValueEnum.Visible = scene.SceneType <> SmartVueSceneType.WirelessCommissioning
            Me.epeValueEnumTextSection.DisplayMode = CType(IIf(scene.SceneType = SmartVueSceneType.WirelessCommissioning, PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly), PropertyEditorDisplayMode)

        End Sub

        ''' <summary>
        ''' epeEditDateTimeRegisters is not filled through LoadRegisters. Its only item added here
        ''' is DefaultRegisters(9), shown by custom name.
        ''' </summary>
        Private Sub InitializeControlsInEditDateTimeDisplay(ByVal scene As SmartVueScene)

            utabFunction.SelectedTab = utabEditDateTime.Tab
            ogbSceneParameters.Text = "Edit Date or Time Scene"

            LoadRegisters(Me.epeEditDateTimeTextSection, GetType(SmartVueDelayRegister), False)
            LoadConditions(Me.epeEditDateTimeConditions)

            Dim timeRegister As CustomEnumItem = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(9))
            timeRegister.DisplayMode = CustomEnumDisplayMode.CustomName

            epeEditDateTimeRegisters.CustomEnumItems.Add(timeRegister)
            Me.epeEditDateTimeRegisters.RefreshValue()

        End Sub

        ''' <summary>
        ''' This is the one call that passes True as LoadRegisters' third argument, used for the
        ''' icon selection list.
        ''' </summary>
        Private Sub InitializeControlsInGroupEnumerationDisplay()

            utabFunction.SelectedTab = utabSelectGroupEnum.Tab
            ogbSceneParameters.Text = "Icon Enumeration Scene"

            LoadRegisters(Me.epeGroupEnumTextSection, GetType(SmartVueDelayRegister), False)
            LoadRegisters(Me.epeSelectIconRegisters, GetType(SmartVueEnumRegister), True)
            LoadConditions(Me.epeIconEnumConditions)

        End Sub

#End Region

#Region " Register Initialization "

        ''' <summary>
        ''' The unit list is built only while it is empty, so it is filled once from the
        ''' SmartVueUnit descriptions and reused on later selections. Each item uses the member's
        ''' numeric key, with its description as both names.
        ''' </summary>
        Private Sub InitializeValueRegisterControls(ByVal register As SmartVueValueRegister)

            utabMain.SelectedTab = utabValueRegister.Tab

            If Me.epeUnit.CustomEnumItems.Count = 0 Then
                For Each pair In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueUnit))
                    Me.epeUnit.CustomEnumItems.Add(New CustomEnumItem(pair.Key, pair.Value, pair.Value))
                Next
            End If

            Me.ogbValueRegister.ObjectToBind = register
            Me.valueRegisterLonworksObject.ObjectToBind = GetRegisterBindingInfo(register)

        End Sub

        ''' <summary>
        ''' Validity and delay registers need no list setup; each binds the register to its group
        ''' box and its binding information to the matching object panel.
        ''' </summary>
        Private Sub InitializeValidityBitFieldRegisterControls(ByVal register As SmartVueValidityBitRegister)

            utabMain.SelectedTab = utabValidityRegister.Tab
            Me.ogbValidityRegister.ObjectToBind = register
            Me.validityRegisterLonworksObject.ObjectToBind = GetRegisterBindingInfo(register)

        End Sub

        Private Sub InitializeDelayRegisterControls(ByVal register As SmartVueDelayRegister)

            utabMain.SelectedTab = utabDelayRegister.Tab
            Me.ogbDelayRegister.ObjectToBind = register
            Me.delayRegisterLonworksObject.ObjectToBind = GetRegisterBindingInfo(register)

        End Sub

        ''' <summary>
        ''' Icon registers and plain enumeration registers share one page, and the controls shown
        ''' are switched to suit the kind.
        ''' </summary>
        Private Sub InitializeEnumerationRegisterControls(ByVal register As SmartVueEnumRegister)

            utabMain.SelectedTab = utabEnumRegister.Tab

            If (register.IsIconRegister) Then

                ' The title comes from the DescriptionAttribute on the icon enum type. For
                ' example, a description of "Fan" gives "Fan Value"; with no attribute the title
                ' falls back to "Icon Value".
                Dim desc As DescriptionAttribute = CType(Attribute.GetCustomAttribute(register.IconType, GetType(DescriptionAttribute), False), DescriptionAttribute)
                If desc IsNot Nothing Then
                    ogbEnumRegister.Text = $"{desc.Description} Value"
                Else
                    ogbEnumRegister.Text = "Icon Value"
                End If

                Me.epeEnum.ProgrammerVisible = False
                Me.epeEnumRegisterDefault.ProgrammerVisible = False
                ' The unit register selector appears only when the icon type is exactly
                ' SmartVueUnitIcon.
                Me.epeUnitRegisterSelection.ProgrammerVisible = IIf(register.IconType Is GetType(SmartVueUnitIcon), True, False)
                Me.npeIconStartBase.ProgrammerVisible = True
                Me.dgvIconMembers.Visible = True

                RefreshIconsEnumeration(register)

            Else
                Me.ogbEnumRegister.Text = "Enumeration Value"
                Me.epeEnum.ProgrammerVisible = True
                Me.epeEnumRegisterDefault.ProgrammerVisible = True
                Me.epeUnitRegisterSelection.ProgrammerVisible = False
                Me.npeIconStartBase.ProgrammerVisible = False
                Me.dgvIconMembers.Visible = False

                ' Both lists are cleared before the enumeration list is rebuilt from the scene
                ' manager, so repeated selections do not pile up items. The default-value list is
                ' refilled at the end of the method.
                Me.epeEnum.CustomEnumItems.Clear()
                Me.epeEnumRegisterDefault.CustomEnumItems.Clear()

                For Each enumeration In Me.m_SceneManager.Enumerations()
                    Dim customEnumItem As CustomEnumItem = New CustomEnumItem(enumeration)
                    customEnumItem.DisplayMode = CustomEnumDisplayMode.CustomName
                    epeEnum.CustomEnumItems.Add(customEnumItem)
                Next
            End If

            ' The bindings are set after the lists are prepared, and RefreshValue then shows the
            ' register's current enumeration. In both branches the default values are loaded from
            ' the register's current enumeration value.
            Me.enumRegisterLonworksObject.ObjectToBind = GetRegisterBindingInfo(register)
            Me.ogbEnumRegister.ObjectToBind = register
            Me.epeEnum.RefreshValue()
            LoadEnumRegisterDefaultValues(register.EnumerationValue.Value)

        End Sub

        ''' <summary>
        ''' Rebuilds the icon grid as rows of (displayed number, description), with layout suspended
        ''' for the whole rebuild.
        ''' </summary>
        Private Sub RefreshIconsEnumeration(ByVal iconRegister As SmartVueEnumRegister)

            LayoutLogic.SuspendLayout(Me.dgvIconMembers)

            Dim icons As Dictionary(Of Long, String) = EnumTools.GetEnumMembersUsingDescription(iconRegister.IconType)
            ' Offset gives the first enumeration position shown, and the number of selectable
            ' icons sets the last. For example, Offset 4 with 3 selectable icons gives endBase 6.
            Dim startBase As Integer = iconRegister.Offset.Value
            Dim endBase As Integer = startBase + iconRegister.GetNumberOfSelectableIcons() - 1

            Me.dgvIconMembers.Rows.Clear()
            Dim index As Integer

            ' index is the zero-based position in the dictionary's order, not the member key. When
            ' startBase is 0 every member is listed, whatever the selectable count.
            For Each kvp In icons
                If startBase = 0 OrElse (index >= startBase AndAlso index <= endBase) Then
                    ' For example, key 1005 with startBase 4 and StartBaseIcon 1 gives 1005 - 4 -
                    ' 1000 + 1 = 2.
                    Dim i = CInt(kvp.Key - startBase - 1000 + iconRegister.StartBaseIcon.Value)
                    Me.dgvIconMembers.Rows.Add(i, kvp.Value)
                End If
                index += 1
            Next

            ' Selection is cleared so that no row appears selected after the grid is rebuilt.
            Me.dgvIconMembers.ClearSelection()
            LayoutLogic.ResumeLayout(Me.dgvIconMembers)

        End Sub

#End Region

    End Class
End Namespace
