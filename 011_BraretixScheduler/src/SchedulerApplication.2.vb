' Connects the main form's controls to this application: it finds the designer-created toolbars
' manager and the status bar inside the form, wires form, combo box, toolbar and manager events,
' and builds the status bar panels. It then keeps menu tools, view state buttons and status panels
' in step as the user switches between the schedule and calendar controls. State buttons found by
' reflection are stored in m_Buttons under their ActionAttribute key, and ResetStateButtons and
' ResetMonthButtonDisplayName read them back by CurrentView name, so InitializeControlCollection
' must run before those two. Status bar updates that may arrive from another thread are re-posted
' to the UI thread with BeginInvoke.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections.Generic
Imports System.ComponentModel

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar

Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Model.Data

Partial Public Class SchedulerApplication
    Implements IDisposable
#Region "Initialize"

    ''' <summary>
    ''' Both managers' PropertyChanged events go to the same handler. Every m_ field used here must
    ''' already be assigned by InitializeMainControls, SetToolbarsManager and SetStatusBar, because
    ''' adding a handler to an event of a Nothing reference throws.
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler m_MainForm.Shown, AddressOf MainFormShown
        AddHandler m_ComboBoxCurrentControl.SelectedIndexChanged, AddressOf ComboBoxCurrentControlSelectedIndexChanged
        AddHandler m_StatusBar.VisibleChanged, AddressOf StatusBarVisibleChanged
        AddHandler m_ToolBarsManager.ToolClick, AddressOf ToolbarsManagerToolClick
        AddHandler m_ScheduleManager.PropertyChanged, AddressOf PlatFormPropertyChanged
        AddHandler m_CalendarManager.PropertyChanged, AddressOf PlatFormPropertyChanged
        AddHandler m_MainForm.FormClosing, AddressOf FormClosing
        AddHandler m_ComboBoxCurrentControl.MouseDown, AddressOf ComboBoxMouseDown
    End Sub

    ''' <summary>
    ''' The combo box is taken from MainControl, and each manager is given this application
    ''' instance.
    ''' </summary>
    Private Sub InitializeMainControls()
        ComboBoxCurrentControl = MainControl.ComboBoxCurrentControl
        ScheduleManager = New ScheduleManager(Me)
        CalendarManager = New CalendarManager(Me)
    End Sub

    ''' <summary>
    ''' Designer-created components such as the toolbars manager are not in the form's Controls, so
    ''' the form's non-public "components" field is read by reflection and its contents are
    ''' searched. The first UltraToolbarsManager found is kept. The result is False when there is no
    ''' form, no container, or no such manager; a reflection failure is logged and also gives False.
    ''' </summary>
    Private Function SetToolbarsManagerFromMainForm() As Boolean
        If MainForm Is Nothing Then Return False
        Try
            Dim components As IContainer = Nothing
            components = CType(MainForm.GetType().InvokeMember("components", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.GetField Or System.Reflection.BindingFlags.Instance, Nothing, MainForm, Nothing), IContainer)

            If components IsNot Nothing Then
                For Each item As Component In components.Components
                    If TypeOf item Is UltraToolbarsManager Then
                        ToolBarsManager = CType(item, UltraToolbarsManager)
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            Logger.Error("", ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The ribbon is hidden in both branches; the application menu image is set only when a manager
    ''' was found on the form.
    ''' </summary>
    Private Sub SetToolbarsManager()
        If Not SetToolbarsManagerFromMainForm() Then
            ToolBarsManager.Ribbon.Visible = False
        Else
            ToolBarsManager.Ribbon.ApplicationMenuButtonImage = GetScheduleImage("Schedule").ToBitmap
            ToolBarsManager.Ribbon.Visible = False
        End If
    End Sub
#End Region

#Region "Toolbar Information"
    ''' <summary>
    ''' Unless the day button is already checked, the week view tool starts checked. The status bar
    ''' and toolbar are forced visible and their View menu tools are checked to match. The main menu
    ''' tool only mirrors the menu's current visibility. The time scale starts at sixty minutes, and
    ''' the three list item images used for valid, invalid and warning rows are loaded here.
    ''' </summary>
    Private Sub InitializeIndicatorTools()
        If Not MainControl.StateButtonDay.Checked Then
            CheckStateButton(CurrentView.WeekView.ToString(), True)
        End If
        SetStatusBar(MainForm.Controls)
        If StatusBar IsNot Nothing Then
            StatusBar.Visible = True
            CheckStateButton(ViewMenu.StatusBar.ToString, StatusBar.Visible)
            InitializeStatusBar()
        End If
        If MainMenu IsNot Nothing Then
            CheckStateButton(ViewMenu.MainMenu.ToString, MainMenu.Visible)
        End If
        If Toolbar IsNot Nothing Then
            Toolbar.Visible = True
            CheckStateButton(ViewMenu.ToolBar.ToString, Toolbar.Visible)
        End If
        CheckStateButton(DayViewTimeScalingMenu.SixtyMinutes.ToString, True)
        ValidListViewImage = GetScheduleImage("ListItem").ToBitmap()
        InvalidListViewImage = GetScheduleImage("ListItemRed").ToBitmap()
        WarningListViewImage = GetScheduleImage("ListItemYellow").ToBitmap()
    End Sub
    ''' <summary>
    ''' Six panels are created and keyed by name, and the rest of the class looks them up by these
    ''' keys, so a renamed key must change everywhere. The Info panel is handed to the Main form and
    ''' springs to fill whatever width the others leave.
    ''' </summary>
    Private Sub InitializeStatusBar()
        If StatusBar Is Nothing Then Exit Sub
        StatusBar.Panels.Clear()
        StatusBar.BorderStylePanel = UIElementBorderStyle.Solid
        CType(MainForm, Main).StatusBar = StatusBar.Panels.Add("Info", "", CType(11, PanelStyle))
        StatusBar.Panels.Add("ScheduleType", "", CType(11, PanelStyle))
        StatusBar.Panels.Add("DateTime", "", CType(11, PanelStyle))
        StatusBar.Panels.Add("DeviceName", "", CType(11, PanelStyle))
        StatusBar.Panels.Add("NetworkInterface", "", CType(11, PanelStyle))
        StatusBar.Panels.Add("DeviceState", "", CType(11, PanelStyle))
        StatusBar.Panels("Info").SizingMode = PanelSizingMode.Spring
        StatusBar.Panels("DeviceName").ToolTipText = "The current device"
        StatusBar.Panels("ScheduleType").ToolTipText = "The current schedule type"
        StatusBar.Panels("DeviceState").ToolTipText = "The device connection"
        StatusBar.Panels("NetworkInterface").ToolTipText = "The network connection"
        StatusBar.Panels("DateTime").ToolTipText = "The device date time"

        'Init status bar panels' maximum width.
        UpdateStatusBarPanelWith("Type: " + Tool.Enum.GetEnumDisplayName(ScheduleType.UnsignedInteger), "ScheduleType", 600)
        ' Each panel is first filled with sample text so that UpdateStatusBarPanelWith fixes its
        ' width, and then cleared. The date time panel is sized from the current local time in
        ' DeviceDateTimeFormat, then emptied and hidden until UpdateDeviceDateTimeInfo shows a
        ' real device time.
        StatusBar.Panels("ScheduleType").Text = String.Empty
        StatusBar.Panels("DateTime").Text = DateTime.Now.ToString(DeviceDateTimeFormat)
        UpdateStatusBarPanelWith(StatusBar.Panels("DateTime").Text, "DateTime", 600)
        StatusBar.Panels("DateTime").Text = String.Empty
        StatusBar.Panels("DateTime").Visible = False
    End Sub
    ''' <summary>
    ''' Calls from other threads are re-posted to the status bar's thread with the same arguments. A
    ''' non-empty message with clearMessage True hands timed clearing to ClearInfo(5). With
    ''' clearMessage False the info timer is stopped, so the text stays until something else
    ''' replaces it. An empty value with clearMessage True leaves the timer untouched and simply
    ''' blanks the panel.
    ''' </summary>
    Public Sub ShowMessage(ByVal value As String, Optional ByVal clearMessage As Boolean = True)
        If Disposed OrElse StatusBar Is Nothing OrElse StatusBar.IsDisposed Then Exit Sub
        If m_StatusBar.InvokeRequired Then
            m_StatusBar.BeginInvoke(New ShowMessageCallback(AddressOf ShowMessage), New Object() {value, clearMessage})
        Else
            If Not String.IsNullOrEmpty(value) AndAlso clearMessage Then
                ClearInfo(5)
            ElseIf Not clearMessage Then
                If InfoClearTimer.Enabled Then
                    InfoClearTimer.Stop()
                    InfoClearTimer.Enabled = False
                End If
            End If
            StatusBar.Panels("Info").Text = value
        End If
    End Sub

    Private Function GetShortTimePartten() As String
        Dim timeSeparator = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
        ' Drops the seconds together with the separator before them, then any other lowercase "s",
        ' merges a doubled separator and trims separators from both ends. For example "HH:mm:ss"
        ' becomes "HH:mm" and "h:mm:ss tt" becomes "h:mm tt".
        Return Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern.Replace(timeSeparator + "ss", "").Replace(timeSeparator + "s", "").Replace("s", "").Replace(timeSeparator + timeSeparator, timeSeparator).Trim(timeSeparator)
    End Function
    ''' <summary>
    ''' The width is the smaller of the panel's auto-size width and maxSize. For example, text
    ''' needing 750 pixels with a limit of 600 gives 600, while 120 gives 120. The width is written
    ''' only when it differs from the current one.
    ''' </summary>
    Private Sub UpdateStatusBarPanelWith(ByVal text As String, ByVal key As String, ByVal maxSize As Integer)
        StatusBar.Panels(key).Text = text
        Dim value = Math.Min(StatusBar.Panels(key).AutoSizeWidth, maxSize)
        If StatusBar.Panels(key).Width <> value Then
            StatusBar.Panels(key).Width = value
        End If
    End Sub

    Private Sub UpdateDeviceNamePanel(ByVal deviceName As String)
        UpdateStatusBarPanelWith(deviceName, "DeviceName", 600)
    End Sub
    ''' <summary>
    ''' Without a device, the name panel reads "No Device", the state text is cleared and the
    ''' network panel is hidden. With a device, ResetDeviceStatus may run later on the UI thread, so
    ''' the panels set after it here can be updated before the state panel.
    ''' </summary>
    Private Sub UpdateConnectionStatus(ByVal refresh As Boolean)
        If StatusBar Is Nothing OrElse StatusBar.IsDisposed Then Exit Sub
        If PlatForm Is Nothing OrElse PlatForm.Device Is Nothing Then
            StatusBar.Panels("DeviceName").Text = "No Device"
            StatusBar.Panels("DeviceState").Text = String.Empty
            StatusBar.Panels("NetworkInterface").Visible = False
        Else
            ResetDeviceStatus(refresh)
            StatusBar.Panels("NetworkInterface").Text = PlatForm.GetNetwrokInterfaceInfo()
            StatusBar.Panels("NetworkInterface").Visible = PlatForm.IsNetworkInterfaceSupported()
            UpdateDeviceNamePanel(PlatForm.Device.Path)
            RefreshMainFormText()
        End If
    End Sub

    ''' <summary>
    ''' The null check sits inside the UI-thread branch because the status bar can be disposed
    ''' between posting and running. The refresh flag is passed straight to DeviceIsOnline. Both
    ''' states are bold, green for connected and dark red for disconnected, and the panel is resized
    ''' to its new text before online operations are reset with False.
    ''' </summary>
    Private Sub ResetDeviceStatus(ByVal refresh As Boolean)
        If m_StatusBar.InvokeRequired Then
            m_StatusBar.BeginInvoke(New RefreshCallback(AddressOf ResetDeviceStatus), New Object() {refresh})
        Else
            If StatusBar Is Nothing OrElse StatusBar.IsDisposed Then Exit Sub
            If PlatForm.DeviceIsOnline(refresh) Then
                StatusBar.Panels("DeviceState").Text = "CONNECTED"
                StatusBar.Panels("DeviceState").Appearance.FontData.Bold = DefaultableBoolean.True
                StatusBar.Panels("DeviceState").Appearance.ForeColor = Color.Green
            Else
                StatusBar.Panels("DeviceState").Text = "DISCONNECTED"
                StatusBar.Panels("DeviceState").Appearance.FontData.Bold = DefaultableBoolean.True
                StatusBar.Panels("DeviceState").Appearance.ForeColor = Color.DarkRed
            End If
            UpdateStatusBarPanelWith(StatusBar.Panels("DeviceState").Text, "DeviceState", 600)
            UpdateOnlineOperation(False)
        End If
    End Sub

    ''' <summary>
    ''' The panel is shown only when the platform reports a non-empty device time; its width stays
    ''' capped at 600.
    ''' </summary>
    Private Sub UpdateDeviceDateTimeInfo()
        If m_StatusBar.InvokeRequired Then
            m_StatusBar.BeginInvoke(New DeviceTimeCallback(AddressOf UpdateDeviceDateTimeInfo))
        Else
            StatusBar.Panels("DateTime").Text = PlatForm.DeviceTime
            UpdateStatusBarPanelWith(StatusBar.Panels("DateTime").Text, "DateTime", 600)
            StatusBar.Panels("DateTime").Visible = Not String.IsNullOrEmpty(PlatForm.DeviceTime)
        End If
    End Sub

    ''' <summary>
    ''' Nothing changes when there is no device. The type panel is hidden while the calendar control
    ''' is active or no schedule is loaded; otherwise it shows the schedule's type display name.
    ''' </summary>
    Private Sub UpdateScheduleTypeInfo()
        If PlatForm Is Nothing OrElse PlatForm.Device Is Nothing Then Exit Sub
        If ScheduleManager.Schedule Is Nothing OrElse ControlType = UI.Enums.ControlType.CalendarType Then
            StatusBar.Panels("ScheduleType").Visible = False
        Else
            StatusBar.Panels("ScheduleType").Visible = True
            StatusBar.Panels("ScheduleType").Text = "Type: " + Tool.Enum.GetEnumDisplayName(ScheduleManager.Schedule.TypeCode)
        End If
    End Sub

    ''' <summary>
    ''' The search is depth-first through nested control collections. Return leaves only the current
    ''' level, so the caller's loop keeps going, and with several status bars the one reached last
    ''' is kept.
    ''' </summary>
    Private Sub SetStatusBar(ByVal items As Control.ControlCollection)
        For Each item As Control In items
            If TypeOf item Is UltraStatusBar Then
                StatusBar = CType(item, UltraStatusBar)
                Return
            Else
                SetStatusBar(item.Controls)
            End If
        Next
    End Sub
    ''' <summary>
    ''' The key is an enum member name that must match a toolbar tool key, and that tool must be a
    ''' StateButtonTool for the cast to succeed.
    ''' </summary>
    Private Sub CheckStateButton(ByVal key As String, ByVal value As Boolean)
        CType(ToolBarsManager.Tools(key), Drived.StateButtonTool).Checked = value
    End Sub
#End Region

#Region "Initialize Control Collection"
    ''' <summary>
    ''' Every non-public instance property of MainControl carrying an ActionAttribute is read by
    ''' reflection. State buttons are recorded by the attribute key in StateButtons and m_Buttons,
    ''' and they get the click handler. Their Tag holds the attribute, which StateButtonClick reads.
    ''' Any other control gets its attribute linked to the toolbar tool whose key is the attribute
    ''' ID, and it is stored in Controls under the ID plus the control name. A failure on one
    ''' property is logged and the loop moves on.
    ''' </summary>
    Private Sub InitializeControlCollection()
        Dim maxWidth As Integer = 0
        For Each prop As System.Reflection.PropertyInfo In MainControl.GetType().GetProperties(System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
            Dim attributes As Object() = prop.GetCustomAttributes(False)

            If attributes IsNot Nothing Then
                For Each v In attributes
                    If TypeOf v Is ActionAttribute Then
                        Try
                            Dim tmpControl As Control = CType(MainControl.GetType().InvokeMember(prop.Name, System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetProperty, Nothing, MainControl, Nothing), Control)
                            Dim att As ActionAttribute = CType(v, ActionAttribute)
                            ToolBarsManager.SetContextMenuUltra(CType(tmpControl, Component), v.key)

                            If TypeOf tmpControl Is Win.Controls.Office2007StateButton Then
                                StateButtons.Add(att.Key, CType(tmpControl, Win.Controls.Office2007StateButton))
                                AddHandler tmpControl.Click, AddressOf StateButtonClick
                                tmpControl.Tag = v
                                m_Buttons.Add(CType(v, ActionAttribute).Key, CType(tmpControl, Win.Controls.Office2007StateButton))

                                ' Only visible buttons count toward the minimum form width,
                                ' through the rightmost right edge found.
                                If tmpControl.Visible Then
                                    maxWidth = Math.Max(maxWidth, tmpControl.Left + tmpControl.Width)
                                End If
                            Else
                                att.ToolObject = ToolBarsManager.Tools(att.ID.ToString())
                                Controls.Add(att.ID.ToString + tmpControl.Name, tmpControl)
                                tmpControl.Tag = att
                                AddHandler tmpControl.MouseDown, AddressOf ControlMouseDown
                            End If
                        Catch ex As Exception
                            Logger.Error("An error occurred while initializing control collection:", ex)
                        End Try
                    End If
                Next
            End If
        Next

        ' For example, a rightmost visible button ending at 520 with a 150-pixel combo box gives a
        ' minimum width of 520 + 150 + 40 = 710 at a fixed minimum height of 146.
        MainForm.MinimumSize = New Size(maxWidth + MainControl.ComboBoxCurrentControl.Width + 40, 146)
    End Sub
#End Region

#Region "ToolBar Resetting Menu"

    ''' <summary>
    ''' The schedule control shows every state button. The calendar control hides them all except
    ''' the month button, which becomes the current view. Switching to the schedule control resets
    ''' the view to week.
    ''' </summary>
    Private Sub ResetStateButtons(ByVal index As ControlType)
        Dim isPlatFormControl = index = ControlType.ScheduleType
        For Each stateButton As Win.Controls.Office2007StateButton In m_Buttons.Values
            stateButton.Visible = isPlatFormControl
        Next

        Dim currentViewButton As Win.Controls.Office2007StateButton
        If index = ControlType.CalendarType Then
            currentViewButton = m_Buttons(CurrentView.MonthView.ToString())
            CurrentView = CurrentView.MonthView
        Else
            currentViewButton = m_Buttons(CurrentView.WeekView.ToString())
            CurrentView = CurrentView.WeekView
        End If

        currentViewButton.Visible = True
        currentViewButton.Checked = True
        ResetMonthButtonDisplayName(index)
        CheckStateButton(index.ToString(), True)
        ' The button is passed as the sender of a simulated click, so the toolbar tool's check
        ' state, CurrentView and the PropertyChanged notification are updated exactly as for a
        ' user click.
        StateButtonClick(currentViewButton, Nothing)
    End Sub
    ''' <summary>
    ''' With no schedule, both tools are hidden. Change Type appears only when the platform supports
    ''' more than two schedule types. Edit Enum is visible for Boolean schedules and for enumerated
    ''' schedules other than "Occupancy", as the modifiable flags allow. Because Enabled is first
    ''' set True, its final value at the end equals IsEditEnumEnabled. Change Type is disabled while
    ''' an appointment is being edited.
    ''' </summary>
    Private Sub ResetTypeOperationMenuEnability(ByVal value As Schedule)
        Dim EditEnumTool = ToolBarsManager.Tools(EditMenu.EditEnum.ToString())
        Dim ChangeTypeTool = ToolBarsManager.Tools(EditMenu.ChangeType.ToString())
        If value Is Nothing Then
            EditEnumTool.SharedProps.Visible = False
            ChangeTypeTool.SharedProps.Visible = False
            Return
        End If
        ChangeTypeTool.SharedProps.Visible = PlatForm.SupportedScheduleTypes.Count > 2
        EditEnumTool.SharedProps.Enabled = True
        Select Case value.TypeCode
            Case ScheduleType.Boolean
                EditEnumTool.SharedProps.Visible = BooleanEnumModifiable
                EditEnumTool.SharedProps.Caption = "Edit Boolean Display Names..."
            Case ScheduleType.Enumerated
                If value.Type.Name.Equals("Occupancy") Then
                    EditEnumTool.SharedProps.Visible = False
                    EditEnumTool.SharedProps.Caption = "Edit Enumeration..."
                Else
                    EditEnumTool.SharedProps.Visible = EnumModifiable
                    EditEnumTool.SharedProps.Caption = "Edit Enumeration..."
                End If
            Case Else
                EditEnumTool.SharedProps.Visible = False
        End Select

        EditEnumTool.SharedProps.Enabled = IsEditEnumEnabled() And EditEnumTool.SharedProps.Enabled
        ChangeTypeTool.SharedProps.Enabled = Not IsAppointmentEditing()
    End Sub

    ''' <summary>
    ''' True only when the schedule control is active, its schedule is Boolean or enumerated, and no
    ''' appointment is being edited.
    ''' </summary>
    Private Function IsEditEnumEnabled() As Boolean
        If ControlType = UI.Enums.ControlType.ScheduleType AndAlso ScheduleManager.Schedule IsNot Nothing AndAlso (ScheduleManager.Schedule.TypeCode = ScheduleType.Boolean OrElse ScheduleManager.Schedule.TypeCode = ScheduleType.Enumerated) Then
            Return Not IsAppointmentEditing()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Editing means the AppointmentEditing flag is set and either the week view or the table event
    ''' editor has focus with at least one selected appointment. It is False when there is no
    ''' schedule or no week view agent.
    ''' </summary>
    Private Function IsAppointmentEditing() As Boolean
        If ScheduleManager.Schedule Is Nothing OrElse ScheduleManager.WeekViewManager.EventAgent Is Nothing Then Return False
        Return AppointmentEditing AndAlso ((ScheduleManager.WeekViewManager.Focused AndAlso ScheduleManager.WeekViewManager.EventAgent.CalendarInfo.SelectedAppointments.Count > 0) OrElse (ScheduleManager.TableEventEditorManager.EventsManager.Focused AndAlso ScheduleManager.TableEventEditorManager.EventsManager.EventAgent.CalendarInfo.SelectedAppointments.Count > 0))
    End Function

    ''' <summary>
    ''' The Remove menu is set first, before the early exit, so it is correct even when nothing is
    ''' selected. When the platform or its selected data object is missing, the remaining tools keep
    ''' their previous state.
    ''' </summary>
    Private Sub ResetEnumItemsVisibilities(ByVal index As ControlType)
        If PlatForm Is Nothing OrElse Not PlatForm.RemovableFromDevice Then
            ToolBarsManager.Tools(FileMenu.Remove.ToString).SharedProps.Visible = False
        Else
            ToolBarsManager.Tools(FileMenu.Remove.ToString).SharedProps.Visible = True
            ToolBarsManager.Tools(RemoveMenu.RemoveCurrentItemFromDevice.ToString).SharedProps.Caption = String.Format("Current {0} from Device", If(index = UI.Enums.ControlType.ScheduleType, "Schedule", "Calendar"))
        End If
        If PlatForm Is Nothing OrElse PlatForm.DataManager Is Nothing OrElse PlatForm.DataManager.SelectedDataObject Is Nothing Then Exit Sub

        'Tool Disabled
        ResetTypeOperationMenuEnability(TryCast(PlatForm.DataManager.SelectedDataObject, Schedule))

        ToolBarsManager.Tools(ImportMenu.ImportFromSchedule.ToString()).SharedProps.Visible = index = UI.Enums.ControlType.ScheduleType
        ToolBarsManager.Tools(SaveMenu.SaveToSchedules.ToString()).SharedProps.Visible = index = UI.Enums.ControlType.ScheduleType
        ToolBarsManager.Tools(ImportMenu.ImportFromCalendar.ToString()).SharedProps.Visible = index <> UI.Enums.ControlType.ScheduleType
        ToolBarsManager.Tools(SaveMenu.SaveToCalendars.ToString()).SharedProps.Visible = index <> UI.Enums.ControlType.ScheduleType

        ToolBarsManager.Tools(ClearMenu.CurrentItem.ToString()).SharedProps.Caption = String.Format("Current {0}", IIf(index = UI.Enums.ControlType.ScheduleType, "Schedule", "Calendar"))
        If index = UI.Enums.ControlType.CalendarType Then
            ' A calendar can be cleared only when nothing refers to it; an absent calendar, or a
            ' ReferredBy that is Nothing or empty, also leaves the tool enabled.
            ToolBarsManager.Tools(ClearMenu.CurrentItem.ToString()).SharedProps.Enabled = CalendarManager.Calendar Is Nothing OrElse CalendarManager.Calendar.ReferredBy Is Nothing OrElse CalendarManager.Calendar.ReferredBy.Count = 0
        Else
            ToolBarsManager.Tools(ClearMenu.CurrentItem.ToString()).SharedProps.Enabled = True
        End If

        ' The rename tool is only shown and captioned here, never hidden, so it keeps whatever
        ' visibility it had when offline work is not supported.
        If PlatForm.IsOfflineSupported Then
            ToolBarsManager.Tools(EditMenu.RenameItem.ToString).SharedProps.Visible = True
            ToolBarsManager.Tools(EditMenu.RenameItem.ToString).SharedProps.Caption = IIf(index = UI.Enums.ControlType.ScheduleType, "Rename Schedule...", "Rename Calendar...")
            ToolBarsManager.Tools(EditMenu.RenameItem.ToString).SharedProps.ToolTipText = IIf(index = UI.Enums.ControlType.ScheduleType, "Rename Schedule...", "Rename Calendar...")
        End If

        ' The schedule control shows every view tool, and the calendar control shows only the
        ' month view tool.
        For Each view As CurrentView In System.Enum.GetValues(GetType(CurrentView))
            ToolBarsManager.Tools(view.ToString()).SharedProps.Visible = index = ControlType.ScheduleType OrElse view = CurrentView.MonthView
        Next

        ResetMonthButtonDisplayName(index)
    End Sub
    ''' <summary>
    ''' The month button is shared by both controls. It shows the month view's ToolAttribute display
    ''' name for schedules and "Calendar" for calendars, and the toolbar tool caption copies the
    ''' button text.
    ''' </summary>
    Private Sub ResetMonthButtonDisplayName(ByVal index As ControlType)
        Dim CurrentViewState = m_Buttons(CurrentView.MonthView.ToString)
        Select Case index
            Case ControlType.ScheduleType
                CurrentViewState.Text = Tool.Enum.GetEnumAttributeProperty(Of ToolAttribute)(CurrentView.MonthView, "DisplayName")
            Case ControlType.CalendarType
                CurrentViewState.Text = ("Calendar")
        End Select
        ToolBarsManager.Tools(CurrentView.MonthView.ToString).SharedProps.Caption = CurrentViewState.Text
    End Sub

    ''' <summary>
    ''' Manual is True only while this handler runs. The sender's Tag must hold the ActionAttribute
    ''' set in InitializeControlCollection, and its key is resolved as the display name of a
    ''' CurrentView member, so each state button key must match one. The toolbar tool is checked to
    ''' mirror the button before PropertyChanged reports the new view.
    ''' </summary>
    Private Sub StateButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Manual = True
        'Clear the previous popop help.
        ClearInfo(1)

        Dim AttributeInfo = CType(CType(sender, Control).Tag, ActionAttribute)
        CType(ToolBarsManager.Tools(AttributeInfo.Key), Drived.StateButtonTool).Checked = CType(sender, Win.Controls.Office2007StateButton).Checked
        CurrentView = Tool.Enum.GetEnumByDisplayName(Of CurrentView)(AttributeInfo.Key)
        RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, CurrentView, "", "StateButton"))
        Manual = False
    End Sub
#End Region
End Class
