' Gathers helper routines of the scheduler application: validation of the editing managers' item
' states, error-message choice, connection hand-over to a new object server, event counting by
' time of day and timed clearing of the info message. CheckValidation feeds each manager's status
' through IsOnError, and GetErrorMessage picks the text and buttons for the action being queried.
' ConnectToConnectionContext runs when the object server reports a connection and rewires the
' application to the plug-in's current server and device. ClearInfo arms a timer whose Elapsed
' handler blanks the message after a given number of ticks.
Option Strict On
Option Explicit On

Imports Braretix.Scheduler.Model.Managers
Imports Braretix.Scheduler.UI.Managers
Imports Braretix.Network.Data
Imports Braretix.Shared.Controls
Imports Braretix.Shared.Networking
Imports Braretix.Scheduler.Model.Items
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Utils
Imports Braretix.Shared.Collections
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Events
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.PlatForms.Bacnet
Imports Braretix.Scheduler.PlatForms.Lon
Imports Braretix.Scheduler.Gpl.Model
Imports Braretix.Scheduler.PlatForms.Lon.Model
Imports Braretix.Shared.Runtime
Imports Braretix.Utils
Imports Braretix.Scheduler.UI.Items
Imports System.ComponentModel

Partial Public Class SchedulerApplication
    Implements IDisposable

#Region "Nested types"
    Friend Enum MenuFlag
        Popup
        ChangingEditor
    End Enum

#End Region

#Region "Variables"


#End Region

#Region "Properties"
#End Region

