' Fills the icon drop-down editors of this control with choices built from a SmartVue scene and
' its scene manager. Each list is built the same way: the scene manager's matching user registers
' come first, then a dashed divider when any were found, then the icon enum's own members. The
' unit icon list is rebuilt on every call, and its enum part depends on the scene type. The other
' nine icon lists are rebuilt only while the scene manager's IconRegistersUpdated flag is set, and
' the flag is cleared afterwards. Editors are asked to refresh only once the control has been
' created.
Imports System.Text
Imports Braretix.Shared
Imports SmartVueBasicCom = Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.ShortStack
Public Class SmartVueIconSelection

    ''' <summary>
    ''' Call this whenever the edited scene changes. The unit list always reflects the given scene's
    ''' type, while the other lists keep their previous items unless the scene manager reports
    ''' updated registers.
    ''' </summary>
    Sub LoadIconGroups(ByVal scene As SmartVueBasicCom.SmartVueScene)
        ' The list is cleared before adding, so repeated calls replace the items instead of piling
        ' up duplicates.
        epeUnitIcons.CustomEnumItems.Clear()
        epeUnitIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueUnitIcon)))
        ' The description text is used as both the name and the display text of each fixed item.
        Dim key As String
        If scene.SceneType = SmartVueBasicCom.SmartVueSceneType.AlarmValueClock Then
            ' An alarm/value/clock scene offers only four fixed unit icons after the register
            ' items: Baby1, Number1, Baby2 and Number2, in that order.
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.Baby1)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.Baby1, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.Baby1)))
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.Number1)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.Number1, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.Number1)))
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.Baby2)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.Baby2, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.Baby2)))
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.Number2)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.Number2, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.Number2)))
        ElseIf scene.SceneType = SmartVueBasicCom.SmartVueSceneType.Schedule Then
            ' A schedule scene offers only the two calendar icons.
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.Calendar1)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.Calendar1, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.Calendar1)))
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.Calendar2)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.Calendar2, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.Calendar2)))
        ElseIf scene.SceneType = SmartVueBasicCom.SmartVueSceneType.LabelTemperature Then 'LABEL and TEMPERATURE
            ' A label/temperature scene offers only the temperature and unit-temperature icons.
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.Temperature)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.Temperature, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.Temperature)))
            key = Tools.EnumTools.GetEnumMemberDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon), SmartVueBasicCom.SmartVueUnitIcon.UnitTemperature)
            epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(SmartVueBasicCom.SmartVueUnitIcon.UnitTemperature, key, key, New SmartVueBasicCom.SmartVueValueHolder(SmartVueBasicCom.SmartVueUnitIcon.UnitTemperature)))
        Else
            ' Any other scene type lists every member that GetEnumMembersUsingDescription returns,
            ' with the key as value and the description as text.
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueUnitIcon))
                ' NoUnits is shown as "(Hide)" instead of its description. IIf evaluates both
                ' arguments and returns Object, which is then stored in the String.
                Dim text As String = IIf(item.Key = SmartVueBasicCom.SmartVueUnitIcon.NoUnits, "(Hide)", item.Value)
                epeUnitIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, text, text, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
        End If
        ' RefreshValue is only called once the control exists. Before that, the new items simply
        ' sit in the list.
        If Me.Created Then
            epeUnitIcons.RefreshValue()
        End If

        ' The IconRegistersUpdated flag lives on the scene manager, not on this control. The nine
        ' lists below keep their old contents until the flag is set again.
        If scene.SceneManager.IconRegistersUpdated Then
            ' Each of the following nine blocks repeats the unit-list pattern without a scene-type
            ' filter: clear the list, add register items and the divider, then add every described
            ' enum member of that icon type.
            epeEcoVueIcons.CustomEnumItems.Clear()
            epeEcoVueIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueEcoVueIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueEcoVueIcon))
                epeEcoVueIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeOccupancyIcons.CustomEnumItems.Clear()
            epeOccupancyIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueOccupancyIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueOccupancyIcon))
                epeOccupancyIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeFanSpeedIcons.CustomEnumItems.Clear()
            epeFanSpeedIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueFanSpeedIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueFanSpeedIcon))
                epeFanSpeedIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeTemperatureIcons.CustomEnumItems.Clear()
            epeTemperatureIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueTemperatureIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueTemperatureIcon))
                epeTemperatureIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeHvacModeIcons.CustomEnumItems.Clear()
            epeHvacModeIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueHvacModeIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueHvacModeIcon))
                epeHvacModeIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeAlarmIcons.CustomEnumItems.Clear()
            epeAlarmIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueAlarmIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueAlarmIcon))
                epeAlarmIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeLightIcons.CustomEnumItems.Clear()
            epeLightIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueLightIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueLightIcon))
                epeLightIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeBlindIcons.CustomEnumItems.Clear()
            epeBlindIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueBlindIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueBlindIcon))
                epeBlindIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            epeClockIcons.CustomEnumItems.Clear()
            epeClockIcons.CustomEnumItems.AddRange(GetIconRegistersItem(scene.SceneManager, GetType(SmartVueBasicCom.SmartVueClockIcon)))
            For Each item In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartVueBasicCom.SmartVueClockIcon))
                epeClockIcons.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(item.Key, item.Value, item.Value, New SmartVueBasicCom.SmartVueValueHolder(item.Key)))
            Next
            ' The nine lists are refreshed together, and only after all of them have been rebuilt.
            If Me.Created Then
                epeEcoVueIcons.RefreshValue()
                epeOccupancyIcons.RefreshValue()
                epeFanSpeedIcons.RefreshValue()
                epeTemperatureIcons.RefreshValue()
                epeHvacModeIcons.RefreshValue()
                epeAlarmIcons.RefreshValue()
                epeLightIcons.RefreshValue()
                epeBlindIcons.RefreshValue()
                epeClockIcons.RefreshValue()
            End If
            ' Clearing the flag is the last step, so later calls skip this block until something
            ' sets the flag again. The unit list above does not depend on this flag.
            scene.SceneManager.IconRegistersUpdated = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the items for the registers whose IconType is exactly iconType, in the order
    ''' GetAllRegisters yields them, followed by a divider when at least one was found. The result
    ''' is empty when nothing matches.
    ''' </summary>
    Private Function GetIconRegistersItem(ByVal sceneManager As Braretix.Gpl.Model.Configuration.Common.SmartVueSceneManager, ByVal iconType As Type) As List(Of Braretix.Network.Win.CustomEnumItem)

        Dim values As New List(Of Braretix.Network.Win.CustomEnumItem)
        For Each register In sceneManager.GetAllRegisters
            ' A register is included only if it is visible to the user, is not a default register,
            ' and is a SmartVueEnumRegister. AndAlso short-circuits, so the type test runs only
            ' after the first two checks pass.
            If register.IsVisibleToUser AndAlso register.IsDefaultRegister = False AndAlso TypeOf (register) Is Braretix.Gpl.Model.Configuration.Common.SmartVueEnumRegister Then
                ' Is compares Type references, so only the exact type matches. A register whose
                ' IconType is a different type is skipped even if the values look alike.
                If DirectCast(register, Braretix.Gpl.Model.Configuration.Common.SmartVueEnumRegister).IconType Is iconType Then
                    values.Add(New Braretix.Network.Win.CustomEnumItem(register))
                    ' The new item is always the last one in the list, so Count - 1 addresses it
                    ' to switch it to showing its custom name.
                    values(values.Count - 1).DisplayMode = Braretix.Network.Win.CustomEnumDisplayMode.CustomName
                End If
            End If
        Next
        ' The divider is added only after real register items. An empty result stays empty, so
        ' enum-only lists start without a leading divider.
        If values.Count > 0 Then
            ' Builds a string of 100 hyphen characters, used as both the name and the text of the
            ' divider.
            Dim sep As String = New StringBuilder().Append("-"c, 100).ToString
            ' The divider is given the value -1, wrapped in a value holder the same way the enum
            ' items are.
            values.Add(New Braretix.Network.Win.CustomEnumItem(-1, sep, sep, New Braretix.Gpl.Model.Configuration.Common.SmartVueValueHolder(-1)))
        End If
        ' The caller passes this list to AddRange ahead of its enum members, which places register
        ' items and the divider at the top of each list.
        Return values

    End Function
End Class
End Namespace
