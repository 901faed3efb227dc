' Handles the scheduler's toolbar commands, loads a schedule or calendar into its manager, and
' connects the application to a device. Commands such as edit, clear, remove, help, about and
' message history are tagged with Action attributes that pair a tool id with a menu entry, and the
' data-changing ones ask for confirmation first. On startup, MainFormShown calls StartApplication,
' which opens the object server and then sets Device from the plugin context or from the user's
' choice. CreatePlatForm picks a BACnet, IP2 or LON platform from the services the device exposes.
' The shared Manual flag makes the status bar and combo box handlers ignore events raised by the
' code's own updates, and m_Closing stops the close prompt from running twice.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.PluginFramework
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Scheduler.Info
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Model.Tool
Imports Braretix.Scheduler.Model.View
Imports Braretix.Scheduler.PlatForms
Imports Braretix.Scheduler.PlatForms.Bacnet
Imports Braretix.Scheduler.PlatForms.IP
Imports Braretix.Scheduler.PlatForms.IP2
Imports Braretix.Scheduler.PlatForms.Lon
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Editors
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Events
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Plugin

Partial Public Class SchedulerApplication
    Implements IDisposable

#Region "Members"
    ' StatusBar and Toolbar: held in m_StatusBar and m_Toolbar behind the properties of SchedulerApplication.vb

#End Region
#Region " Event Implementations "

