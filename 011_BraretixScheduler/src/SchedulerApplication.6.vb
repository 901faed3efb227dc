' Keeps the scheduler's toolbar and menu tools in step with the current selection, the SavedItems
' clipboard list, the device connection and the current view, and holds this part of the
' SchedulerApplication class. Property-change notifications from the platform, device events and
' SavedItems inserts or removals arrive through the handlers here and are routed to the
' ResetMenuToolbarAvailabilities overloads and related refresh methods. Scheduler objects are
' found by walking the items of ComboBoxCurrentControl and matching their Type and Key. The Manual
' flag is shared state: it is raised while tools are reset and while the combo box is rebuilt.
#Region " Imports "
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Items.Opeartions
Imports Braretix.Scheduler.UI.Managers
Imports Braretix.Scheduler.Tool
Imports Infragistics.Win.UltraWinToolbars

#End Region

Partial Public Class SchedulerApplication
    Implements IDisposable

#Region " Declaration "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Passing Nothing does nothing. Otherwise the combo item's object becomes the platform's
    ''' selected data object and its graphic objects are loaded. In calendar mode, the ClearMenu
    ''' current-item tool is then re-enabled according to whether the calendar is referenced.
    ''' </summary>
    Public Sub ResetSelectedDataObject(ByVal value As ComboBoxItem)

        If value IsNot Nothing Then
            Me.PlatForm.DataManager.SelectedDataObject = DirectCast(value.GetObject, ISchedulerBinaryObject)
            Me.LoadGraphicObjects(Me.PlatForm.DataManager.SelectedDataObject)
            If Me.ControlType = ControlType.CalendarType Then
                ' Enabled only when there is no calendar, its ReferredBy is Nothing, or ReferredBy
                ' is empty, so a calendar referred to by two schedules leaves the tool disabled.
                ' OrElse short-circuits, so Count is never read on a null ReferredBy.
                Me.ToolBarsManager.Tools(ClearMenu.CurrentItem.ToString).SharedProps.Enabled = _
                Me.CalendarManager.Calendar Is Nothing _
                OrElse Me.CalendarManager.Calendar.ReferredBy Is Nothing _
                OrElse Me.CalendarManager.Calendar.ReferredBy.Count = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tool.RunTime.OnPropertyChanging decides whether the change goes ahead. PropertyChanged is
    ''' raised only when it does, and the returned Boolean reports that same decision.
    ''' </summary>
    Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
        If Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Methods used to handle softWare Properties Changed
    ''' </summary>
    Private Sub PlatFormPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)

        ' Dispatches on the exact property-name string raised by the platform. Names not listed
        ' here are ignored.
        Select Case e.PropertyName
            Case "SelectedDataObject"
                RaiseEvent PropertyChanged(Me, e)
                ' TryCast yields Nothing when the new selection is not a Schedule, for example a
                ' Calendar, so the menu reset then receives Nothing.
                Me.ResetTypeOperationMenuEnability(TryCast(e.NewPropertyValue, Schedule))
                Me.UpdateScheduleTypeInfo()
            Case "EventAgentKey"
                RaiseEvent PropertyChanged(Me, e)
            Case "AfterAppointmentEdited", "BeforeAppointmentEdited"
                ' Both the before and after notifications carry the editing state in
                ' NewPropertyValue, which CBool turns into AppointmentEditing.
                Me.AppointmentEditing = CBool(e.NewPropertyValue)
                Me.ResetTypeOperationMenuEnability(TryCast(Me.PlatForm.DataManager.SelectedDataObject, Schedule))
            ' In the single-line If below, both colon-separated statements belong to Then. Edit
            ' mode therefore survives only when exactly one appointment is selected while editing;
            ' a selection count of 0 or 2 clears it. The toolbar reset after it always runs.
            Case "SelectedAppointments"
                ' seems we are changing from one selection item to none; so we need to set edit mode to false.
                If e.NewPropertyValue <> 1 OrElse Not Me.AppointmentEditing Then _
                    Me.AppointmentEditing = False : Me.ResetTypeOperationMenuEnability(TryCast(Me.PlatForm?.DataManager.SelectedDataObject, Schedule))
                Me.ResetMenuToolbarAvailabilities(Me.CurrentView)
            Case "DefaultValueChanged"
                RaiseEvent PropertyChanged(Me, e)
            Case "TimeSlotSelection", "MoveSelctedItems", "ItemSelection"
                Me.ResetMenuToolbarAvailabilities(Me.CurrentView)
            Case "ActionProgress"
                ' NewPropertyValue must not be Nothing here, because ToString is called on it to
                ' build the progress message.
                Me.ShowMessage(e.NewPropertyValue.ToString, True)
        End Select

    End Sub

    ''' <summary>
    ''' Any device state change refreshes the device status display, passing False.
    ''' </summary>
    Private Sub OnDevicePlatformDeviceStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.ResetDeviceStatus(False)
    End Sub

#End Region

#Region "EventHandler"

    ''' <summary>
    ''' A change of the device clock refreshes the displayed device date and time.
    ''' </summary>
    Private Sub OnDeviceTimeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.UpdateDeviceDateTimeInfo()
    End Sub

