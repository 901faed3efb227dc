' Handles the scheduler shell's UI events and menu actions: right-click popups on registered
' controls, reactions to this object's own PropertyChanged notifications, the enumeration editor,
' toolbar tool dispatch and teardown. A tool click goes from ToolbarsManagerToolClick to Action,
' which looks up a list of commands in Functions by the tool's item key or first parent id, then
' uses GetMethodFromFocusedControl to choose one. Right-click popups use the same Functions table,
' keyed by the control's ActionAttribute. Tools are always looked up by key in ToolBarsManager, so
' InitializeMenu has to run its ToolsConstructor before any other code here reads a tool. Shared
' state includes Manual, which suppresses tool handling, MouseDownLocation, CtrlKeyDown and
' MainControl.CustomEnumItems, the list that both enumeration editors fill and read back.
Option Explicit On
Option Strict On

Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.PlatForms
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Managers
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class SchedulerApplication
    Implements IDisposable

#Region "Events"
    ''' <summary>
    ''' The mouse location is recorded for any button pressed on an UltraDayView, including left
    ''' clicks. Only a right click on a Control whose Tag is an ActionAttribute goes further: the
    ''' Ctrl key state is recorded, one pre-popup command may run, and then the attribute's popup is
    ''' shown.
    ''' </summary>
    Private Sub ControlMouseDown(sender As Object, e As MouseEventArgs)
        If TypeOf sender Is UltraDayView Then
            MouseDownLocation = e.Location
        End If

        ' The Nothing check runs first, so the later CType on sender is only reached for a real
        ' Control.
        If e.Button <> MouseButtons.Right OrElse sender Is Nothing OrElse Not TypeOf sender Is Control OrElse Not TypeOf CType(sender, Control).Tag Is ActionAttribute Then
            Return
        End If

        Me.MouseDownLocation = e.Location
        Me.CtrlKeyDown = My.Computer.Keyboard.CtrlKeyDown

        Dim tagAction = CType(CType(sender, Control).Tag, ActionAttribute)

        ' When the key is empty or not registered, no command runs, but the popup is still shown.
        ' When several commands match, only the first one that IsConcerned accepts runs, and it
        ' gets no arguments.
        If Not String.IsNullOrEmpty(tagAction.BeforePopupCommandKey) AndAlso Me.Functions.ContainsKey(tagAction.BeforePopupCommandKey) Then
            Dim commands = Me.Functions(tagAction.BeforePopupCommandKey)
            For Each item In commands
                If IsConcerned(item, CType(sender, Control)) Then
                    item.Invoke(Nothing)
                    Exit For
                End If
            Next
        End If

        ' ToolObject is cast directly. Any other tool type raises InvalidCastException here.
        CType(tagAction.ToolObject, Drived.PopupMenuTool).ShowPopup()
    End Sub

    ''' <summary>
    ''' A command concerns a control when the command's owner is that control itself, or when the
    ''' owner is an IControlManager that reports owning the control. Every other owner gives False.
    ''' </summary>
    Private Function IsConcerned(ByVal item As Command, ByVal ctrl As Control) As Boolean
        If item.MethodOwner Is ctrl Then Return True

        Dim imng As IControlManager = TryCast(item.MethodOwner, IControlManager)
        If Not imng Is Nothing Then
            Return imng.IsControlOwner(ctrl)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Property names not listed in the cases below are ignored.
    ''' </summary>
    Private Sub SchedulerApplication_PropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged

        Select Case CStr(e.PropertyName)

            Case "MainForm"
                If e.NewPropertyValue IsNot Nothing Then
                    MainForm.BackColor = Braretix.Scheduler.Tool.Color.BackColor
                    ' The icon is a clone of the "Schedule" image, cast to Icon.
                    MainForm.Icon = CType(GetScheduleImage("Schedule").Clone, Icon)
                End If
            Case "PlatForm"
                ' The old platform's handlers are removed before the new one's are added. This
                ' stops a replaced platform from still calling into this object and stops events
                ' from being handled twice.
                If e.OldPropertyValue IsNot Nothing Then
                    RemoveHandler CType(e.OldPropertyValue, PlatForm).PropertyChanged, AddressOf PlatFormPropertyChanged
                    RemoveHandler CType(e.OldPropertyValue, PlatForm).DeviceConnectionStateChanged, AddressOf OnDevicePlatformDeviceStateChanged
                    RemoveHandler CType(e.OldPropertyValue, PlatForm).DeviceTimeChanged, AddressOf OnDeviceTimeChanged
                End If

                If e.NewPropertyValue IsNot Nothing Then
                    AddHandler CType(e.NewPropertyValue, PlatForm).PropertyChanged, AddressOf PlatFormPropertyChanged
                    AddHandler CType(e.NewPropertyValue, PlatForm).DeviceConnectionStateChanged, AddressOf OnDevicePlatformDeviceStateChanged
                    AddHandler CType(e.NewPropertyValue, PlatForm).DeviceTimeChanged, AddressOf OnDeviceTimeChanged

                    ' Device date and time are refreshed once, as soon as the new platform is
                    ' wired.
                    UpdateDeviceDateTimeInfo()
                End If

            Case "ControlType"
                ' State buttons and enum item visibilities are reset for the new control type
                ' before the schedule type info is refreshed.
                ResetStateButtons(ControlType)
                ResetEnumItemsVisibilities(ControlType)

                UpdateScheduleTypeInfo()

            Case "Device"
                ' The platform is rebuilt from the new device first, because the connection
                ' status, control type and the flags below all read PlatForm.
                CreatePlatForm()
                UpdateConnectionStatus(True)
                InitializeControlType()
                ' A device change may keep the control type: the new platform's menus (File > Remove) are set again here.
                ResetEnumItemsVisibilities(ControlType)
                If Device IsNot Nothing AndAlso PlatForm IsNot Nothing Then
                    BooleanEnumModifiable = PlatForm.IsBooleanEnumModiable
                    EnumModifiable = PlatForm.IsEnumModiable
                    ' ChangeType is shown only when the platform supports more than two schedule
                    ' types. For example, 3 types shows it and 2 types hides it.
                    ToolBarsManager.Tools(EditMenu.ChangeType.ToString()).SharedProps.Visible = PlatForm.GetSupportScheduleTypes.Count > 2
                End If
            Case "ModifyEnum"
                ' NewPropertyValue is expected to hold a Type, which is passed on to the schedule
                ' manager.
                ScheduleManager.ResetEnum(CType(e.NewPropertyValue, Type))
            Case "StateButton"
                ResetMenuToolbarAvailabilities(CType(e.NewPropertyValue, CurrentView))
            Case "EnumModifiable"
                ResetEditEnumTool()
            Case "AsPlugin"
                ResetExitButtonDisplayName()
        End Select
    End Sub

    ''' <summary>
    ''' EditEnum is visible only when EnumModifiable is set and the current schedule's type name is
    ''' neither "Occupancy" nor "Boolean". With no schedule, both checks are False, so visibility
    ''' follows EnumModifiable alone.
    ''' </summary>
    Private Sub ResetEditEnumTool()
        If ToolBarsManager Is Nothing Then Exit Sub

        Dim isVisible As Boolean = False

        ' If reading the schedule throws, isVisible stays False and the tool is hidden. Failures
        ' when setting visibility are also swallowed.
        Try
            Dim isOccupancy As Boolean = ScheduleManager.Schedule IsNot Nothing AndAlso ScheduleManager.Schedule.Type.Name.Equals("Occupancy")
            Dim isBoolean As Boolean = ScheduleManager.Schedule IsNot Nothing AndAlso ScheduleManager.Schedule.Type.Name.Equals("Boolean")
            isVisible = EnumModifiable AndAlso (Not isOccupancy AndAlso Not isBoolean)
        Catch ex As Exception
        End Try

        Try
            ToolBarsManager.Tools(EditMenu.EditEnum.ToString()).SharedProps.Visible = isVisible
        Catch ex As Exception
        End Try

    End Sub

    Private Sub ComboBoxMouseDown(sender As Object, e As MouseEventArgs)
        ' Only a right click opens the Rename popup. Other buttons do nothing.
        If e.Button = MouseButtons.Right Then
            CType(ToolBarsManager.Tools(ToolIds.Rename.ToString()), PopupMenuTool).ShowPopup()
        End If
    End Sub

    Private Sub ResetExitButtonDisplayName()
        ' When AsPlugin is True, the caption is "Exit" and the connect and About items plus the
        ' minimize box are shown. When it is False, the caption becomes "Close" and those are
        ' hidden.
        ToolBarsManager.Tools(FileMenu.Exit.ToString()).SharedProps.Caption = CStr(IIf(AsPlugin, "Exit", "Close"))
        ToolBarsManager.Tools(FileMenu.ConnectToDevice.ToString()).SharedProps.Visible = AsPlugin
        ToolBarsManager.Tools(FileMenu.ConnectToServer.ToString()).SharedProps.Visible = AsPlugin
        ToolBarsManager.Tools(HelpMenu.About.ToString()).SharedProps.Visible = AsPlugin

        MainForm.MinimizeBox = AsPlugin

    End Sub

    Private Sub InitializeMenu(ByVal manager As UltraToolbarsManager)

        ' Tools must exist before any of the key lookups below, because a missing key makes them
        ' fail.
        Dim tc As ToolsConstructor = New ToolsConstructor(Me, ToolBarsManager)

        tc.CreateTools()

        ' Only the CopyDay entry inside the day-view popup gets its caption replaced.
        ResetSpecialEnumDisplayName(ToolIds.DayViewMenu.ToString(), DayViewMenu.CopyDay)

        ToolBarsManager.Tools(ViewMenu.MainMenu.ToString()).SharedProps.Enabled = False
        ToolBarsManager.Tools(ViewMenu.MainMenu.ToString()).SharedProps.Visible = False

        ToolBarsManager.Tools(ViewMenu.StatusBar.ToString()).SharedProps.Visible = False
        ToolBarsManager.Tools(ViewMenu.ToolBar.ToString()).SharedProps.Visible = False
        ToolBarsManager.Tools(SaveMenu.SaveChangedDataToDatabaseDevice.ToString()).SharedProps.Visible = False
        ToolBarsManager.Tools(SaveMenu.ReSaveDataToDatabaseDevice.ToString()).SharedProps.Visible = False
        ToolBarsManager.Tools(ViewMenu.ToolBar.ToString()).SharedProps.Visible = False

        ' Entries are removed from this popup's own tool collection by key, so each key has to be
        ' present.
        With CType(ToolBarsManager.Tools(ToolIds.Save.ToString()), PopupMenuTool)
            .Tools.Remove(.Tools(SaveMenu.SaveToSchedules.ToString()))
            .Tools.Remove(.Tools(SaveMenu.SaveToCalendars.ToString()))
        End With
        With CType(ToolBarsManager.Tools(ToolIds.Import.ToString()), PopupMenuTool)
            .Tools.Remove(.Tools(ImportMenu.ImportFromSchedule.ToString()))
            .Tools.Remove(.Tools(ImportMenu.ImportFromCalendar.ToString()))
        End With


        ' The manager parameter is used only here. Every other step goes through the
        ' ToolBarsManager property.
        manager.Visible = True
    End Sub

    ''' <summary>
    ''' Reads the ToolAttribute of the enum member. It sets the caption of that tool's instance
    ''' inside the given popup only, through InstanceProps, and leaves the shared caption alone.
    ''' </summary>
    Private Sub ResetSpecialEnumDisplayName(ByVal menuKey As String, ByVal value As [Enum])
        Dim popup As PopupMenuTool = CType(ToolBarsManager.Tools(menuKey), PopupMenuTool)
        Dim att As ToolAttribute = Braretix.Scheduler.Tool.Attribute.GetEnumMemberAttribute(Of ToolAttribute)(value)
        popup.Tools(att.Key).InstanceProps.Caption = att.DisplayName
    End Sub