#Region "ToolbarClick"

    ''' <summary>
    ''' process Edit Event.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <[Action](ToolIds.Edit, GetType(EditMenu), ToolIds.Edit)> Private Sub Edit(ByVal value As ToolAttribute)
        ' Starts from the form's active control and descends through nested containers, so the
        ' edit request goes to the innermost focused control rather than to the container holding
        ' it.
        Dim control As Control = GetFocusedControl(MainForm.ActiveControl)

        If control IsNot Nothing Then
            ' Raised only when a focused control was found, so handlers never receive a Nothing
            ' control.
            RaiseEvent EditingRequest(Me, New EditingRequestArgs(control, value))
        End If
    End Sub

    ''' <summary>
    ''' Clear All data.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <[Action](ToolIds.Clear, GetType(ClearMenu), ClearMenu.ClearAllData)> Private Sub ClearAllData(ByVal value As ToolAttribute)

        If System.Windows.Forms.MessageBox.Show(
            "Are you sure to clear all data in the schedules and calendars?",
            ApplicationInformation.ApplicationName, System.Windows.Forms.MessageBoxButtons.YesNo,
            System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            ' Only an explicit Yes clears anything; every schedule and calendar held by the data
            ' manager is emptied.
            PlatForm.DataManager.Clear()
            ' Reloads the item selected in the combo box so the views show the emptied data
            ' instead of the appointments still on screen.
            ResetSelectedDataObject(CType(Me.ComboBoxCurrentControl.SelectedItem, ComboBoxItem))
        End If
    End Sub

    ''' <summary>
    ''' Clear selected Data
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <[Action](ToolIds.Clear, GetType(ClearMenu), ClearMenu.CurrentItem)>
    Private Sub ClearCurrentData(ByVal value As ToolAttribute)
        ' Acts only on the selected schedule or calendar; with nothing selected, the command
        ' returns without asking.
        Dim obj As ISchedulerBinaryObject = PlatForm.DataManager.SelectedDataObject

        If obj Is Nothing Then
            Return
        ElseIf System.Windows.Forms.MessageBox.Show(
            String.Format("Are you sure to clear all data in current {0}?",
            If(obj.ObjectType = ControlType.ScheduleType, "schedule", "calendar")),
            ApplicationInformation.ApplicationName, System.Windows.Forms.MessageBoxButtons.YesNo,
            System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            ' Clears just this object, then reloads the current combo item so the view reflects
            ' it.
            obj.Clear()
            ResetSelectedDataObject(CType(Me.ComboBoxCurrentControl.SelectedItem, ComboBoxItem))
        End If
    End Sub

    ''' <summary>
    ''' Clear all data from device
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <[Action](ToolIds.Remove, GetType(RemoveMenu), RemoveMenu.RemoveAllDataFromDevice)>
    Private Sub RemoveAllDataFromDevice(ByVal value As ToolAttribute)

        ' Removing everything from the device still requires a selected data object; with none
        ' selected, the command does nothing even though it targets all objects.
        If PlatForm.DataManager.SelectedDataObject Is Nothing Then
            Return
        ElseIf System.Windows.Forms.MessageBox.Show(
            String.Format("Are you sure to remove all schedules and calendars from device?"),
            ApplicationInformation.ApplicationName, System.Windows.Forms.MessageBoxButtons.YesNo,
            System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            PlatForm.DeleteAllDataFromDevice()
        End If
    End Sub

    ''' <summary>
    ''' Clear selected objects from device
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <[Action](ToolIds.Remove, GetType(RemoveMenu), RemoveMenu.RemoveCurrentItemFromDevice)>
    Private Sub RemoveCurrentItemFromDevice(ByVal value As ToolAttribute)
        ' Any object whose type is not ScheduleType is called a calendar in the prompt.
        Dim obj As ISchedulerBinaryObject = PlatForm.DataManager.SelectedDataObject

        If obj Is Nothing Then
            Return
        ElseIf System.Windows.Forms.MessageBox.Show(
            String.Format("Are you sure to remove current {0} from device?",
            IIf(obj.ObjectType = ControlType.ScheduleType, "schedule", "calendar")),
            ApplicationInformation.ApplicationName, System.Windows.Forms.MessageBoxButtons.YesNo,
            System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            ' The platform carries out the device deletion for this single object after the user
            ' confirms.
            PlatForm.DeleteSchedulerBinaryObject(obj)
        End If
    End Sub

    ''' <summary>
    ''' Show The Help About Form.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <[Action](ToolIds.Help, GetType(HelpMenu), HelpMenu.About)>
    Private Sub ShowAbout(ByVal value As ToolAttribute)

        ' Application is assigned before the modal dialog opens, and Using disposes the box once
        ' it closes.
        Using dialog As New AboutBox
            dialog.Application = Me
            dialog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Show The Message History.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <[Action](ToolIds.View, GetType(ViewMenu), ViewMenu.MessageHistory)>
    Private Sub ShowMessageHistory(ByVal value As ToolAttribute)
        ErrorManager.ShowTargets()
    End Sub

#End Region
    '''<summary>
    ''' Get Focused Control.
    ''' </summary>
    ''' <param name="ctrl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFocusedControl(ByVal ctrl As Control) As Control

        ' The recursion stops at a control that is not a ContainerControl or that has no
        ' ActiveControl. Example: form, then a split container, then a text box gives the text
        ' box. A Nothing argument is returned unchanged, because the TypeOf test fails.
        If TypeOf ctrl Is ContainerControl _
           AndAlso DirectCast(ctrl, ContainerControl).ActiveControl IsNot Nothing Then
            Return GetFocusedControl(DirectCast(ctrl, ContainerControl).ActiveControl)
        End If
        Return ctrl
    End Function

    ''' <summary>
    ''' Walks up the parent chain, skipping parents with no name, and returns the nearest named
    ''' ancestor's name. The fixed fallback text is returned when the top is reached, even if the
    ''' control itself has a name.
    ''' </summary>
    Private Function GetParentName(ByVal ctrl As Control) As String

        If ctrl.Parent IsNot Nothing Then

            If String.IsNullOrEmpty(ctrl.Parent.Name) Then
                Return GetParentName(ctrl.Parent)
            Else
                Return ctrl.Parent.Name
            End If
        End If
        Return "No Any Name"
    End Function

    ''' <summary>
    ''' Loads the given schedule or calendar into its manager.
    ''' </summary>
    ''' <param name="value">The schedule or calendar.</param>
    ''' <remarks></remarks>
    Friend Sub LoadGraphicObjects(ByVal value As Object)
        ' Saves the current cursor and shows a wait cursor during loading; it is restored at the
        ' end of the method.
        Dim currentCursor As Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' A Nothing value loads nothing; only the cursor is swapped and then restored.
        Select Case (value Is Nothing)

            Case True

            Case False

                ' Any value that is not a Schedule is cast to Calendar, so callers must pass one
                ' of these two types.
                If TypeOf value Is Model.Data.Schedule Then
                    ControlType = ControlType.ScheduleType
                    ' Order of steps: refresh the value editor for this schedule, empty the
                    ' manager, then load the weekly appointments and special-day events derived
                    ' from the same schedule.
                    ScheduleManager.UpdateValueEditor(CType(value, Model.Data.Schedule))
                    ScheduleManager.Clear()
                    ScheduleManager.Load(PlatForm.GetAppointmentsFromWeekSchedule(CType(value, Model.Data.Schedule)),
                                         PlatForm.GetScheduleSpecialDayEventItems(CType(value, Model.Data.Schedule)),
                                         CType(value, Model.Data.Schedule))

                    UpdateScheduleTypeInfo()
                    ' Raised only after the manager has been cleared and loaded, and it reads the
                    ' event agent key from ScheduleManager.Schedule rather than from the argument.
                    RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, ScheduleManager.Schedule.EventAgentKey,
                                                                           String.Empty, "EventAgentKey"))
                Else
                    ControlType = ControlType.CalendarType
                    CalendarManager.Clear()
                    ' A calendar has only special-day events, so only those are loaded; the event
                    ' reports the calendar as the new value and Nothing as the old one.
                    CalendarManager.Load(PlatForm.GetCalendarSpecialDayEventItems((CType(value, Model.Data.Calendar))))
                    RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, Nothing, "Calendar"))
                End If
            Case Else
        End Select
        System.Windows.Forms.Cursor.Current = currentCursor
    End Sub