#End Region

#Region " Methods "

    Public Sub ResetMenuToolbarAvailabilities()
        Me.ResetMenuToolbarAvailabilities(Me.CurrentView)
    End Sub

    ''' <summary>
    ''' Everything is skipped while no Device is attached. Manual is held True for the whole update,
    ''' so RefreshItem does nothing until it is cleared at the end.
    ''' </summary>
    Public Sub ResetMenuToolbarAvailabilities(ByVal index As CurrentView)

        If Not Me.Device Is Nothing Then
            Me.Manual = True
            ' to set all types to enabled by default.
            Dim selectedItemsCount As Integer = Me.GetSelectedItemsCount
            ' Edit Menu
            Me.ToolBarsManager.Tools(EditMenu.Copy.ToString).SharedProps.Enabled = selectedItemsCount > 0
            ' Copy and Delete both follow the selection count of the first focused manager that
            ' has a selection.
            Me.ToolBarsManager.Tools(EditMenu.Delete.ToString).SharedProps.Enabled = selectedItemsCount > 0
            ' Paste depends on the first SavedItems entry and on which manager has focus (see
            ' IsPasteEnabled).
            Me.ToolBarsManager.Tools(EditMenu.Paste.ToString).SharedProps.Enabled = Me.IsPasteEnabled(index, Me.ControlType)
            ' The database import and save tools are only shown when the platform supports offline
            ' mode.
            Me.ToolBarsManager.Tools(ImportMenu.ImportFromDatabase.ToString).SharedProps.Visible = Me.PlatForm.IsOfflineSupported
            Me.ToolBarsManager.Tools(SaveMenu.SaveToDatabase.ToString).SharedProps.Visible = Me.PlatForm.IsOfflineSupported
            ' manager stays Nothing except in MonthView, which leaves the list-view Up, Down and
            ' Switch tools disabled in every other view.
            Dim manager As ListViewManager = Nothing
            Select Case index
                Case CurrentView.EffectiveDateRange
                    Me.ToolBarsManager.Tools(EditMenu.NewItem.ToString).SharedProps.Enabled = False
                Case CurrentView.MonthView
                    ' Property editing needs exactly one selected item; with 0 or 3 selected, the
                    ' editors are disabled and a message explains why.
                    Dim isOnlyOneSelected As Boolean = selectedItemsCount = 1
                    Me.ScheduleManager.TableEventEditorManager.EnableAppointmentProperties(isOnlyOneSelected)
                    ' Schedule mode also toggles the event editor's calendar-entry properties and
                    ' its day view. Calendar mode only toggles the calendar's own entry
                    ' properties.
                    If Me.ControlType = ControlType.ScheduleType Then
                        Me.ScheduleManager.TableEventEditorManager.CalendarEntryManager.CalendarEntryProperties.Enabled = isOnlyOneSelected
                        Me.ScheduleManager.TableEventEditorManager.EventsManager.DayView.Enabled = isOnlyOneSelected
                    Else
                        Me.CalendarManager.CalendarEntryManager.CalendarEntryProperties.Enabled = isOnlyOneSelected
                    End If
                    If Not isOnlyOneSelected Then
                        Me.ShowMessage(String.Format("No item or multiple items selected: {0} disabled.", _
                                                     IIf(Me.ControlType = ControlType.ScheduleType, "the events editor and properties editor are", "the properties editor is")), False)
                    Else : Me.ClearInfo(1)
                    End If
                    Me.ToolBarsManager.Tools(EditMenu.NewItem.ToString).SharedProps.Enabled = True
                    ' IIf evaluates both branches, so both ScheduleManager and CalendarManager
                    ' must be non-null here, whichever ControlType is active.
                    manager = CType(IIf(Me.ControlType = ControlType.ScheduleType, Me.ScheduleManager.ListViewManager, Me.CalendarManager.ListViewManager), ListViewManager)
                Case CurrentView.WeekView
                    ' In week view the time value is editable only when exactly one appointment is
                    ' selected.
                    Me.ScheduleManager.WeekViewManager.AppointmentEditorManager.AppointmentEditor.EnableTimeValue = _
                    Me.ScheduleManager.WeekViewManager.CalendarInfo.SelectedAppointments.Count = 1
                    ' Views not handled in this Select leave NewItem as it was.
                    Me.ToolBarsManager.Tools(EditMenu.NewItem.ToString).SharedProps.Enabled = Me.ScheduleManager.WeekViewManager.IsSelectedTimeRangeValid

            End Select

            Me.ResetMenuToolbarAvailabilitiesOnListView(manager, ListViewMenu.UpItem, ListViewMenu.DownItem, ListViewMenu.SwitchItems)
            Me.Manual = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the count of the first focused manager with a nonzero selection, in IControlManagers
    ''' order. It returns 0 when no focused manager has a selection.
    ''' </summary>
    Private Function GetSelectedItemsCount() As Integer
        For Each m As IControlManager In Me.IControlManagers
            If m.[Focused] AndAlso m.SelectedItemsCount > 0 Then
                Return m.SelectedItemsCount
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Only the first saved item decides. Items owned by a list view paste only when their
    ''' ModelDataType equals typeIndex and a ListViewManager has focus; for example, calendar items
    ''' are refused in schedule mode. Other items paste only if they are ScheduleType and an
    ''' EventManager has focus.
    ''' </summary>
    Private Function IsPasteEnabled(ByVal index As CurrentView, ByVal typeIndex As ControlType) As Boolean
        ' Edit Menu
        If Me.SavedItems.Count > 0 Then
            Dim s As SavedItem = Me.SavedItems(0)
            If TypeOf s.Owner Is ListViewManager Then
                If s.ModelDataType <> typeIndex Then Return False
                ' if model type is the same as bolo controlindex.
                For Each m As IControlManager In Me.IControlManagers
                    If m.[Focused] AndAlso TypeOf m Is ListViewManager Then
                        Return True
                    End If
                Next
            ElseIf s.ModelDataType = ControlType.ScheduleType Then
                ' Items not owned by a list view can only be pasted into a focused EventManager.
                For Each m As IControlManager In Me.IControlManagers
                    If m.[Focused] AndAlso TypeOf m Is EventManager Then
                        Return True
                    End If
                Next
            Else : Return False
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sets the Enabled state of the Edit tools for the given manager's context menu. Paste is
    ''' allowed when the first saved item's owner kind matches the manager kind: list-view items go
    ''' to non-event managers and other items go to event managers. manager must not be Nothing.
    ''' </summary>
    Public Sub SetPopupMenuText(ByVal manager As IControlManager)
        Dim pasteItem As Boolean = False
        Dim newItem As Boolean = True
        Dim isEventManager As Boolean = TypeOf manager Is EventManager
        If Me.SavedItems.Count > 0 Then
            ' Example: items saved from a ListViewManager with an EventManager as target give
            ' IIf(True, False, True), so Paste is False.
            pasteItem = CType(IIf(TypeOf Me.SavedItems(0).Owner Is ListViewManager, Not isEventManager, isEventManager), Boolean)
        End If

        Dim isItemSelected As Boolean = manager.SelectedItemsCount > 0
        If isEventManager Then
            ' For an EventManager, NewItem follows time-range validity, and Copy and Delete follow
            ' IsCopyPositionValid instead of the selection count.
            newItem = DirectCast(manager, EventManager).IsSelectedTimeRangeValid
            isItemSelected = DirectCast(manager, EventManager).IsCopyPositionValid
        End If

        Me.ToolBarsManager.Tools(EditMenu.Copy.ToString).SharedProps.Enabled = isItemSelected
        Me.ToolBarsManager.Tools(EditMenu.Delete.ToString).SharedProps.Enabled = isItemSelected
        Me.ToolBarsManager.Tools(EditMenu.Paste.ToString).SharedProps.Enabled = pasteItem
        Me.ToolBarsManager.Tools(EditMenu.NewItem.ToString).SharedProps.Enabled = newItem
    End Sub

    ''' <summary>
    ''' Each listed menu tool is enabled only when a manager was given and manager.CanMove allows
    ''' that move. AndAlso keeps CanMove from being called on Nothing.
    ''' </summary>
    Private Sub ResetMenuToolbarAvailabilitiesOnListView(ByVal manager As ListViewManager, ByVal ParamArray value As ListViewMenu())
        If Not Me.Device Is Nothing Then
            Dim hasSelected As Boolean = manager IsNot Nothing
            For Each m As ListViewMenu In value
                Me.ToolBarsManager.Tools(m.ToString).SharedProps.Enabled = hasSelected AndAlso manager.CanMove(m)
            Next
            ' Afterwards, the button visibilities of the list view for the active ControlType are
            ' refreshed, whatever manager was passed.
            If Me.ControlType = ControlType.CalendarType Then
                Me.CalendarManager.ListViewManager.UpdateToolButtonVisibilities()
            Else
                Me.ScheduleManager.ListViewManager.UpdateToolButtonVisibilities()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the five popup and options root tools. The EditEnum tool's visibility follows
    ''' EnumModifiable.
    ''' </summary>
    Private Sub InitializePopupmenuTools()
        Me.ToolBarsManager.Tools(ToolIds.ListViewMenu.ToString).SharedProps.Visible = False
        Me.ToolBarsManager.Tools(ToolIds.MonthViewMenu.ToString).SharedProps.Visible = False
        Me.ToolBarsManager.Tools(ToolIds.TimeViewMenu.ToString).SharedProps.Visible = False
        Me.ToolBarsManager.Tools(ToolIds.DayViewMenu.ToString).SharedProps.Visible = False
        Me.ToolBarsManager.Tools(ToolIds.Options.ToString).SharedProps.Visible = False
        Me.ToolBarsManager.Tools(EditMenu.EditEnum.ToString).SharedProps.Visible = Me.EnumModifiable
    End Sub

#End Region

#Region "Active Operations"

    ''' <summary>
    ''' Passing Nothing is ignored. After saving, a Schedule clears the schedule manager and any
    ''' other object clears the calendar manager.
    ''' </summary>
    Public Sub SaveSelectedProject(ByVal value As Object)
        If value IsNot Nothing Then
            Me.PlatForm.SaveSelectedObject(value)
            If TypeOf value Is Schedule Then
                Me.ScheduleManager.Clear()
            Else : Me.CalendarManager.Clear()
            End If
        End If
    End Sub
#End Region

#Region " Displaying "

    ''' <summary>
    ''' Builds a title such as " (path) - Company Name" from the device path, company name and
    ''' display name. Without a device the path part is empty, so the title starts with " - ".
    ''' Update repaints the form at once.
    ''' </summary>
    Public Sub RefreshMainFormText()
        Dim path As String = String.Empty
        If Me.PlatForm IsNot Nothing AndAlso Me.PlatForm.Device IsNot Nothing Then
            path = String.Format(" ({0})", Me.Device.Path)
        End If
        Me.MainForm.Text = String.Format("{0} - {1} {2}", _
        path, _
        Gpl.Info.Odm.OdmInfo.CompanyName, _
        Me.GetDisplayApplicationName)
        Me.MainForm.Update()
    End Sub

    ''' <summary>
    ''' Appends "ALPHA" or "BETA" for those release modes and an empty suffix otherwise, leaving a
    ''' trailing space. Underscores in the product name become spaces, so "A_B" shows as "A B".
    ''' </summary>
    Public Function GetDisplayApplicationName() As String
        Dim releaseMode As String = String.Empty
        If SchedulerApplicationRuntimeManager.Instance.ReleaseMode = Plugin.ReleaseMode.Alpha Then
            releaseMode = "ALPHA"
        ElseIf SchedulerApplicationRuntimeManager.Instance.ReleaseMode = Plugin.ReleaseMode.Beta Then
            releaseMode = "BETA"
        End If
        Return String.Format("{0} {1}", _
                                    Info.Odm.OdmInfo.ProductName.Replace("_", " "), _
                                     releaseMode)
    End Function

