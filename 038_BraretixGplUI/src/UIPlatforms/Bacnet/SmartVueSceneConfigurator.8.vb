' Prepares the scene configurator's editing panel for each kind of SmartVue scene and register.
' Scene initializers select a tab of utabFunction, set the ogbSceneParameters caption, and in most
' cases fill property editors through LoadRegisters and LoadConditions. They then show or hide
' controls according to the scene type or function. Special scene types add a default or constant
' register from m_SceneManager as an extra custom enum item. Register initializers select a tab of
' utabMain, load BACnet objects, bind the object and write-priority editors to one
' SmartVueBindingInfo, and bind the group box to the register; icon registers also fill a grid
' through RefreshIconsEnumeration.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Win
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls
Imports Infragistics.Win.UltraWinTabControl
Imports System.ComponentModel

Namespace UIPlatforms.Bacnet
  Partial Public Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region " Initialization - Edit Scene "

    ''' <summary>
    ''' Sets up the display/edit tab for value scenes. The caption is first chosen from the scene
    ''' function, then replaced for the four special scene types handled below.
    ''' </summary>
    Private Sub InitializeControlsInEditDisplay(scene As SmartVueScene)
      utabFunction.SelectedTab = utabDisplayOrEdit.Tab
      ' Only EditWithUpAndDown gets the plain caption; every other function value, including
      ' DisplayEditWithUpAndDown, gets the "Display and Edit" caption.
      If scene.SceneFunction.Value = SmartVueSceneFunction.EditWithUpAndDown Then
        ogbSceneParameters.Text = "Edit Scene"
      Else
        ogbSceneParameters.Text = "Display and Edit Scene"
      End If

      ' The text section editor is filled with delay registers, while both scene register editors
      ' are filled with value registers.
      LoadRegisters(epeTextSection, GetType(SmartVueDelayRegister), False)        'owner dependent
      ' epeSceneRegisters and epeEditedSceneRegisters update from the scene owner register list
      'Only register owned by the scene can be part of ValueEditionFieldOffset.
      LoadRegisters(epeSceneRegisters, GetType(SmartVueValueRegister), False)
      LoadRegisters(epeEditedSceneRegisters, GetType(SmartVueValueRegister), False)

      'Conditions
      LoadConditions(epeConditions)

      'handles special scene
      If scene.SceneType = SmartVueSceneType.AddressDeviceSelect Then
        'address with default register
        Dim item As New CustomEnumItem(m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.MacAddress))
        item.DisplayMode = CustomEnumDisplayMode.NumericValue
        ' The same item instance goes into both the scene and edited register editors, so both
        ' lists offer the MAC address default register; each editor is refreshed after its list
        ' changes.
        epeSceneRegisters.CustomEnumItems.Add(item)
        epeSceneRegisters.RefreshValue()

        epeEditedSceneRegisters.CustomEnumItems.Add(item)
        epeEditedSceneRegisters.RefreshValue()

        ogbSceneParameters.Text = "Edit MAC Address Scene"

      ElseIf scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp Then
        'smart vuezonecalibration temperature
        Dim itemSpaceTemp As New CustomEnumItem(m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.SpaceTemperature))
        ' Unlike the MAC address case, calibration scenes add their default register only to
        ' epeSceneRegisters, not to the edited registers editor.
        itemSpaceTemp.DisplayMode = CustomEnumDisplayMode.NumericValue
        epeSceneRegisters.CustomEnumItems.Add(itemSpaceTemp)
        epeSceneRegisters.RefreshValue()

        ogbSceneParameters.Text = "Calibrate Space Temp Scene"

      ElseIf scene.SceneType = SmartVueSceneType.CalibrateHumidity Then
        'smart vuezonecalibration humidity
        Dim itemHumidity As New CustomEnumItem(m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.RelativeHumidity))
        itemHumidity.DisplayMode = CustomEnumDisplayMode.NumericValue
        epeSceneRegisters.CustomEnumItems.Add(itemHumidity)
        epeSceneRegisters.RefreshValue()

        ogbSceneParameters.Text = "Calibrate Humidity Scene"

      ElseIf scene.SceneType = SmartVueSceneType.CalibrateCO2 Then
        'smart vuezonecalibration co2
        Dim itemCO2 As New CustomEnumItem(m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.CO2))
        itemCO2.DisplayMode = CustomEnumDisplayMode.NumericValue
        epeSceneRegisters.CustomEnumItems.Add(itemCO2)
        epeSceneRegisters.RefreshValue()

        ogbSceneParameters.Text = "Calibrate CO2 Scene"

      End If

      'In case of textboxnumerical (numerical without progress bar), selector registers are not authorized.
      'For reading-only scene, selector registers are displayed to keep the UI intituve.
      epeSceneRegisters.DisplayMode =
        IIf(scene.SceneType = SmartVueSceneType.ReadOnly, PropertyEditorDisplayMode.Readonly, PropertyEditorDisplayMode.Standard)
      ' Both register editors become read-only only for the ReadOnly scene type; every other type
      ' leaves them editable.
      epeEditedSceneRegisters.DisplayMode =
        IIf(scene.SceneType = SmartVueSceneType.ReadOnly, PropertyEditorDisplayMode.Readonly, PropertyEditorDisplayMode.Standard)
      ' The edited-registers editor appears only for "Display and Edit" scenes; a plain edit scene
      ' uses the scene registers alone.
      epeEditedSceneRegisters.ProgrammerVisible = (scene.SceneFunction.Value = SmartVueSceneFunction.DisplayEditWithUpAndDown)

      ' The text-bound register editor belongs to internal configuration scenes and is always
      ' hidden here. This path shows epeSceneRegisters instead, made visible below.
      tpeSceneRegisters.ProgrammerVisible = False
      ' Real-time editing is hidden for the three calibration scene types and shown for every
      ' other type.
      bpeEditRealTime.ProgrammerVisible = IIf(scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp,
                                             False, True)
      lblEditRealTime.Visible = IIf(scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp,
                                             False, True)

      ' Allow-null is hidden for the same three calibration types plus AddressDeviceSelect.
      bpeAllowNull.ProgrammerVisible = IIf(scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.AddressDeviceSelect,
                                             False, True)
      lblAllowNull.Visible = IIf(scene.SceneType = SmartVueSceneType.CalibrateCO2 OrElse scene.SceneType = SmartVueSceneType.CalibrateHumidity OrElse scene.SceneType = SmartVueSceneType.CalibrateSpaceTemp OrElse scene.SceneType = SmartVueSceneType.AddressDeviceSelect,
                                             False, True)

      epeSceneRegisters.ProgrammerVisible = True

      ' Show only if scene value is not a list index
      epeDecimals.Visible = (scene.SceneValue.Value IsNot m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.MacAddress))
      ' Increment also needs a precision other than TextNumerical, so a TextNumerical scene never
      ' shows it.
      epeIncrement.Visible = (scene.SceneValue.Value IsNot m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.MacAddress)) AndAlso
                             Not scene.Precision.Value = SmartVueDisplayPrecision.TextNumerical
      ' Limits are hidden for the MAC address and relative humidity registers. For example, a
      ' humidity calibration scene whose value is the RelativeHumidity register keeps decimals but
      ' loses limits.
      pnlLimits.ProgrammerVisible = (scene.SceneValue.Value IsNot m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.MacAddress)) AndAlso
                                  (scene.SceneValue.Value IsNot m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.RelativeHumidity))
      ' Text limits are recomputed only when the limits panel is shown and at least one of the low
      ' or high limits is enabled.
      If pnlLimits.ProgrammerVisible = True Then
        If scene.EnableLowLimit.Value OrElse scene.EnableHighLimit.Value Then
          scene.UpdateTextLimitsValue()
        End If
      End If
      ' Increment labels are refreshed only when the increment editor is visible.
      If epeIncrement.Visible Then
        UpdateIncrementValueLabels()
      End If
    End Sub