#Region "Help Functions"

    <[Action](ToolIds.Help, GetType(HelpMenu), HelpMenu.HelpItem)>
    Private Sub ShowHelpOnSelectedObject(ByVal value As ToolAttribute)
        ' Zero is kept when there is no device, or when a schedule is shown in a view not listed
        ' below. ShowHelpContents also passes zero. Example: a schedule in MonthView gives 35,
        ' while a calendar gives 46 whatever the view.
        Dim topicId As Long = 0

        If Device IsNot Nothing Then

            Select Case ControlType

                Case ControlType.ScheduleType

                    Select Case CurrentView

                        Case CurrentView.EffectiveDateRange
                            topicId = 41
                        Case CurrentView.MonthView
                            topicId = 35
                        Case CurrentView.WeekView
                            topicId = 31
                    End Select

                Case ControlType.CalendarType
                    topicId = 46
            End Select
        End If

        ' Without a help file path, neither help command does anything.
        If Not String.IsNullOrEmpty(HelpFileNamePath) Then
            Braretix.Win.Forms.HelpProvider.ShowHelpUsingAPI(HelpFileNamePath, CInt(topicId))
        End If
    End Sub

    <[Action](ToolIds.Help, GetType(HelpMenu), HelpMenu.ContentItem)>
    Private Sub ShowHelpContents(ByVal value As ToolAttribute)

        If Not String.IsNullOrEmpty(HelpFileNamePath) Then
            Braretix.Win.Forms.HelpProvider.ShowHelpUsingAPI(HelpFileNamePath, 0)
        End If
    End Sub

    ''' <summary>
    ''' Status Bar visible Changed Event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub StatusBarVisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Manual is set while the toolbar button is synced to the status bar's visibility. Any
        ' handler that checks Manual, such as this one or the combo box handler, then ignores
        ' events raised by that update.
        If Manual Then
            Return
        End If
        Manual = True
        CheckStateButton(ViewMenu.StatusBar.ToString(), m_StatusBar.Visible)
        Manual = False
    End Sub

#End Region

#End Region
#Region "Methods"