#End Region

#Region " Items Storage "

    Public Sub CutSavedItems()
        ' The Integer Count converts implicitly to Boolean, so any nonzero count passes. Only
        ' list-view owners cut their items; the EventManager branch does nothing.
        If Me.SavedItems.Count Then
            If TypeOf Me.SavedItems(0).Owner Is ListViewManager Then
                DirectCast(Me.SavedItems(0).Owner, ListViewManager).CutSavedItems()
            ElseIf TypeOf Me.SavedItems(0).Owner Is EventManager Then
            End If
        End If
    End Sub

    Public Function GetSavedItemsCount(ByVal owner As Object) As Integer
        ' Returns 0 unless the list is non-empty and its first item belongs to this exact owner
        ' instance. The count then comes from that owner.
        If Not (Me.SavedItems.Count AndAlso Me.SavedItems(0).Owner Is owner) Then
            Return 0
        Else
            If TypeOf owner Is ListViewManager Then
                Return DirectCast(owner, ListViewManager).GetSavedItemsCount
            ElseIf TypeOf owner Is EventManager Then
                Return DirectCast(owner, EventManager).GetSavedItemsCount
            Else : Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Any insert or remove in m_SavedItems refreshes the tools, so Paste tracks the saved list.
    ''' </summary>
    Private Sub SavedItemsChanged(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SavedItem)) Handles m_SavedItems.Inserted, m_SavedItems.Removed
        Me.ResetMenuToolbarAvailabilities(Me.CurrentView)
    End Sub

#End Region

#Region " Operation Indicating "

    ''' <summary>
    ''' Updates whether any operations are available according to the current connection status.
    ''' </summary>
    ''' <param name="refresh">specify true if call device property to refresh device .refreshed.</param>
    Private Sub UpdateOnlineOperation(ByVal refresh As Boolean)
        ' Starts as offline. IsDeviceOnline, with the refresh flag, is only asked when both the
        ' platform and its device exist.
        Dim isDeviceAttached As Boolean = False
        If Me.PlatForm IsNot Nothing AndAlso Me.PlatForm.Device IsNot Nothing Then
            isDeviceAttached = Me.PlatForm.DataManager.IsDeviceOnline(refresh)
        End If
        Me.ToolBarsManager.Tools(SaveMenu.SaveToDevice.ToString).SharedProps.Enabled = isDeviceAttached
        Me.ToolBarsManager.Tools(ImportMenu.ImportFromDevice.ToString).SharedProps.Enabled = isDeviceAttached

        ' The remove-from-device tools are only changed when offline mode is supported; otherwise
        ' they keep their previous state.
        If Me.PlatForm IsNot Nothing AndAlso Me.PlatForm.IsOfflineSupported Then
            Me.ToolBarsManager.Tools(RemoveMenu.RemoveCurrentItemFromDevice.ToString).SharedProps.Enabled = isDeviceAttached
            Me.ToolBarsManager.Tools(RemoveMenu.RemoveAllDataFromDevice.ToString).SharedProps.Enabled = isDeviceAttached
        End If
    End Sub

#End Region

#Region " Repair UI "

    ''' <summary>
    ''' Copies every combo item, clears the list, re-adds the same items in the same order and
    ''' restores the previous selection. The copy is needed because Items is cleared before
    ''' re-adding. The method does nothing while Manual is set, and it holds Manual itself during
    ''' the rebuild.
    ''' </summary>
    Public Sub RefreshItem(ByVal item As ComboBoxItem)
        If Not Me.Manual Then
            Me.Manual = True
            Dim oldItem As ComboBoxItem = CType(Me.ComboBoxCurrentControl.SelectedItem, ComboBoxItem)
            Dim newItems As New List(Of ComboBoxItem)
            For Each i As ComboBoxItem In Me.ComboBoxCurrentControl.Items
                newItems.Add(i)
            Next

            Me.ComboBoxCurrentControl.Items.Clear()
            For Each i As ComboBoxItem In newItems
                Me.ComboBoxCurrentControl.Items.Add(i)
            Next

            Me.ComboBoxCurrentControl.SelectedItem = oldItem

            Me.Manual = False
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no schedule item has that Key.
    ''' </summary>
    Public Function GetSchedule(ByVal index As Integer) As Schedule
        Return DirectCast(Me.GetSchedulerObject(ControlType.ScheduleType, index), Schedule)
    End Function

    ''' <summary>
    ''' When typeRespected is False and the list is not empty, the type match is overwritten by the
    ''' first item of any type. Example: with items [Calendar, Schedule] and type ScheduleType, the
    ''' result is the Calendar.
    ''' </summary>
    Public Function GetFirstAvailableObject(ByVal type As ControlType, ByVal typeRespected As Boolean) As ISchedulerBinaryObject
        Dim item As ISchedulerBinaryObject = Nothing
        For Each i As ComboBoxItem In Me.ComboBoxCurrentControl.Items
            If i.Type = type Then
                item = DirectCast(i.GetObject, ISchedulerBinaryObject)
                Exit For
            End If
        Next

        If Not typeRespected AndAlso Me.ComboBoxCurrentControl.Items.Count > 0 Then
            item = CType(Me.ComboBoxCurrentControl.Items(0).GetObject, ISchedulerBinaryObject)
        End If

        Return item
    End Function

    Public Function GetCalendar(ByVal index As Integer) As Calendar
        Return DirectCast(Me.GetSchedulerObject(ControlType.CalendarType, index), Calendar)
    End Function

    ''' <summary>
    ''' Linear search needing both Type and Key to match. It returns Nothing when no item matches.
    ''' </summary>
    Friend Function GetSchedulerObject(ByVal type As ControlType, ByVal index As Integer) As ISchedulerBinaryObject
        For Each i As ComboBoxItem In Me.ComboBoxCurrentControl.Items
            If i.Type = type AndAlso i.Key = index Then
                Return DirectCast(i.GetObject, ISchedulerBinaryObject)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The selection is cleared first, so when no item matches value's Type and Index the combo box
    ''' ends with nothing selected.
    ''' </summary>
    Public Sub SelectObject(ByVal value As ListItem)
        If Me.ComboBoxCurrentControl.Items.Count Then
            Me.ComboBoxCurrentControl.SelectedItem = Nothing
            For Each i As ComboBoxItem In Me.ComboBoxCurrentControl.Items
                If i.Type = value.Type AndAlso i.Key = value.Index Then
                    Me.ComboBoxCurrentControl.SelectedItem = i
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Valid when nothing is selected, when CheckValidation finds no problems, or when the
    ''' action is not ToDevice. Otherwise it takes the first reported page in dictionary enumeration
    ''' order, switches to its view, and shows the error both in the status area and in a message
    ''' box. An OK or No answer gives ManualFix; any other answer gives Valid.
    ''' </summary>
    Public Function QuerySwitchToWhereEver(ByVal canNoSave As Boolean, ByVal action As QueryAction) As SwitchDialogResults
        Dim pageData As DataInPage
        Dim index As CurrentView
        Dim status As ItemStats
        Dim load As MessageBoxButtons
        Dim image As MessageBoxIcon

        If Me.PlatForm Is Nothing OrElse Me.PlatForm.DataManager Is Nothing OrElse Me.PlatForm.DataManager.SelectedDataObject Is Nothing Then
            Return SwitchDialogResults.Valid
        Else
            Dim doll As Dictionary(Of DataInPage, ItemStats) = Me.CheckValidation
            Select Case doll.Count
                Case 0
                    Return SwitchDialogResults.Valid
                Case Else
                    If Not (QueryAction.ToDevice = action) Then Return SwitchDialogResults.Valid
                    Dim tempDataInPage As DataInPage
                    For Each tempDataInPage In doll.Keys
                        pageData = tempDataInPage
                        index = Me.GetViewIndex(pageData)
                        status = doll(pageData)
                        Exit For
                    Next
                    If Not (Me.CurrentView = index) Then
                        ' The view's toggle button is checked before CurrentView changes. DoEvents
                        ' then lets the new view paint before the message box blocks.
                        Me.CheckStateButton(index.ToString, True)
                        Me.CurrentView = index
                        Me.DoEvents()
                    End If
                    Me.ShowMessage(String.Concat("Event Error: ", Me.GetErrorMassageFromStatusIndex(status)), False)
                    load = MessageBoxButtons.OK
                    image = MessageBoxIcon.Exclamation
                    Select Case MessageBox.Show(Me.GetErrorMessage(canNoSave, load, image, action), ApplicationInformation.ApplicationName, load, image)
                        Case DialogResult.No, DialogResult.OK
                            Return SwitchDialogResults.ManualFix
                        Case Else
                            Return SwitchDialogResults.Valid
                    End Select
            End Select
        End If
    End Function

    Public Function GetErrorMassageFromStatusIndex(ByVal value As ItemStats) As String
        ' GetErrorIndex maps the status first. The text is then joined with "; ", ended with ".",
        ' and includes the EventManager column-item limit with its per-special-day-event wording.
        Return Tool.Enum.ToString(Of ItemStats)(Me.GetErrorIndex(value), "; ", ".", "", EventManager.MaxLimitNumberOfColumnItems, " per special day event ")
    End Function

    ''' <summary>
    ''' Both special-days pages map to MonthView. Any unlisted page also falls back to MonthView.
    ''' </summary>
    Private Function GetViewIndex(ByVal value As DataInPage) As CurrentView
        Select Case value
            Case DataInPage.EffectivePeriod
                Return CurrentView.EffectiveDateRange
            Case DataInPage.SpecialDaysAppointment, DataInPage.SpecialDaysEvent
                Return CurrentView.MonthView
            Case DataInPage.WeeklySchedule
                Return CurrentView.WeekView
            Case Else
                Return CurrentView.MonthView
        End Select
    End Function

#End Region

End Class