#End Region

#Region " Initialization - Edit Internal Configuration "

    ''' <summary>
    ''' Internal configuration scenes reuse the display/edit tab but replace the register editors
    ''' with tpeSceneRegisters. It is bound to a new string property whose label names the device
    ''' setting. A scene type not listed in the branches below leaves both the caption and the
    ''' previous binding unchanged.
    ''' </summary>
    Private Sub InitializeControlsInEditInternalConfiguration(scene As SmartVueScene)
      utabFunction.SelectedTab = utabDisplayOrEdit.Tab     'Edit scene uses bool selectors and value selectors
      If (scene.SceneType = SmartVueSceneType.AdjustContrast) Then
        ogbSceneParameters.Text = "Adjust Contrast Scene"
        tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Contrast")
      ElseIf (scene.SceneType = SmartVueSceneType.EditSubnetId) Then
        ogbSceneParameters.Text = "Edit Subnet ID Scene"
        tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Subnet ID")
      ElseIf (scene.SceneType = SmartVueSceneType.AdjustMotionSensitivity) Then
        ogbSceneParameters.Text = "Adjust Motion Sensitivity Scene"
        tpeSceneRegisters.ObjectToBind = New GenericProperty(Of String)(Nothing, "", "Motion Sensitivity")
      End If

      LoadRegisters(epeTextSection, GetType(SmartVueDelayRegister), False)        'owner dependent

      LoadConditions(epeConditions)

      ' Because this tab is shared with the edit display path, every control that path touches is
      ' set explicitly here. Otherwise visibility left over from a previous scene would remain.
      epeSceneRegisters.ProgrammerVisible = False
      tpeSceneRegisters.ProgrammerVisible = True
      epeEditedSceneRegisters.ProgrammerVisible = False

      bpeEditRealTime.ProgrammerVisible = True
      lblEditRealTime.Visible = True

      bpeAllowNull.ProgrammerVisible = False
      lblAllowNull.Visible = False

      epeDecimals.ProgrammerVisible = False
      epeIncrement.ProgrammerVisible = False
      pnlLimits.ProgrammerVisible = False
    End Sub