#Region " APPLICATION INITIALIZATION "
    ''' <summary>
    ''' Create the platform.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreatePlatForm()

        ' Every failure below is only logged, which can leave PlatForm as Nothing and the controls
        ' in whatever state they had reached.
        Try
            ' The previous platform and all loaded data are discarded first, even when no device
            ' follows, so nothing from an earlier device survives.
            PrecreatePlatForm()
            ' Reset for every device; only the IP2 and BACnet branches set it back to True.
            m_DateRangeAnyRuleOnAction = False

            If Device Is Nothing Then
                UpdateServerLevelControls(False)
                Return
            End If

            ' Both service types are looked up by assembly-qualified name, and either may be
            ' Nothing. The checks below treat Nothing as that platform not being present.
            Dim ip2SdkExpressDeviceType As Type =
                    ReflectionTools.GetTypeIfLoadable("Braretix.Gpl.Model.Platforms.IP.Rest.RestGfxService, RALNEZO.Gpl.Model.IP")
            Dim ip2SdkDeviceType As Type =
                    ReflectionTools.GetTypeIfLoadable("Braretix.Gpl.Model.Platforms.IP2.Rest.RestGfxService, RALNEZO.Gpl.Model.IP2")
            ' Select Case True takes the first case that holds. A device exposing both the IP2
            ' service and IBacnetService therefore gets an IP2PlatForm, and LON is tried last.
            Select Case True

                Case (ip2SdkDeviceType IsNot Nothing AndAlso Device.GetService(ip2SdkDeviceType) IsNot Nothing)
                    m_DateRangeAnyRuleOnAction = True
                    ' The name counts fall back to 0 when the schedule or calendar name lists are
                    ' Nothing.
                    PlatForm = New IP2PlatForm(Me, If(m_ScheduleNames?.Count, 0), If(m_CalendarNames?.Count, 0))
                Case (Device.GetService(Of IBacnetService)() IsNot Nothing)
                    m_DateRangeAnyRuleOnAction = True

                    ' A BACnet device that also exposes the IP REST service gets the combined
                    ' BACnet/IP platform; otherwise it gets the plain BACnet platform.
                    If ip2SdkExpressDeviceType IsNot Nothing _
                        AndAlso Device.GetService(ip2SdkExpressDeviceType) IsNot Nothing Then
                        PlatForm = New BacnetIPPlatForm(Me, If(m_ScheduleNames?.Count, 0), If(m_CalendarNames?.Count, 0))
                    Else
                        PlatForm = New BacnetPlatForm(Me)
                    End If
                Case (Device.GetService(Of ILonService)() IsNot Nothing)
                    PlatForm = New LonPlatForm(Me)
                Case Else
                    ' No known service was found, so PlatForm stays Nothing from PrecreatePlatForm
                    ' and the device-dependent controls are disabled.
                    UpdateServerLevelControls(False)
                    Return
            End Select
            UpdateServerLevelControls(True)

            ' PrecreatePlatForm emptied the combo box, so Load runs and the first item is selected
            ' only if items have been added since then.
            If ComboBoxCurrentControl.Items.Count > 0 Then
                PlatForm.Load()
                ComboBoxCurrentControl.SelectedItem = ComboBoxCurrentControl.Items(0)
            End If

            ' For a platform without offline support, Ctrl+S moves from SaveToDatabase to
            ' SaveToDevice and the rename tool is removed.
            If Not PlatForm.IsOfflineSupported() Then
                Me.ToolBarsManager.Tools("SaveToDatabase").SharedProps.Shortcut = Shortcut.None
                Me.ToolBarsManager.Tools("SaveToDevice").SharedProps.Shortcut = Shortcut.CtrlS
                Dim toolBase As ToolBase = Nothing

                ' A lookup failure for the rename tool is swallowed, so toolBase stays Nothing and
                ' nothing is removed.
                Try
                    toolBase = Me.ToolBarsManager.Tools(EditMenu.RenameItem.ToString())
                Catch ex As Exception

                End Try

                If toolBase IsNot Nothing Then
                    Me.ToolBarsManager.Tools.Remove(toolBase)
                End If
            End If
        Catch ex As Exception
            Logger.Error("An error occurred when setting platform:", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Precreate the platform.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrecreatePlatForm()

        ' The old platform is disposed before being dropped, so it is released before a new one is
        ' created.
        If PlatForm IsNot Nothing Then
            PlatForm.Dispose()
            PlatForm = Nothing
        End If
        Tool.Enum.Clear()
        ComboBoxCurrentControl.Items.Clear()

        ' The singleton may not exist yet; the managers' views are cleared regardless.
        If DataManager.Instance IsNot Nothing Then
            DataManager.Instance.Calendars.Clear()
            DataManager.Instance.Schedules.Clear()
        End If
        ScheduleManager.Clear()
        CalendarManager.Clear()
    End Sub

    ''' <summary>
    ''' Update controls at server level.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateServerLevelControls(ByVal value As Boolean)
        ' Toggles the main control and the named menu tools together, then every tool on Toolbar,
        ' so no device-dependent command stays active without a platform.
        Me.MainControl.Enabled = value
        Me.ToolBarsManager.Tools(ToolIds.CopyFromTo.ToString()).SharedProps.Enabled = value
        Me.ToolBarsManager.Tools(ToolIds.CurrentView.ToString()).SharedProps.Enabled = value
        Me.ToolBarsManager.Tools(ToolIds.Edit.ToString()).SharedProps.Enabled = value
        Me.ToolBarsManager.Tools(ToolIds.DayViewTimeScaling.ToString()).SharedProps.Enabled = value
        Me.ToolBarsManager.Tools(FileMenu.ConnectToDevice.ToString()).SharedProps.Enabled = value
        Me.ToolBarsManager.Tools(ToolIds.Save.ToString()).SharedProps.Enabled = value
        Me.ToolBarsManager.Tools(ToolIds.Import.ToString()).SharedProps.Enabled = value
        Me.ToolBarsManager.Tools(ToolIds.Clear.ToString()).SharedProps.Enabled = value
        Dim enumerator As ToolEnumerator = Toolbar.Tools.GetEnumerator()

        Do While enumerator.MoveNext()
            enumerator.Current.SharedProps.Enabled = value
        Loop

        ' Even while disabled, Help and Message History are switched back on so they stay
        ' reachable. A missing tool is ignored.
        If Not value Then

            Try
                Toolbar.Tools(HelpMenu.HelpItem.ToString()).SharedProps.Enabled = True
            Catch ex As Exception

            End Try

            Try
                Toolbar.Tools(ViewMenu.MessageHistory.ToString()).SharedProps.Enabled = True
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Start the application.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartApplication()
        RefreshMainFormText()
        ' Processes pending window messages so the updated title is painted before the connection
        ' work blocks the UI.
        System.Windows.Forms.Application.DoEvents()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If SchedulerApplicationRuntimeManager.Instance IsNot Nothing Then
            ' The handler is attached before connecting, so a server connection made during the
            ' call below is already observed.
            AddHandler SchedulerApplicationRuntimeManager.Instance.ObjectServerConnected,
                       AddressOf OnObjectServerConnected

            Try

                If SchedulerApplicationRuntimeManager.Instance.PluginStarter IsNot Nothing Then
                    ConnectToServerAndDevice(True)
                End If
            Finally
                ' The default cursor comes back even if connecting throws.
                Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' With connectToPluginDevice, the device from the plugin's connection context is tried first,
    ''' and the user is asked to pick one only if no platform exists afterwards. Without it, the
    ''' user picks straight away.
    ''' </summary>
    Private Sub ConnectToServerAndDevice(ByVal connectToPluginDevice As Boolean)
        OpenObjectServer()

        If connectToPluginDevice Then
            Me.ConnectToPluginDevice()

            If PlatForm Is Nothing Then
                SelectDevice()
            End If
        Else
            SelectDevice()
        End If
    End Sub

    <[Action](ToolIds.File, GetType(FileMenu), FileMenu.ConnectToServer)>
    Private Sub ConnectToServer(ByVal value As ToolAttribute)

        ' Proceeds only if the open project could be closed. The current device is then detached
        ' by assigning Nothing, and the server connection is re-established if a direction
        ' connection manager exists.
        If CloseProject(True) Then
            ConnectToDevice(Nothing, False, False, False)

            If SchedulerApplicationRuntimeManager.Instance.DirectionConnectionManager IsNot Nothing Then
                SchedulerApplicationRuntimeManager.Instance.DirectionConnectionManager.ConnectToServer()
            End If
        End If
    End Sub

    Public Sub SelectDevice()

        ' Device selection needs an object server and a plugin starter that implements
        ' ISelectDeviceProvider; otherwise nothing happens.
        If (ObjectServer Is Nothing) OrElse
            TypeOf SchedulerApplicationRuntimeManager.Instance.PluginStarter IsNot _
                ISelectDeviceProvider Then
            Return
        End If
        System.Windows.Forms.Application.DoEvents()
        Dim tmpDevice As IDevice = CType(
            SchedulerApplicationRuntimeManager.Instance.PluginStarter, ISelectDeviceProvider).SelectDevice(Me)

        If tmpDevice IsNot Nothing Then
            ScheduleManager.Clear()
            CalendarManager.Clear()
            ' Both managers are cleared and Device passes through Nothing before taking the chosen
            ' device, so the previous device is released before the new one is applied.
            Device = Nothing
            Device = tmpDevice
        Else
            ' A Nothing result from the provider leaves the current device as it is but disables
            ' the server-level controls.
            UpdateServerLevelControls(False)
        End If
    End Sub

    Private Sub ConnectToPluginDevice()

        Try

            ' Any exception while reading the context device is logged, and Device keeps its
            ' previous value.
            If SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Device IsNot Nothing Then
                Device = SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Device
            End If
        Catch ex As Exception
            Logger.Error("Unable to connect to device.", ex)
        End Try
    End Sub

    Private Sub OpenObjectServer()

        ' The server is taken from the plugin context only when none is held or it has closed. The
        ' main form becomes its synchronizer so the server can raise its events through the UI
        ' form.
        If ObjectServer Is Nothing OrElse Not ObjectServer.IsOpen Then
            ObjectServer = SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Server

            If TypeOf ObjectServer Is IEventSynchronizable Then
                CType(ObjectServer, IEventSynchronizable).Synchronizer = MainForm
            End If
        End If
    End Sub
    Public Sub ConnectToDevice(ByVal newDevice As IDevice, ByVal reloadToolbox As Boolean, ByVal openProject As Boolean, _
                               ByVal showErrorOnNullPlatform As Boolean)
        ' Assigning Device is the entire connection step here; passing Nothing detaches the
        ' current device.
        Me.Device = newDevice
    End Sub
#End Region

#Region "OTHER methods"
    Public Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub MainFormShown(ByVal sender As Object, ByVal e As EventArgs)
        ' In the designer, the application is never started.
        If Me.MainControl.IsDesignMode Then
            Return
        End If
        System.Windows.Forms.Application.DoEvents()
        StartApplication()
    End Sub
    ''' <summary>
    ''' Cancel the closing of the form if the selected Data Object iq changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' No prompt appears when a close is already in progress, the object is disposed, no
        ' platform or data manager exists, or the platform is still connecting with the device.
        ' Apart from the first two cases, the close then goes ahead as usual.
        If m_Closing OrElse Disposed OrElse (PlatForm Is Nothing) _
           OrElse (PlatForm.DataManager Is Nothing) OrElse PlatForm.IsConnectingWithDevice Then
            Return
        End If

        Try
            m_Closing = True

            ' Cancelling resets m_Closing so that a later close attempt asks again.
            If CancelExitOpenedProject(QueryAction.Quit) Then
                e.Cancel = True
                m_Closing = False
                Return
            End If
        Catch ex As Exception
            ' A failure while asking or saving is logged, and the application still closes.
            Logger.Error("An error occured while closing application:", ex)
        End Try
        ' Listeners are told about the close before this object is disposed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, String.Empty, String.Empty, "Closing"))
        Dispose()
    End Sub

    ''' <summary>
    ''' Returns True when the pending action should be cancelled. With Quit and changed data: Yes
    ''' saves through PreImport and cancels only if the save fails; No returns False, so the
    ''' application closes without saving; Cancel returns True. For other actions, Yes means
    ''' continue (False) and No means stop (True).
    ''' </summary>
    Private Function CancelExitOpenedProject(ByVal index As QueryAction) As Boolean

        If PlatForm Is Nothing _
            OrElse PlatForm.DataManager Is Nothing _
            OrElse PlatForm.DataManager.SelectedDataObject Is Nothing Then

            Return False
        End If
        ' Update the selected data object.
        PlatForm.SaveSelectedObject(PlatForm.DataManager.SelectedDataObject)
        ' The selected object is written back first, so edits still in the views count in the
        ' change check.
        Dim result As DataCheckResults = PlatForm.IsDataChanged()
        Dim qs As String = String.Empty
        Dim button As MessageBoxButtons = MessageBoxButtons.YesNoCancel

        Select Case result

            Case DataCheckResults.NothingChanged
                ' No save needed
            Case Else
                ' Arguments are evaluated left to right, so the ByRef call sets button before it
                ' is passed to MessageBox.Show.
                Select Case System.Windows.Forms.MessageBox.Show(GetQueryActionMessageParameters(index, button),
                                                                 ApplicationInformation.ApplicationName, button,
                                                                 MessageBoxIcon.Question)

                    Case DialogResult.Yes

                        If index = QueryAction.Quit Then
                            ' A Yes answer on Quit runs the switch check first. NoSave falls
                            ' through to return False, Valid saves, and any other result cancels
                            ' the quit.
                            Select Case QuerySwitchToWhereEver(True, index)

                                Case SwitchDialogResults.NoSave
                                    ' Nothing to do

                                Case SwitchDialogResults.Valid
                                    Return Not PreImport(index, result)
                                Case Else
                                    Return True
                            End Select
                        End If
                    Case DialogResult.No
                        Return index <> QueryAction.Quit
                    Case Else
                        Return True
                End Select
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Quit asks whether to save and uses Yes/No/Cancel. Every other action warns that changes will
    ''' be lost, asks whether to continue with Yes/No, and names the object as a calendar or a
    ''' schedule from ControlType.
    ''' </summary>
    Private Function GetQueryActionMessageParameters(ByVal index As QueryAction, _
                                                     ByRef button As MessageBoxButtons) As String

        Select Case index

            Case QueryAction.Quit
                button = MessageBoxButtons.YesNoCancel
                Return String.Format("The {0} are changed.{1}{1}Do you want to save the changes?", "calendars or/and schedules",
                                     Environment.NewLine)
            Case Else
                button = MessageBoxButtons.YesNo
                Return String.Format(
                    "The {0} is changed and if you continue, the changes will be lost.{1}{1}Do you want to continue?",
                    If(ControlType = ControlType.CalendarType, "calendar", "schedule"), Environment.NewLine)
        End Select
    End Function
    ''' <summary>
    ''' Returns True when no save is needed or the save ran without throwing; an exception returns
    ''' False, which makes the caller cancel the quit.
    ''' </summary>
    Private Function PreImport(ByVal index As QueryAction, ByVal result As DataCheckResults) As Boolean

        If index <> QueryAction.QueryCurrentObjectCanBeChanged Then

            Try
                Cursor.Current = Cursors.WaitCursor

                Select Case index

                    Case QueryAction.Quit

                        If PlatForm.IsOfflineSupported() Then
                            ' QuitQuering is combined into the change flags with Or. Platforms
                            ' with offline support save to the database; the others force a save
                            ' whose result is returned.
                            SaveDatabase(result Or DataCheckResults.QuitQuering)
                        Else
                            Return ForcingSave(Nothing)
                        End If
                    Case Else
                        SaveCurrentDatabase(result Or DataCheckResults.QuitQuering)
                End Select
            Catch ex As Exception
                Logger.Error("An error occured while saving the datadatabase:", ex)
                Return False
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End If
        Return True
    End Function

#End Region
#Region "AddingAppointmentBySeriliazation Event Handler"

    Public Sub OnAddingAppointmentBySeriliazation(ByVal e As DCAppointment)
        Dim ev As New AddingAppointmentArgs(e)
        RaiseEvent AddingAppointmentBySeriliazation(Me, ev)

        If ev.Cancel Then
            ' A handler that sets Cancel makes the appointment be removed again from its owner.
            ev.Owner.RemoveAppointment(e)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Select index change event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboBoxCurrentControlSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Ignores changes made by the code itself while Manual is set, and re-selection of the
        ' item that is already current.
        If Manual OrElse ComboBoxCurrentControl.SelectedItem Is m_ComboBoxCurrentItem Then
            Return
        End If

        ' The switch check runs only while a schedule is loaded; otherwise the selection changes
        ' straight away.
        If ScheduleManager.Schedule IsNot Nothing Then

            ' Each result is compared whole against these values, and the first match wins. The
            ' combined values in the empty cases let the switch proceed, as does Valid; for
            ' example, AutoFix Or NoSave matches an empty case. Only plain AutoFix, ManualFix,
            ' DoNothing, or AutoFix Or FailedToAutoFix put the previous item back.
            Select Case QuerySwitchToWhereEver(True, QueryAction.Quit)

                Case SwitchDialogResults.Valid

                Case SwitchDialogResults.AutoFix Or SwitchDialogResults.ManualFix

                Case SwitchDialogResults.AutoFix Or SwitchDialogResults.NoSave

                Case SwitchDialogResults.ManualFix Or SwitchDialogResults.NoSave

                Case SwitchDialogResults.AutoFix Or SwitchDialogResults.ManualFix Or SwitchDialogResults.NoSave

                Case SwitchDialogResults.AutoFix
                    CancelObjectSelection()
                    Return

                Case SwitchDialogResults.NoSave
                    ' Writes Nothing into the data manager's m_SelectedDataObject field by name,
                    ' so the switch goes ahead without keeping the current object as selected.
                    Tool.Generic.SetField(Of DataManager)("m_SelectedDataObject", Nothing, PlatForm.DataManager)

                Case SwitchDialogResults.ManualFix, SwitchDialogResults.DoNothing
                    CancelObjectSelection()
                    Return

                Case SwitchDialogResults.AutoFix Or SwitchDialogResults.FailedToAutoFix
                    MessageBox.Show(
                        String.Format("Failed to fix automatically the data."), ApplicationInformation.ApplicationName,
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    CancelObjectSelection()
                    Return
                Case Else
            End Select
        End If
        ' Remembering the item lets a later event for the same item return early.
        m_ComboBoxCurrentItem = ComboBoxCurrentControl.SelectedItem
        ResetSelectedDataObject(CType(ComboBoxCurrentControl.SelectedItem, ComboBoxItem))
    End Sub

    ''' <summary>
    ''' Puts back the combo item of the loaded schedule, matched by key against the schedule's
    ''' Index, with Manual set so the selection handler ignores the change. If no item matches, the
    ''' selection is left as it is; the result is always True.
    ''' </summary>
    Private Function CancelObjectSelection() As Boolean

        Manual = True

        For Each item As ComboBoxItem In ComboBoxCurrentControl.Items

            If item.Type = ControlType.ScheduleType AndAlso item.Key = ScheduleManager.Schedule.Index Then
                ComboBoxCurrentControl.SelectedItem = item
                Exit For
            End If
        Next
        Manual = False
        Return True
    End Function
#Region "Properties"

#End Region

#End Region
End Class