#Region "Action"
    <Action(ToolIds.CurrentView, GetType(CurrentView), ToolIds.CurrentView)>
    Private Sub StateButtonLink(ByVal value As ToolAttribute)
        If Manual Then Exit Sub
        ' While Manual is True the click is ignored. Otherwise the state button named by the
        ' clicked item is toggled.
        StateButtons(value.Item.ToString()).Checked = Not StateButtons(value.Item.ToString()).Checked
    End Sub

#End Region

#End Region

#Region "Methods"
    ''' <summary>
    ''' The flag is stored in the popup tool's Tag, and GetMenuFlag reads it back from there.
    ''' </summary>
    Friend Sub SetMenuFlag(ByVal index As MenuFlag, ByVal menukey As String)
        CType(ToolBarsManager.Tools(menukey), PopupMenuTool).Tag = index
    End Sub

    Friend Function GetMenuFlag(ByVal menuKey As String) As MenuFlag
        Dim tb As PopupMenuTool = CType(ToolBarsManager.Tools(menuKey), PopupMenuTool)
        ' When Tag holds no numeric value, for example because it was never set, MenuFlag.Popup is
        ' returned.
        If IsNumeric(tb.Tag) Then
            Return CType(Convert.ChangeType(tb.Tag, GetType(MenuFlag)), MenuFlag)
        End If
        Return MenuFlag.Popup
    End Function

    ''' <summary>
    ''' Fills CustomEnumItems with the sorted members of typevalue and opens the list editor on
    ''' them. It returns the rebuilt enumeration type when the editor is accepted, and Nothing
    ''' otherwise.
    ''' </summary>
    Public Function ModifyEnum(ByVal typevalue As Type, ByVal enableSelectEnumButton As Boolean, ByVal enableAddButton As Boolean) As Type

        Dim propertyDisplayName As String = Braretix.Scheduler.Tool.Attribute.GetPropertyDisplayName(MainControl, MainControl.CustomEnumItems.GetType)
        Dim enumItems As EnumEditorList = MainControl.CustomEnumItems
        With enumItems
            Dim dnAtt As DisplayNameAttribute = Braretix.Scheduler.Tool.Attribute.GetTypeDisplayNameAttribute(typevalue)
            .Clear()
            For Each item As [Enum] In Braretix.Scheduler.Tool.[Enum].GetSortedValues(typevalue)
                Dim att As DisplayNameAttribute = Braretix.Scheduler.Tool.Attribute.GetDisplayNameAttribute(item)
                ' Each item takes the member's Int32 value and its display name, which is used
                ' twice, plus the attribute's numeric value.
                Dim eitem As EnumEditorItem = New EnumEditorItem(Convert.ToInt32(item), att.DisplayName, att.NumericValue, att.DisplayName)
                If TypeOf att Is DefaultValueAttribute Then
                    eitem.Default = CType(att, DefaultValueAttribute).Default
                End If
                .Add(eitem)
            Next
            ' EnumName is set only when the type carries a display-name attribute. Otherwise it is
            ' not assigned here.
            If enumItems IsNot Nothing AndAlso dnAtt IsNot Nothing Then
                .EnumName = dnAtt.DisplayName
            End If
        End With

        ' The two flags go to the editor to enable its select-enum and add buttons. The editor
        ' title is "Enumeration Editor".
        Dim startor As CollectionEditorStartor(Of EnumEditorItem) = New CollectionEditorStartor(Of EnumEditorItem)(Nothing, MainControl, propertyDisplayName, New EnumListEditor(enableSelectEnumButton, enableAddButton, String.Format("{0} Editor", "Enumeration")), MainControl.CustomEnumItems)

        If ShowEnumListEditor(startor, False) Then
            ' Display names are normalized first, then names and indexes. After that,
            ' UpdateEnumeration builds the type by looking up display name and members.
            Braretix.Scheduler.Tool.Text.ResetDisplayNames(MainControl.CustomEnumItems)
            Braretix.Scheduler.Tool.Text.ResetNamesAndIndex(MainControl.CustomEnumItems)
            Return Braretix.Scheduler.Tool.[Enum].UpdateEnumeration(MainControl.CustomEnumItems.EnumName, MainControl.CustomEnumItems, Braretix.Scheduler.Tool.EnumLookupMethod.ByDisplayNameAndMembers)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Works like ModifyEnum, but starts from an emptied list and an editor with default buttons.
    ''' </summary>
    Public Function CreateNewEnum() As Type
        Dim propertyDisplayName As String = Braretix.Scheduler.Tool.Attribute.GetPropertyDisplayName(MainControl, MainControl.CustomEnumItems.GetType)
        MainControl.CustomEnumItems.Clear()
        Dim startor As CollectionEditorStartor(Of EnumEditorItem) = New CollectionEditorStartor(Of EnumEditorItem)(Nothing, MainControl, propertyDisplayName, New EnumListEditor(), MainControl.CustomEnumItems)

        If ShowEnumListEditor(startor, True) Then
            Braretix.Scheduler.Tool.Text.ResetDisplayNames(MainControl.CustomEnumItems)
            Braretix.Scheduler.Tool.Text.ResetNamesAndIndex(MainControl.CustomEnumItems)
            Return Braretix.Scheduler.Tool.[Enum].UpdateEnumeration(MainControl.CustomEnumItems.EnumName, MainControl.CustomEnumItems, Braretix.Scheduler.Tool.EnumLookupMethod.ByDisplayNameAndMembers)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only when the dialog ends with OK and the list has at least one item. Cancel,
    ''' or OK on an empty list, returns False.
    ''' </summary>
    Private Function ShowEnumListEditor(ByVal startor As CollectionEditorStartor(Of EnumEditorItem), ByVal isCreating As Boolean) As Boolean
        If startor.Show = DialogResult.OK AndAlso MainControl.CustomEnumItems.Count > 0 Then

            ' A missing name shows an error and reopens the same editor with the edits kept. Each
            ' retry recurses one level deeper.
            If String.IsNullOrEmpty(MainControl.CustomEnumItems.EnumName) Then
                MessageBox.Show(String.Format("The enumeration does not have a name."), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ShowEnumListEditor(startor, isCreating)
            End If

            ' The lower-cased comparison matches the reserved names in any case. For example,
            ' "BOOLEAN" is refused the same way as "Boolean".
            Select Case MainControl.CustomEnumItems.EnumName.ToLower
                Case "Boolean".ToLower, "Occupancy".ToLower
                    MessageBox.Show(String.Format("The ""{0}"" and ""{1}"" are reserved words and could not be used as name for a custom enumeration.", "Boolean", "Occupancy"), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return ShowEnumListEditor(startor, isCreating)
            End Select


            Return True
        End If

        Return False

    End Function

#Region "Dispose"
    Protected Overridable Sub Dispose(isDisposing As Boolean)
        ' The Disposed guard makes repeat calls do nothing. Disposed is set even when isDisposing
        ' is False, or when teardown throws, because exceptions are swallowed.
        If Not Disposed Then
            If isDisposing Then
                ' Disposing stays True only while teardown runs. The Finally block resets it.
                Disposing = True
                Try

                    ' Handlers are detached first, so the objects disposed below can no longer
                    ' call back into this instance.
                    RemoveHandlers()

                    Try
                        InfoClearTimer.[Stop]()
                        InfoClearTimer.Enabled = False
                    Catch ex As Exception
                    End Try

                    ' The static Instance is cleared only when it refers to this object, so
                    ' another live instance is kept.
                    If Instance IsNot Nothing AndAlso Instance Is Me Then
                        Instance = Nothing
                    End If
                    Braretix.Scheduler.Tool.RunTime.Dispose(InfoClearTimer)

                    Braretix.Scheduler.Tool.RunTime.Dispose(ScheduleManager)
                    Braretix.Scheduler.Tool.RunTime.Dispose(CalendarManager)
                    Braretix.Scheduler.Tool.RunTime.Dispose(PlatForm)

                    Braretix.Scheduler.Tool.RunTime.Dispose(ComboBoxCurrentControl)
                    Braretix.Scheduler.Tool.RunTime.Dispose(ToolBarsManager)
                    Braretix.Scheduler.Tool.RunTime.Dispose(MainForm)

                Catch ex As Exception
                Finally
                    Disposing = False
                End Try
            End If

            Disposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Finalization is suppressed after the managed teardown has run.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Detaches the handlers this class wires to its form, combo box, status bar, toolbars,
    ''' managers, registered controls and runtime manager. It reads the backing fields directly.
    ''' </summary>
    Private Sub RemoveHandlers()
        'Dispose Event
        RemoveHandler m_MainForm.Shown, AddressOf MainFormShown
        RemoveHandler m_ComboBoxCurrentControl.SelectedIndexChanged, AddressOf ComboBoxCurrentControlSelectedIndexChanged
        RemoveHandler CType(m_StatusBar, Control).VisibleChanged, AddressOf StatusBarVisibleChanged
        RemoveHandler Me.m_ToolBarsManager.ToolClick, AddressOf ToolbarsManagerToolClick
        ' The platform can be Nothing, so its three handlers are removed only when it exists.
        If Not Me.m_PlatForm Is Nothing Then
            RemoveHandler Me.m_PlatForm.PropertyChanged, AddressOf PlatFormPropertyChanged
            RemoveHandler Me.m_PlatForm.DeviceConnectionStateChanged, AddressOf OnDevicePlatformDeviceStateChanged
            RemoveHandler Me.m_PlatForm.DeviceTimeChanged, AddressOf OnDeviceTimeChanged
        End If
        ' Both managers' PropertyChanged events are detached from PlatFormPropertyChanged, the
        ' same handler the platform uses.
        RemoveHandler m_ScheduleManager.PropertyChanged, AddressOf PlatFormPropertyChanged
        RemoveHandler m_CalendarManager.PropertyChanged, AddressOf PlatFormPropertyChanged
        RemoveHandler m_MainForm.FormClosing, AddressOf FormClosing
        RemoveHandler m_ComboBoxCurrentControl.MouseDown, AddressOf ComboBoxMouseDown
        ' Every registered control loses the ControlMouseDown handler.
        For Each ctrl In m_Controls.Values
            RemoveHandler ctrl.MouseDown, AddressOf ControlMouseDown
        Next

        ' The runtime manager singleton may be Nothing, so it is checked before detaching.
        If (SchedulerApplicationRuntimeManager.Instance IsNot Nothing) Then
            RemoveHandler SchedulerApplicationRuntimeManager.Instance.ObjectServerConnected, AddressOf OnObjectServerConnected
        End If
    End Sub


#End Region

#End Region

#Region "Action"


    Private Sub ToolbarsManagerToolClick(sender As Object, e As ToolClickEventArgs)
        ' The info area is cleared on every click, even when Manual suppresses the action.
        ClearInfo(1)
        If (Not Manual) Then
            ' Tools that are not Drived.ITool are ignored.
            Dim clickedTool = TryCast(ToolBarsManager.Tools(e.Tool.Key), Drived.ITool)
            If clickedTool IsNot Nothing Then
                ' The wait cursor is shown while the command runs and is restored in Finally. A
                ' failing command is logged and not rethrown.
                Try
                    Cursor.Current = Cursors.WaitCursor
                    Action(clickedTool.Info)
                Catch ex As Exception
                    Logger.Error(String.Format("An error occurred while executing the commnad {0}:", clickedTool.Info.DisplayName), ex)
                Finally
                    Cursor.Current = Cursors.Default
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commands are looked up under the item's key. When that key is missing, the first parent id
    ''' is used instead, and this assumes ParentIds has at least one entry. Returns True only when a
    ''' command was invoked, with value as its single argument.
    ''' </summary>
    Private Function Action(ByVal value As ToolAttribute) As Boolean
        Dim current As Command = Nothing
        current = Me.GetMethodFromFocusedControl(If(Functions.ContainsKey(value.Item.ToString), Functions(value.Item.ToString), If(Functions.ContainsKey(value.ParentIds(0).ToString), Functions(value.ParentIds(0).ToString), Nothing)))
        If current IsNot Nothing Then
            current.Invoke(New Object() {value})
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' An empty or missing list gives Nothing. A single command is returned whether or not its
    ''' owner has focus. With several commands, the first one owned by a focused IControlManager
    ''' wins, and if none is focused, Nothing is returned and Action does nothing.
    ''' </summary>
    Private Function GetMethodFromFocusedControl(ByVal value As List(Of Command)) As Command
        Dim controlManager As IControlManager
        If value Is Nothing OrElse value.Count = 0 Then
            Return Nothing
        Else
            Select Case value.Count

                Case 1
                    Return value(0)
                Case Else
                    For Each item As Command In value
                        controlManager = TryCast(item.MethodOwner, IControlManager)
                        If Not controlManager Is Nothing AndAlso controlManager.Focused Then
                            Return item
                        End If
                    Next
            End Select
            Return Nothing
        End If
    End Function

#Region " ToolBars"

    ''' <summary>
    ''' Changes the time slot interval of the week and time views
    ''' </summary>
    ''' <param name="value">The tool attribute of the selected scaling</param>
    ''' <remarks></remarks>
    <Action(ToolIds.DayViewTimeScaling, GetType(DayViewTimeScalingMenu), ToolIds.DayViewTimeScaling)>
    Private Sub ChangingTimeScaling(ByVal value As ToolAttribute)

        ' The attribute's numeric value is converted to Int32 and cast straight to the interval
        ' enum.
        Dim timeInterval As TimeSlotInterval = CType(Convert.ToInt32(value.NumericValue), TimeSlotInterval)
        ' An interval of sixty minutes gets 24-hour labels. Any other interval gets twelve-hour
        ' half-day labels. The same rule is applied to both views before their intervals change.
        MainControl.WeekView.TimeSlotDescriptorLabelStyle = CType(IIf(timeInterval = TimeSlotInterval.SixtyMinutes, TimeSlotDescriptorLabelStyle.TwentyFourHour, TimeSlotDescriptorLabelStyle.TwelveHourHalfDay), TimeSlotDescriptorLabelStyle)
        MainControl.TimeView.TimeSlotDescriptorLabelStyle = CType(IIf(timeInterval = TimeSlotInterval.SixtyMinutes, TimeSlotDescriptorLabelStyle.TwentyFourHour, TimeSlotDescriptorLabelStyle.TwelveHourHalfDay), TimeSlotDescriptorLabelStyle)

        MainControl.WeekView.TimeSlotInterval = timeInterval
        MainControl.TimeView.TimeSlotInterval = timeInterval
    End Sub

#End Region

#End Region

End Class