#End Region

#Region " Initialization - Password Validation "

    ''' <summary>
    ''' The password tab only needs its delay-register text section; no conditions are loaded.
    ''' </summary>
    Private Sub InitializeControlsInPasswordDisplay()
      utabFunction.SelectedTab = utabPasswordValidation.Tab     'Validation scene uses username and password selectors
      ogbSceneParameters.Text = "Password Validation Scene"
      LoadRegisters(epePasswordTextSection, GetType(SmartVueDelayRegister), False)
    End Sub

#End Region

#Region " Initialization - Selection String Enumeration Scene "

    ''' <summary>
    ''' String enumeration scenes fill their register editor with enum registers and load conditions
    ''' into the tab's own conditions editor.
    ''' </summary>
    Private Sub InitializeControlsInStringEnumerationDisplay()
      utabFunction.SelectedTab = utabSelectStringEnum.Tab
      ogbSceneParameters.Text = "String Enumeration Scene"
      LoadRegisters(epeSelectStringRegisters, GetType(SmartVueEnumRegister), False)
      LoadConditions(epeStringEnumConditions)
    End Sub

#End Region

#Region " Initialization - Hardware Info Scene "

    ''' <summary>
    ''' The hardware info tab loads conditions only and has no register editors.
    ''' </summary>
    Private Sub InitializeControlsInHardwareInfoDisplay()
      utabFunction.SelectedTab = utabShowHardwareInfo.Tab
      ogbSceneParameters.Text = "Hardware Info Scene"
      LoadConditions(epeHardwareInfoConditions)
    End Sub

#End Region

#Region " Initialization - Change Bacnet Value Scene "

    ''' <summary>
    ''' The change-value editor is loaded with the base SmartVueRegister type rather than one
    ''' register subtype.
    ''' </summary>
    Private Sub InitializeControlsInChangeRegisterDisplay()
      utabFunction.SelectedTab = utabChangeRegister.Tab     'Change Value Scene
      ogbSceneParameters.Text = "Change Value Scene"
      LoadRegisters(epeChangeRegisterValueRegisters, GetType(SmartVueRegister), False)
      LoadConditions(epeChangeRegisterConditions)
    End Sub

#End Region

