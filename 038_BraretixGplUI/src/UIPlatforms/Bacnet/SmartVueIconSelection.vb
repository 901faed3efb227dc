' Fills the icon drop-down editors for a SmartVue scene with selectable entries. Each entry pairs
' a display name with a SmartVueValueHolder value. The unit icon list is rebuilt on every call.
' The other icon categories are rebuilt only when the scene manager reports that its icon
' registers changed, and the call then clears that flag. GetIconRegistersItem supplies the
' register-backed entries that head each list. Editors are refreshed only once the control has
' been Created.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Win
Imports System.Text
Imports Braretix.Shared.Tools

Namespace UIPlatforms.Bacnet
Public Class SmartVueIconSelection

    ''' <summary>
    ''' Rebuilds the unit icon list from the scene's registers and its scene type. It then
    ''' conditionally rebuilds the eight other icon category lists from the registers and their full
    ''' enum member sets.
    ''' </summary>
    Public Sub LoadIconGroups(scene As SmartVueScene)
        Me.epeUnitIcons.CustomEnumItems.Clear()

        ' Register-backed entries are added first, so they sit above the icon entries. When there
        ' are any, they end with a separator row whose value is -1.
        Me.epeUnitIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueUnitIcon)))

        ' Garden, Laundry and Cafeteria scenes get only their own named unit icons after the
        ' register entries. Any other scene type falls to the Else branch and gets every
        ' SmartVueUnitIcon member. For example, a Laundry scene with no matching registers ends up
        ' with exactly two entries: Laundry_pressure and Laundry_washing.
        If scene.SceneType = SmartVueSceneType.Garden Then  'Add specific templates for Garden Scene
            ' The enum member's description serves as both the name and the display text. The
            ' value holder wraps the enum member itself rather than a CInt conversion.
            Dim customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Garden_hide)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Garden_hide, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Garden_hide)))
            customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Garden_show)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Garden_show, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Garden_show)))
            customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Garden_quick)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Garden_quick, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Garden_quick)))
            customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Garden_show_quick)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Garden_show_quick, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Garden_show_quick)))
        ElseIf scene.SceneType = SmartVueSceneType.Laundry Then 'Add specific templates for Laundry Scene
            Dim customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Laundry_pressure)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Laundry_pressure, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Laundry_pressure)))
            customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Laundry_washing)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Laundry_washing, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Laundry_washing)))
        ElseIf scene.SceneType = SmartVueSceneType.Cafeteria Then 'Add specific templates for Cafeteria Scene
            Dim customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Cafeteria_food)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Cafeteria_food, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Cafeteria_food)))
            customEnumName = EnumTools.GetEnumMemberDescription(GetType(SmartVueUnitIcon), SmartVueUnitIcon.Cafeteria_timer)
            Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(SmartVueUnitIcon.Cafeteria_timer, customEnumName, customEnumName, New SmartVueValueHolder(SmartVueUnitIcon.Cafeteria_timer)))
        Else
            ' Every member returned for SmartVueUnitIcon is listed here, keyed by enum value, with
            ' its description as the text.
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueUnitIcon))
                ' NoUnits is the one member shown as "(Hide)" instead of its description. IIf
                ' evaluates both arguments, but both are plain values here, so only the chosen
                ' text matters.
                Dim enumName = CStr(IIf(isev.Key = SmartVueUnitIcon.NoUnits, "(Hide)", isev.Value))
                Me.epeUnitIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, enumName, enumName, New SmartVueValueHolder(CInt(isev.Key))))
            Next
        End If

        ' The unit list is refreshed only after the control is created. Before that, the new items
        ' are simply in place for when it first shows.
        If Created Then Me.epeUnitIcons.RefreshValue()

        ' The remaining categories do not depend on scene type, only on the registers. When the
        ' flag is False, these lists keep whatever items they held from an earlier call.
        If scene.SceneManager.IconRegistersUpdated Then
            ' Each category follows the same order: clear, then add register-backed entries (plus
            ' separator), then add every enum member under its description. Register entries
            ' therefore always precede the built-in icons.
            Me.epeEcoVueIcons.CustomEnumItems.Clear()
            Me.epeEcoVueIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueEcoVueIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueEcoVueIcon))
                ' Unlike the unit list, no member is renamed here. The description is used for
                ' both name and display text, and the value is the member's integer.
                Me.epeEcoVueIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeOccupancyIcons.CustomEnumItems.Clear()
            Me.epeOccupancyIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueOccupancyIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueOccupancyIcon))
                Me.epeOccupancyIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeFanSpeedIcons.CustomEnumItems.Clear()
            Me.epeFanSpeedIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueFanSpeedIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueFanSpeedIcon))
                Me.epeFanSpeedIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeTemperatureIcons.CustomEnumItems.Clear()
            Me.epeTemperatureIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueTemperatureIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueTemperatureIcon))
                Me.epeTemperatureIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeHvacModeIcons.CustomEnumItems.Clear()
            Me.epeHvacModeIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueHvacModeIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueHvacModeIcon))
                Me.epeHvacModeIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeAlarmIcons.CustomEnumItems.Clear()
            Me.epeAlarmIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueAlarmIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueAlarmIcon))
                Me.epeAlarmIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeLightIcons.CustomEnumItems.Clear()
            Me.epeLightIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueLightIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueLightIcon))
                Me.epeLightIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeBlindIcons.CustomEnumItems.Clear()
            Me.epeBlindIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBlindIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBlindIcon))
                Me.epeBlindIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            Me.epeClockIcons.CustomEnumItems.Clear()
            Me.epeClockIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueClockIcon)))
            For Each isev In EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueClockIcon))
                Me.epeClockIcons.CustomEnumItems.Add(New CustomEnumItem(isev.Key, isev.Value, isev.Value, New SmartVueValueHolder(CInt(isev.Key))))
            Next

            ' All eight rebuilt category editors are refreshed together, and only once the control
            ' exists, matching the unit list's guard above.
            If Created Then
                Me.epeEcoVueIcons.RefreshValue()
                Me.epeOccupancyIcons.RefreshValue()
                Me.epeFanSpeedIcons.RefreshValue()
                Me.epeTemperatureIcons.RefreshValue()
                Me.epeHvacModeIcons.RefreshValue()

                Me.epeAlarmIcons.RefreshValue()
                Me.epeLightIcons.RefreshValue()
                Me.epeBlindIcons.RefreshValue()
                Me.epeClockIcons.RefreshValue()
            End If

            ' The flag is cleared after rebuilding, so later calls skip this block until the scene
            ' manager sets it again. The unit list is unaffected because it is rebuilt regardless.
            scene.SceneManager.IconRegistersUpdated = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the register-backed entries for one icon category. A register qualifies only if it is
    ''' visible to the user, is not a default register, is a SmartVueEnumRegister, and has an
    ''' IconType that is exactly the requested type.
    ''' </summary>
    Private Function GetIconRegistersItem(sceneManager As SmartVueSceneManager, iconType As Type) As List(Of CustomEnumItem)
        Dim itemList = New List(Of CustomEnumItem)
        For Each register In sceneManager.GetAllRegisters()
            If register.IsVisibleToUser AndAlso Not register.IsDefaultRegister AndAlso TypeOf register Is SmartVueEnumRegister Then
                Dim enumRegister = CType(register, SmartVueEnumRegister)
                ' "Is" compares Type objects by identity, so only a register declared with this
                ' exact icon enum type matches. For example, a register with IconType
                ' SmartVueLightIcon appears only in the light list.
                If enumRegister.IconType Is iconType Then
                    itemList.Add(New CustomEnumItem(enumRegister))
                    ' The item just appended is set to show its custom name rather than an
                    ' enum-derived name.
                    itemList(itemList.Count - 1).DisplayMode = CustomEnumDisplayMode.CustomName
                End If
            End If
        Next

        ' The separator is appended only when at least one register matched. With none, the empty
        ' list makes the caller's AddRange add nothing, so no stray divider appears.
        If itemList.Count > 0 Then
            ' This builds a string of 100 '-' characters, used as both the name and the display
            ' text of the divider row.
            Dim enumName = New StringBuilder().Append("-"c, 100).ToString
            ' The divider carries value -1 in its key and its value holder, keeping it apart from
            ' the enum-backed entries added by the caller.
            itemList.Add(New CustomEnumItem(-1, enumName, enumName, New SmartVueValueHolder(-1)))
        End If

        Return itemList
    End Function
End Class
End Namespace
