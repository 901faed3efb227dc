' Shows a single reference day of schedule events in a day view and keeps their error flags and
' menu state current. The constructor wires the manager to the shared application, its controls
' manager list and a refresh timer, then marks the first day with a transparent holiday.
' Appointments come in through AddAppointment, either from pasting saved items or from the editor,
' and are re-anchored onto that first day. Status checks count events against
' MaxLimitNumberOfColumnItems and test each item for overlap and for an empty or reversed
' interval. Whenever the watched panel becomes visible, the timer is restarted, and it resets the
' menu and toolbar states after five ticks.
Imports System.Windows.Forms
Imports Braretix.Shared.Runtime.ApplicationInformation
Imports Braretix.Crystal.Controls.Palette

Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Events
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Tool.Date
Imports System.Drawing

Imports Braretix.Scheduler.UI.Editors
Imports Braretix.Scheduler.Tool
Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Renders

Imports Braretix.Scheduler.UI.Renders.Settings
Imports Braretix.Scheduler.UI.Renders.Colors
Imports Braretix.Scheduler.UI.Renders.Fonts
Imports Braretix.Shared.Collections

Namespace UI.Managers
    Public Class TimeViewManager
        Inherits EventManager

        Private m_ScheduleManager As ScheduleManager
        ''' <summary>
        ''' Its visibility acts as this manager's focus, and each time it becomes visible the
        ''' refresh timer starts again.
        ''' </summary>
        Private WithEvents m_Panel As Panel
        Private WithEvents TimerRefresh As Timer
        ''' <summary>
        ''' Counts timer ticks modulo 5, and TimerRefreshOn sets it back to zero.
        ''' </summary>
        Private TimerRefreshDelay As Integer

        ''' <summary>
        ''' The getter reports whether the panel is visible, and the setter ignores what is
        ''' assigned.
        ''' </summary>
        Public Overrides Property Focused As Boolean
            Get
                Return m_Panel.Visible
            End Get
            Set(value As Boolean)

            End Set
        End Property
        Public Property ScheduleManager As ScheduleManager
            Get
                Return m_ScheduleManager
            End Get
            Protected Set(value As ScheduleManager)
                m_ScheduleManager = value
            End Set
        End Property

        Public Sub New(owner As SchedulerApplication, value As UltraDayView, uimanager As ScheduleManager)
            MyBase.New(owner, value, 1, owner.MainControl.TableEventEditor1.AppointmentEditor1, 1, False)
            Me.ScheduleManager = uimanager
            Initialization()
            ' Registers this manager in the application's list of control managers, so the
            ' ScheduleManager must be set first.
            Application.IControlManagers.Add(Me)
            m_Panel = Application.MainControl.StateButtonMonth.AssociatedObject
            TimerRefresh = RunTime.GetNewTimer(Application.MainControl.ComponentsContainer, 60)
            ' Adds a holiday on the first day date labelled "Null", with transparent colours and
            ' left-aligned text.
            Dim newHoliday As Holiday = Me.DayView.CalendarInfo.Holidays.Add(Me.GetFirstDayDate(), "Null")
            newHoliday.Appearance.BackColor = System.Drawing.Color.Transparent
            newHoliday.Appearance.BorderColor = System.Drawing.Color.Transparent
            newHoliday.Appearance.BackColorDisabled = System.Drawing.Color.Transparent
            newHoliday.Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
            newHoliday.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
        End Sub

        Private Sub Initialization()
            Tool.Attribute.FillActionCollection(Me, Application.Functions)
            ' The format is built from character codes as a quoted space, so the day header shows
            ' literal text instead of date parts.
            DayView.DayTextFormat = Chr(34) & Chr(32) & Chr(34)
            Me.DataInPage = DataInPage.SpecialDaysAppointment
        End Sub
        <Action(ToolIds.TimeViewMenu, GetType(TimeViewMenu), TimeViewMenu.NewTimeEvent)>
        Protected Overrides Sub CreateNewItem(value As UI.Enums.Attributes.ToolAttribute)

            ' Clears the selection so the editor, opened by a simulated Enter key, acts on a new
            ' item.
            Me.CalendarInfo.SelectedAppointments.Clear()
            Me.EventAgent.LaunchEditor(Me, New KeyEventArgs(Keys.Enter))
        End Sub
        Protected Overrides Sub PasteSavedItems()
            ' Pastes only when the first saved item came from an EventManager, and each item goes
            ' through AddAppointment so it lands on the reference day.
            If Application.SavedItems.Count <> 0 AndAlso TypeOf (Application.SavedItems(0).Owner) Is EventManager Then
                For Each app In Me.GetSavedItems
                    AddAppointment(app)
                Next
            End If
        End Sub

        Private Sub TimeViewManager_AddingAppointment(sender As Object, e As AddingAppointmentArgs) Handles Me.AddingAppointment
            ' Once the event count is over the limit, a new appointment is still added but is
            ' flagged NotInLimitRange.
            If Me.IsAllDayEvent(e.Appointment) Then
                e.Cancel = True
            ElseIf SchedulerApplication.GetEventNumber(CalendarInfo.Appointments) > MaxLimitNumberOfColumnItems Then
                e.Appointment.Stat = ItemStats.NotInLimitRange
            End If
        End Sub

        ''' <summary>
        ''' The time view holds no all-day events, so this returns False and the cancel branch above
        ''' is never taken.
        ''' </summary>
        Private Function IsAllDayEvent(item As DCAppointment) As Boolean
            Dim result As Boolean

            'No all day event in time view
            result = False
            Return result
        End Function

        Protected Overrides Sub OnRemoveAppointment()
            ' Skips removal when nothing is pending or the appointment is not in this calendar.
            If RemovingAppointment IsNot Nothing AndAlso Me.CalendarInfo.Appointments.Contains(RemovingAppointment) Then
                MyBase.OnRemoveAppointment()
            End If
        End Sub
        Public Overrides Sub ShowConstraintMessage()
            MessageBox.Show(String.Format("Cannot add a new Event: The maximum number of events is limited to {0}. ", MaxLimitNumberOfColumnItems), ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Sub
        ''' <summary>
        ''' Counts every appointment in the calendar and ignores the day argument.
        ''' </summary>
        Friend Overrides Function IsNumberOfItemsInRange(value As DayOfWeek) As Boolean
            Return SchedulerApplication.GetEventNumber(CalendarInfo.Appointments) <= MaxLimitNumberOfColumnItems
        End Function

        Public Sub AddAppointment(value As DCAppointment)
            Dim sTime As Date = GetFirstDayDate()
            ' Keeps the item's hour, minute and second on the first day date, so a 09:30:00 start
            ' maps to 09:30:00 on the reference day. Only the Day is set from this, and
            ' StartDateTime stays unchanged.
            sTime = New Date(sTime.Year, sTime.Month, sTime.Day, value.StartDateTime.Hour, value.StartDateTime.Minute, value.StartDateTime.Second)
            value.Day = DayView.CalendarInfo.GetDay(sTime, True)
            ' For an item running from 22:00 to 02:00 the next day, the end is first cut at the
            ' day boundary from BegainningOfDay, the item is added, and then the original end is
            ' put back on the returned appointment.
            If Tool.[Date].IsCrossingOverDays(value.StartDateTime, value.EndDateTime) Then
                Dim last = value.EndDateTime
                value.EndDateTime = Tool.[Date].BegainningOfDay(value.StartDateTime, 1)
                value = DirectCast(DayView.CalendarInfo.Appointments.Add(value), DCAppointment)
                value.EndDateTime = last

            Else
                DayView.CalendarInfo.Appointments.Add(value)
            End If
        End Sub
        Public Sub ClearAppointment()
            DayView.CalendarInfo.Appointments.Clear()
            If DayView.SelectedTimeSlotRange IsNot Nothing Then
                ' Setting the end one second before the start collapses the selected time slot
                ' range.
                DayView.SelectedTimeSlotRange.EndDateTime = DayView.SelectedTimeSlotRange.StartDateTime.AddSeconds(-1)
                DayView.SelectedTimeSlotRange.EndDateTime = DayView.SelectedTimeSlotRange.StartDateTime.AddSeconds(-1)
            End If
        End Sub

        <Action(ToolIds.None, Nothing, "InitiliazeMenu")>
        Protected Overridable Sub InitiliazeMenu()
            ' Works only while the panel is visible, replaying the last mouse-down location and
            ' Ctrl state before it updates the popup menu text.
            If Focused Then
                DayViewMouseDown(Application.MouseDownLocation, Application.CtrlKeyDown)
                Application.SetPopupMenuText(Me)
            End If
        End Sub

        Private Sub m_Panel_VisibleChanged(sender As Object, e As EventArgs) Handles m_Panel.VisibleChanged
            If m_Panel.Visible Then
                TimerRefreshOn()
            End If
        End Sub

        Private Sub TimerRefreshOn()
            TimerRefreshDelay = 0
            TimerRefresh.Enabled = True

        End Sub

        Private Sub TimerRefresh_Tick(sender As Object, e As EventArgs) Handles TimerRefresh.Tick
            If TimerRefresh.Enabled Then
                ' Counts 1, 2, 3, 4 and then back to 0, so the timer turns itself off on the fifth
                ' tick after TimerRefreshOn.
                TimerRefreshDelay = (TimerRefreshDelay + 1) Mod 5
                '>timer1delay c'est affecter au suivant indice 5 donc egal zero	
                If TimerRefreshDelay = 0 Then

                    TimerRefresh.Enabled = False
                    Application.ResetMenuToolbarAvailabilities()

                End If
            End If
        End Sub

        Public Overrides Function ExistAppointmentOfCrossingOverDays() As Boolean

            Return MyBase.ExistAppointmentOfCrossingOverDays
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Releases the timer, panel, agent and editor resources before the base class disposes
            ' itself.
            RunTime.Dispose(TimerRefresh)
            RunTime.Dispose(m_Panel)
            RunTime.Dispose(EventAgent)
            RunTime.Dispose(TimerEditorEnterEditMode)
            RunTime.Dispose(AppointmentEditorManager)
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ResetErrorStatus()
            ' The limit flag covers the whole list, so when the count is over the limit every
            ' appointment gets NotInLimitRange along with its own flags.
            Dim actualError As ItemStats = IIf(SchedulerApplication.GetEventNumber(DayView.CalendarInfo.Appointments) > MaxLimitNumberOfColumnItems,
                                                   ItemStats.NotInLimitRange, ItemStats.NoError)
            For Each app As DCAppointment In DayView.CalendarInfo.Appointments
                app.Stat = GetItemError(app) Or actualError
            Next
        End Sub

        Function GetItemError(value As DCAppointment) As ItemStats
            Dim result As ItemStats = ItemStats.NoError
            If IsAppointmentOverlapping(value) Then result = result Or ItemStats.Overlapping
            ' An item whose start equals its end, for example 10:00 to 10:00, counts as a
            ' NullInterval.
            If value.StartDateTime >= value.EndDateTime Then result = result Or ItemStats.NullInterval
            Return result
        End Function

        Protected Overrides Function GetErrorArgs() As Object()
            ' Supplies the limit and the suffix text used to format the error message.
            Return New Object() {MaxLimitNumberOfColumnItems, " per special day event "}
        End Function

        Public Overrides Function GetExternalItemsStatus(items As PowerList(Of DCAppointment)) As ItemStats
            Dim result As ItemStats = ItemStats.NoError
            ' No list is flagged SpecialDayNoEvent alone. An empty list is flagged SpecialDayNoEvent,
            ' and the checks below still run and add their flags.
            If items Is Nothing Then Return ItemStats.SpecialDayNoEvent
            If items.Count = 0 Then result = ItemStats.SpecialDayNoEvent

            result = result Or IIf(SchedulerApplication.GetEventNumber(items) > MaxLimitNumberOfColumnItems, ItemStats.NotInLimitRange, ItemStats.NoError)
            ' Each pair is compared once with i less than j, so three items give three overlap
            ' tests, and the flags add up with Or.
            For i = 0 To items.Count - 1
                Dim app = items(i)

                If app.StartDateTime >= app.EndDateTime Then result = result Or ItemStats.NullInterval
                For j = i + 1 To items.Count - 1
                    Dim app2 = items(j)
                    If ItemsOverlapping(app, app2) Then result = result Or ItemStats.Overlapping
                Next
            Next
            Return result
        End Function
        Protected Overrides Sub UpdateAppointmentOwner()
            MyBase.UpdateAppointmentOwner()
            ' Refreshes the list view only when exactly one item is selected. DirectCast throws if
            ' that item is not a SpecialDayEventItem.
            If ScheduleManager.ListViewManager.ListView.SelectedItems.Count = 1 Then
                ScheduleManager.ListViewManager.UpdateItems(DirectCast(ScheduleManager.ListViewManager.ListView.SelectedItems(0), SpecialDayEventItem))
            End If
        End Sub
        Protected Overrides Sub AppointmentEdited(value As String)
            ' Sends edited values to the ScheduleManager instead of handling them here.
            ScheduleManager.OnEventDefaultValueChanged(value)
        End Sub
    End Class
End Namespace