#Region " Initialization - Select Enumeration Value Scene "

    ''' <summary>
    ''' Value enumeration scenes load their text section, enum registers and conditions first.
    ''' Baud-rate and wireless-commissioning scenes then add their fixed registers.
    ''' </summary>
    Private Sub InitializeControlsInValueEnumerationDisplay(scene As SmartVueScene)
      utabFunction.SelectedTab = utabSelectValueEnum.Tab
      LoadRegisters(epeValueEnumTextSection, GetType(SmartVueDelayRegister), False)
      LoadRegisters(epeSelectValueRegisters, GetType(SmartVueEnumRegister), False)
      LoadConditions(epeValueEnumConditions)

      ' These two scene types are treated as advanced types. That setting inverts the editability
      ' and filter visibility applied at the end of this method.
      Dim hideAdvancedSceneType As Boolean = scene.SceneType = SmartVueSceneType.EditBaudRate OrElse
        scene.SceneType = SmartVueSceneType.WirelessCommissioning

      If scene.SceneType = SmartVueSceneType.EditBaudRate Then
        'baud rate
        Dim itemBaudrate As New CustomEnumItem(m_SceneManager.DefaultRegisters(SmartVueDefaultRegisters.BaudRate))
        itemBaudrate.DisplayMode = CustomEnumDisplayMode.NumericValue
        epeSelectValueRegisters.CustomEnumItems.Add(itemBaudrate)

        ogbSceneParameters.Text = "Edit Baud Rate Scene"

      ElseIf scene.SceneType = SmartVueSceneType.WirelessCommissioning Then

        ' Wireless commissioning takes its items from ConstantRegisters, not DefaultRegisters. One
        ' item goes into the value list and one into the text section.
        Dim itemNetworkSync As New CustomEnumItem(m_SceneManager.ConstantRegisters(SmartVueConstantRegisterType.WirelessCommissioningExited))
        itemNetworkSync.DisplayMode = CustomEnumDisplayMode.NumericValue
        epeSelectValueRegisters.CustomEnumItems.Add(itemNetworkSync)        'change selection list index
        epeSelectValueRegisters.RefreshValue()

        'Network Synchronization - Wireless request network sync
        Dim itemAddConfirmationText As New CustomEnumItem(m_SceneManager.ConstantRegisters(SmartVueConstantRegisterType.WirelessCommissionedNewDeviceText))
        itemAddConfirmationText.DisplayMode = CustomEnumDisplayMode.NumericValue
        epeValueEnumTextSection.CustomEnumItems.Add(itemAddConfirmationText)        '(Beacon sent will now add %s to your site)
        epeValueEnumTextSection.RefreshValue()

        ogbSceneParameters.Text = "Wireless Commissioning Scene"
      Else
        ogbSceneParameters.Text = "Value Enumeration Scene"
      End If

      ' The string value filter is hidden for baud-rate and wireless-commissioning scenes.
      opnlStringValueFilter.ProgrammerVisible = Not hideAdvancedSceneType  'hide string value filter
      ' The register editor is editable only for the two advanced types and read-only otherwise.
      ' For example, EditBaudRate gives Standard with the filter hidden, while an ordinary value
      ' enumeration gives Readonly with the filter shown.
      epeSelectValueRegisters.DisplayMode = IIf(hideAdvancedSceneType, PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly)
      ' The blink and real-time checkboxes and their labels are hidden only for wireless
      ' commissioning. Baud-rate scenes keep them.
      bpeBlinkTextSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning   'hide blink scene checkbox
      lblBlinkTextSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning
      bpeEditRealTimeSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning  'hide editable value checkbox
      lblEditRealTimeSelectValueEnum.Visible = Not scene.SceneType = SmartVueSceneType.WirelessCommissioning
      ' The text section is editable only for wireless commissioning, where it carries the added
      ' confirmation text item.
      epeValueEnumTextSection.DisplayMode = IIf(scene.SceneType = SmartVueSceneType.WirelessCommissioning, PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly)
    End Sub

#End Region

#Region " Initialization - Edit Date and Time Scene "

    ''' <summary>
    ''' Date and time scenes load their text section and conditions, then add the network sync
    ''' register as an item of the registers editor.
    ''' </summary>
    Private Sub InitializeControlsInEditDateTimeDisplay(scene As SmartVueScene)
      utabFunction.SelectedTab = utabEditDateTime.Tab  'The Network Sync register need an enum to get started
      ogbSceneParameters.Text = "Edit Date or Time Scene"

      LoadRegisters(epeEditDateTimeTextSection, GetType(SmartVueDelayRegister), False)        'owner dependent
      LoadConditions(epeEditDateTimeConditions)

      'Network Sync need to be added for it to works, add it in invisible state
      Dim itemNetwork As New CustomEnumItem(m_SceneManager.DefaultRegisters(SmartVueConstantRegisterType.NetworkSync))
      itemNetwork.DisplayMode = CustomEnumDisplayMode.NumericValue
      epeEditDateTimeRegisters.CustomEnumItems.Add(itemNetwork)
      epeEditDateTimeRegisters.RefreshValue()

      ' Resource is cast to ResourceUsageInfo. Whether the device platform supports the
      ' "TimeSyncService" requirement decides the visibility of both time sync labels together.
      Dim hasTimeSync As Boolean = CType(Resource, ResourceUsageInfo).DevicePlatform.SupportsRequirement("TimeSyncService")
      lblTimeSync.Visible = hasTimeSync
      lblConfigureTimeSyncRecipient.Visible = hasTimeSync
    End Sub