#Region "Helper Methods"
    Public Delegate Sub AddingAppointmentBySeriliazationEventHandler(ByVal sender As Object, ByVal e As AddingAppointmentArgs)
    Public Delegate Sub CommandingActionEventHandler(ByVal sender As Object, ByVal e As CommandingActionArgs)
    Public Delegate Sub EditingRequestEventHandler(ByVal sender As Object, ByVal e As EditingRequestArgs)
    Public Delegate Sub PropertyChangedEventHandler(ByVal sender As Object, ByVal e As PropertyChangedArgs)

    Private Delegate Sub DeviceTimeCallback()
    Private Delegate Sub ShowMessageCallback(ByVal value As String, ByVal clearMessage As Boolean)

    Private Delegate Sub RefreshCallback(ByVal fresh As Boolean)

    ''' <summary>
    ''' Chooses the managers to check from the selected data object: four schedule managers for a
    ''' Schedule, otherwise only the calendar list view. Only statuses that IsOnError flags are
    ''' kept, keyed by the manager's DataInPage, so an empty dictionary means nothing is in error.
    ''' </summary>
    Private Function CheckValidation() As Dictionary(Of DataInPage, ItemStats)
        Dim list As Dictionary(Of DataInPage, ItemStats) = New Dictionary(Of DataInPage, ItemStats)
        Dim value As ItemStats
        Dim managers As List(Of IControlManager) = New List(Of IControlManager)

        If TypeOf PlatForm.DataManager.SelectedDataObject Is Schedule Then
            managers.Add(ScheduleManager.WeekViewManager)
            managers.Add(ScheduleManager.ListViewManager)
            managers.Add(ScheduleManager.TableEventEditorManager.EventsManager)
            managers.Add(ScheduleManager.ScheduleEffectiveDateRangeManager)

        Else
            managers.Add(CalendarManager.ListViewManager)
        End If

        For Each current As IControlManager In managers
            value = current.GetItemsStatus()
            If IsOnError(value) Then
                list.Add(current.DataInPage, value)
            End If

        Next

        Return list
    End Function

    ''' <summary>
    ''' Walks every defined ItemStats value, skips the five informational ones and returns True as
    ''' soon as any other value shares a bit with the given status. For example, a status holding
    ''' only DateExpired matches nothing outside the skipped set and gives False.
    ''' </summary>
    Public Function IsOnError(ByVal index As ItemStats) As Boolean
        Dim name As ItemStats
        For Each value As Object In [Enum].GetValues(GetType(ItemStats))
            name = CType(value, ItemStats)
            Select Case name
                Case ItemStats.NoError, ItemStats.DateInactivate, ItemStats.DateActivate, ItemStats.DateExpired, ItemStats.SpecialDayNoEvent
                Case Else
                    If (name And index) > 0 Then
                        Return True
                    End If
            End Select
        Next

        Return False
    End Function

    ''' <summary>
    ''' Strips the DateActivate, DateInactivate and DateExpired bits and keeps all others,
    ''' SpecialDayNoEvent included, so the result holds the error bits plus any remaining state
    ''' bits.
    ''' </summary>
    Public Function GetErrorIndex(ByVal value As ItemStats) As ItemStats
        Dim index As ItemStats = value
        Dim exclude As ItemStats() = {ItemStats.DateActivate, ItemStats.DateInactivate, ItemStats.DateExpired}
        For Each name As ItemStats In exclude
            index = index And Not name
        Next

        Return index
    End Function


    ''' <summary>
    ''' Both branches set button and image, so callers can use the ByRef outputs right away. Only
    ''' ToDevice is a hard stop with an OK button; every other action lets the user choose with
    ''' Yes/No.
    ''' </summary>
    Private Function GetErrorMessage(ByVal canNoSave As Boolean, ByRef button As MessageBoxButtons, ByRef image As MessageBoxIcon, ByVal index As QueryAction) As String
        Dim message As String = String.Empty
        Select Case index
            Case QueryAction.ToDevice
                message = String.Format("The {0} cannot be sent as errors were found.", IIf(ControlType = ControlType.ScheduleType, "schedule", "calendar"))
                button = MessageBoxButtons.OK
                image = MessageBoxIcon.Error

            Case Else
                message = String.Format("Errors were found.{0}Do you want to continue?", Environment.NewLine)
                button = MessageBoxButtons.YesNo
                image = MessageBoxIcon.Question
        End Select
        Return message
    End Function


    Public Function IsTimeOn24Hours() As Boolean
        ' "tt" is the AM/PM designator in .NET time format strings, so its absence means the
        ' format is 24-hour.
        Return Not TimeFormat.Contains("tt")
    End Function

    Public Function IsDeviceSupported(ByVal device As IDevice) As Boolean
        If BacnetPlatForm.IsDeviceSupported(device) Then
            Return True
        ElseIf LonPlatForm.IsDeviceSupported(device) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub OnObjectServerConnected(ByVal sender As Object, ByVal e As EventArgs)
        ConnectToConnectionContext()
    End Sub

    Private Sub ConnectToConnectionContext()
        ' With no connection context the method does nothing, so the current server stays in
        ' place.
        If SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext IsNot Nothing Then
            ' The server the new connection takes the place of is closed as the application's stop
            ' closes it, so its reader reports nothing to the window.
            If m_ObjectServer IsNot Nothing AndAlso m_ObjectServer IsNot SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Server Then
                If TypeOf m_ObjectServer Is IEventSynchronizable Then CType(m_ObjectServer, IEventSynchronizable).Synchronizer = Nothing
                m_ObjectServer.CloseConnection()
            End If
            m_ObjectServer = SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Server

            ' The new server gets the main form as its synchronizer before the status update and
            ' device connection below run.
            If (Not m_ObjectServer Is Nothing) AndAlso TypeOf m_ObjectServer Is IEventSynchronizable Then
                DirectCast(m_ObjectServer, IEventSynchronizable).Synchronizer = m_MainForm
            End If

            UpdateConnectionStatus(True)
            If SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Device IsNot Nothing Then
                ConnectToDevice(SchedulerApplicationRuntimeManager.Instance.PluginStarter.ConnectionContext.Device, True, True, True)
            End If

            ' SelectDevice runs after any device connection so it sees the state ConnectToDevice
            ' left.
            SelectDevice()
        End If

    End Sub
    ''' <summary>
    ''' Returns False only when asking is requested and CancelExitOpenedProject reports a cancel;
    ''' without asking it always returns True.
    ''' </summary>
    Public Function CloseProject(ByVal askToSave As Boolean) As Boolean
        Dim value As Boolean = True
        If askToSave Then
            If CancelExitOpenedProject(QueryAction.Quit) Then
                value = False
            End If
        End If

        Return value
    End Function

    Private Shared Sub AddKey(ByVal items As List(Of String), ByVal key As String, ByVal endOfPeriod As Boolean)
        ' A period ending at midnight adds no key, because 00:00:00 as an end time closes the day
        ' and is not a separate switch point. The same time as a start is still counted.
        If endOfPeriod AndAlso key = "00:00:00" Then
            Return
        End If

        If Not items.Contains(key) Then
            items.Add(key)
        End If
    End Sub

    ''' <summary>
    ''' Counts the distinct times of day at which events switch. For example, 08:00–12:00 and
    ''' 12:00–00:00 give the keys 08:00:00 and 12:00:00: the shared 12:00 is added once and the
    ''' midnight end is dropped, so the result is 2.
    ''' </summary>
    Public Shared Function GetEventNumber(ByVal items As List(Of DCAppointment)) As Integer

        Dim keys As List(Of String) = New List(Of String)()
        For Each app As DCAppointment In items
            AddKey(keys, app.StartDateTime.ToString("HH:mm:ss"), False)
            AddKey(keys, app.EndDateTime.ToString("HH:mm:ss"), True)
        Next

        Return keys.Count()
    End Function

    ''' <summary>
    ''' Same count as the List overload, for a PowerList.
    ''' </summary>
    Public Shared Function GetEventNumber(ByVal items As PowerList(Of DCAppointment)) As Integer

        Dim keys As List(Of String) = New List(Of String)()
        For Each app As DCAppointment In items
            AddKey(keys, app.StartDateTime.ToString("HH:mm:ss"), False)
            AddKey(keys, app.EndDateTime.ToString("HH:mm:ss"), True)
        Next

        Return keys.Count
    End Function

    ''' <summary>
    ''' Same count, for each item of an Infragistics appointment subset, read as a DCAppointment.
    ''' </summary>
    Public Shared Function GetEventNumber(ByVal items As AppointmentsSubsetCollection) As Integer
        Dim keys As List(Of String) = New List(Of String)

        For Each app As DCAppointment In items
            AddKey(keys, app.StartDateTime.ToString("HH:mm:ss"), False)
            AddKey(keys, app.EndDateTime.ToString("HH:mm:ss"), True)
        Next

        Return keys.Count
    End Function
    ''' <summary>
    ''' Same count, for each item of a full Infragistics appointments collection, read as a
    ''' DCAppointment.
    ''' </summary>
    Public Shared Function GetEventNumber(ByVal items As AppointmentsCollection) As Integer
        Dim keys As List(Of String) = New List(Of String)

        For Each app As DCAppointment In items
            AddKey(keys, app.StartDateTime.ToString("HH:mm:ss"), False)
            AddKey(keys, app.EndDateTime.ToString("HH:mm:ss"), True)
        Next

        Return keys.Count
    End Function
    ''' <summary>
    ''' Moves focus off the active control onto the panel's border buttons under a wait cursor. Any
    ''' focus failure is ignored, and DoEvents still runs so queued focus messages are handled
    ''' before the saved cursor comes back.
    ''' </summary>
    Friend Sub CloseSuspendingChangeOnControl()
        Dim saveCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            MainForm.ActiveControl = Nothing
            Me.MainControl.PanelBorderButtons.Focus()
            Me.MainControl.PanelBorderButtons.Select()

        Catch ex As Exception
        End Try

        DoEvents()
        System.Windows.Forms.Cursor.Current = saveCursor
    End Sub


    ''' <summary>
    ''' The value is the number of timer ticks before the info message is blanked. Resetting the
    ''' count first means a new call restarts the wait in full even while the timer is already
    ''' running.
    ''' </summary>
    Public Sub ClearInfo(ByVal value As Integer)
        InfoClearTimerCount = 0
        InfoClearTimerCountMax = value
        InfoClearTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' ClearInfo resets the count, so the message is cleared on the tick count it was given.
    ''' Elapsed runs on a thread-pool thread unless SynchronizingObject is set.
    ''' </summary>
    Private Sub InfoClearTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles InfoClearTimer.Elapsed
        InfoClearTimerCount = InfoClearTimerCount + 1
        If InfoClearTimerCount >= InfoClearTimerCountMax Then
            ' The timer stops before the message is cleared, so it fires no more until ClearInfo
            ' enables it again.
            InfoClearTimer.Enabled = False
            ShowMessage(String.Empty, True)
        End If

    End Sub

    Public Shared Function GetScheduleImage(ByVal name As String) As System.Drawing.Icon
        ' Loads the named icon from the application's resources through ResourceObjectStore and
        ' casts it to Icon.
        Return DirectCast(ResourceObjectStore.GetResourceObject(name, "SchduleImage", My.Resources.ResourceManager), Icon)
    End Function
    Public Sub DisableControls()
        ToolBarsManager.Enabled = False

    End Sub


    ''' <summary>
    ''' Clears the platform's data objects and the current-control combo box items together, so the
    ''' combo offers no entries for objects that are gone.
    ''' </summary>
    Public Sub ClearObjects()
        PlatForm.DataManager.ClearObjects()
        ComboBoxCurrentControl.Items.Clear()
    End Sub
#End Region
End Class