#End Region

#Region " Initialization - Select Icon Scene "

    ''' <summary>
    ''' The icon enumeration tab loads delay registers for its text section and enum registers for
    ''' icon selection, with the third LoadRegisters argument True only for the icon list.
    ''' </summary>
    Private Sub InitializeControlsInGroupEnumerationDisplay()
      utabFunction.SelectedTab = utabSelectGroupEnum.Tab
      ogbSceneParameters.Text = "Icon Enumeration Scene"

      LoadRegisters(epeGroupEnumTextSection, GetType(SmartVueDelayRegister), False)        'owner dependent
      LoadRegisters(epeSelectIconRegisters, GetType(SmartVueEnumRegister), True) 'owner dependent

      LoadConditions(epeIconEnumConditions)

    End Sub

#End Region

#Region " Initialization - Value Register "

    Private Sub InitializeValueRegisterControls(register As SmartVueValueRegister)

      utabMain.SelectedTab = utabValueRegister.Tab
      ' The unit list is filled only while empty, so later calls reuse it. Each SmartVueUnit
      ' member's key becomes the numeric value and its description is used for both texts.
      If epeUnit.CustomEnumItems.Count = 0 Then
        'Add unit to field units (static)
        For Each member In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueUnit))
          epeUnit.CustomEnumItems.Add(New CustomEnumItem(Convert.ToDouble(member.Key), member.Value, member.Value))
        Next
      End If
      LoadBacnetObjects(epeValueRegisterBacnetObj)

      ' One binding info object is shared by the BACnet object editor and the write priority
      ' editor, so both edit the same register binding.
      Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(register)
      epeValueRegisterBacnetObj.ObjectToBind = bindingInfo
      npeValueRegisterWritePriority.ObjectToBind = bindingInfo

      ogbValueRegister.ObjectToBind = register

    End Sub

#End Region

#Region " Initialization - Validity Bit Field Register "

    ''' <summary>
    ''' Same binding sequence as value registers, without the unit list.
    ''' </summary>
    Private Sub InitializeValidityBitFieldRegisterControls(register As SmartVueValidityBitRegister)
      utabMain.SelectedTab = utabValidityRegister.Tab
      LoadBacnetObjects(epeValidityRegisterBacnetObj)

      Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(register)
      epeValidityRegisterBacnetObj.ObjectToBind = bindingInfo
      npeValidityRegisterWritePriority.ObjectToBind = bindingInfo

      ogbValidityRegister.ObjectToBind = register
    End Sub

#End Region

#Region " Initialization - Delay Register "

    ''' <summary>
    ''' Same binding sequence as value registers, without the unit list.
    ''' </summary>
    Private Sub InitializeDelayRegisterControls(register As SmartVueDelayRegister)
      utabMain.SelectedTab = utabDelayRegister.Tab
      LoadBacnetObjects(epeDelayRegisterBacnetObj)

      Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(register)
      epeDelayRegisterBacnetObj.ObjectToBind = bindingInfo
      npeDelayRegisterWritePriority.ObjectToBind = bindingInfo

      ogbDelayRegister.ObjectToBind = register
    End Sub

#End Region

#Region " Initialization - Enumeration Register "

    ''' <summary>
    ''' Enumeration registers follow one of two branches. Icon registers show the icon grid and hide
    ''' the enumeration pickers, while plain registers do the opposite and rebuild the enumeration
    ''' list from m_SceneManager.
    ''' </summary>
    Private Sub InitializeEnumerationRegisterControls(register As SmartVueEnumRegister)
      utabMain.SelectedTab = utabEnumRegister.Tab

      'For the moment case of the register icon
      If register.IsIconRegister Then
        ' The caption comes from the DescriptionAttribute declared on the icon type itself, not
        ' inherited ones; if it has none, the caption is "Icon Value".
        Dim descriptionAttribute As DescriptionAttribute =
          DirectCast(Attribute.GetCustomAttribute(register.IconType, GetType(DescriptionAttribute), False), DescriptionAttribute)

        If descriptionAttribute IsNot Nothing Then
          ogbEnumRegister.Text = String.Format("{0} Value", descriptionAttribute.Description)
        Else
          ogbEnumRegister.Text = "Icon Value"
        End If

        epeEnum.ProgrammerVisible = False
        epeEnumRegisterDefault.ProgrammerVisible = False
        'unit is only for unitIcon
        epeUnitRegisterSelection.ProgrammerVisible = IIf(register.IconType Is GetType(SmartVueUnitIcon), True, False)

        npeIconStartBase.ProgrammerVisible = True
        dgvIconMembers.Visible = True

        RefreshIconsEnumeration(register)
      Else
        ogbEnumRegister.Text = "Enumeration Value"

        epeEnum.ProgrammerVisible = True
        epeEnumRegisterDefault.ProgrammerVisible = True
        epeUnitRegisterSelection.ProgrammerVisible = False

        npeIconStartBase.ProgrammerVisible = False
        dgvIconMembers.Visible = False

        ' Both lists are cleared on each call, and epeEnum is refilled from the manager's
        ' enumerations. The default list is refilled later by LoadEnumRegisterDefaultValues.
        epeEnum.CustomEnumItems.Clear()
        epeEnumRegisterDefault.CustomEnumItems.Clear()

        For Each enumeration In m_SceneManager.Enumerations
          Dim item As New CustomEnumItem(enumeration)
          item.DisplayMode = CustomEnumDisplayMode.NumericValue
          epeEnum.CustomEnumItems.Add(item)
        Next

      End If

      LoadBacnetObjects(epeEnumRegisterBacnetObj)

      Dim bindingInfo As SmartVueBindingInfo = GetRegisterBindingInfo(register)
      epeEnumRegisterBacnetObj.ObjectToBind = bindingInfo
      npeEnumRegisterWritePriority.ObjectToBind = bindingInfo

      ' The register is bound before epeEnum.RefreshValue, so the refresh reads this register's
      ' enumeration value.
      ogbEnumRegister.ObjectToBind = register

      epeEnum.RefreshValue() 'initialize the current enum with the value of enumeration register
      ' Defaults are loaded for the current enumeration value in both branches, even for icon
      ' registers whose default editor is hidden.
      LoadEnumRegisterDefaultValues(register.EnumerationValue.Value)

    End Sub

#End Region

#Region " Icons refresh "

    ''' <summary>
    ''' Rebuilds the icon grid with layout suspended, adding one row per visible icon with its
    ''' computed value and description. With Offset 0 every enum member is listed. Otherwise only
    ''' members whose position in enumeration order lies from Offset to Offset plus the selectable
    ''' icon count minus one, inclusive, are listed.
    ''' </summary>
    Private Sub RefreshIconsEnumeration(iconRegister As SmartVueEnumRegister)
      LayoutLogic.SuspendLayout(dgvIconMembers)

      Dim members As Dictionary(Of Long, String) = EnumTools.GetEnumMembersUsingDescription(iconRegister.IconType)

      Dim position As Integer = iconRegister.Offset.Value
      ' Example: Offset 2 with 3 selectable icons gives nextPos 4, so members at indices 2, 3 and
      ' 4 are shown.
      Dim nextPos As Integer = position + iconRegister.GetNumberOfSelectableIcons() - 1

      dgvIconMembers.Rows.Clear()

      Dim index As Integer
      For Each rawIcon In members
        If position = 0 OrElse (index >= position AndAlso index <= nextPos) Then
          ' The row value subtracts the offset and 1000 from the member key and adds the start
          ' base. For example, key 1005 with Offset 2 and StartBaseIcon 1 gives 1005 - 2 - 1000 +
          ' 1 = 4.
          Dim enumValue As Integer = CInt(rawIcon.Key - position - 1000L + iconRegister.StartBaseIcon.Value)
          dgvIconMembers.Rows.Add(enumValue, rawIcon.Value)
        End If
        ' The index counts every member, shown or not, starting from the Integer default of 0.
        index += 1
      Next
      ' No row is left selected after the rebuild.
      dgvIconMembers.ClearSelection()

      LayoutLogic.ResumeLayout(dgvIconMembers)
    End Sub

#End Region

  End Class
End Namespace
