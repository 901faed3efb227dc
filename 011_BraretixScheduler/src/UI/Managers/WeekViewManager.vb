Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Tool.RunTime
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Tool.Attribute
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Scheduler.UI.Items.Opeartions
Imports Braretix.Scheduler.UI.Events
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.Model.Enums
Imports System.Collections.ObjectModel

Namespace UI.Managers
    Public Class WeekViewManager
        Inherits EventManager

        ' Private panel members.
        Private WithEvents m_Panel As Panel

        Private m_UIControlManager As ScheduleManager
        Private WithEvents TimerRefresh As Timer
        Private TimerRefreshDelay As Integer


        ' This constructor is used to initialize a WeekManager instance.
        Public Sub New(ByVal owner As SchedulerApplication, ByVal value As UltraDayView)
            MyBase.New(owner, value, 7, owner.MainControl.AppointmentEditor2, 0, True)

            Initialization()
        End Sub

        'Initialize Manager's UI and set aspecial keys
        Private Sub Initialization()

            'get schedule manager
            ScheduleManager = Application.ScheduleManager

            'Fill Action During month changed or first loading
            FillActionCollection(Me, Application.Functions)
            DataInPage = DataInPage.WeeklySchedule

            'add current manager in control manager collection of application class
            Application.IControlManagers.Add(Me)

            'add panel
            m_Panel = CType(Application.MainControl.StateButtonDay.AssociatedObject, Panel)

            TimerRefresh = GetNewTimer(Application.MainControl.ComponentsContainer, 60)

            'Mark each day of the week as a transparent holiday
            Dim firstDayOfWeek As Date = [Date].BegainningOfDay(GetFirstDayDate, 0)
            For dayNumber As Integer = 0 To 6
                ' Each of the seven days gets a holiday with blank text. Every colour is
                ' transparent, so the holiday adds no visible fill.
                Dim firstDay As Holiday = DayView.CalendarInfo.Holidays.Add(firstDayOfWeek.AddDays(dayNumber), " ")
                firstDay.Appearance.BackColor = System.Drawing.Color.Transparent
                firstDay.Appearance.BorderColor = System.Drawing.Color.Transparent
                firstDay.Appearance.BackColorDisabled = System.Drawing.Color.Transparent
                firstDay.Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                firstDay.Appearance.TextHAlign = Infragistics.Win.HAlign.Left

            Next

        End Sub

        ''' <summary>
        ''' New Day Event Action
        ''' </summary>
        ''' <param name="value"></param>
        ''' <remarks>Create new Day event. It clears selected items collection and show editor</remarks>
        <Action(ToolIds.DayViewMenu, GetType(DayViewMenu), DayViewMenu.NewWeekEvent)>
        Protected Overrides Sub CreateNewItem(ByVal value As ToolAttribute)
            ' With the selection cleared, the editor opens for a new event, not the selected one.
            CalendarInfo.SelectedAppointments.Clear()
            EventAgent.LaunchEditor(Me, New KeyEventArgs(Keys.Enter))
        End Sub

        ''' <summary>
        ''' Change Week View Apply to Every Day Action
        ''' </summary>
        ''' <param name="value">enables method to perform specefic task regarding the actions happened in the application</param>
        <Action(ToolIds.DayViewMenu, GetType(DayViewMenu), DayViewMenu.ApplyToEveryDay)>
        Private Sub ChangingWeekViewApplyToEveryDay(ByVal value As ToolAttribute)

            'copy every thing
            ChangingWeekViewByCopyDay(Nothing)

            Dim startDay As Infragistics.Win.UltraWinSchedule.Day = DayView.CalendarInfo.GetDay(GetFirstDayDate, False)
            ' Pastes into every visible day, the source day included, starting at the first one.
            PasteAppointments(startDay, startDay.DayNumber + MaximumWeeksVisible - 1, GetSavedItems)


        End Sub

        ''' <summary>
        ''' Change Week View Clear Day Action
        ''' </summary>
        ''' <param name="value">enables method to perform specefic task regarding the actions happened in the application</param>
        ''' <remarks>Clear Day clears each day's appoitments </remarks>
        <Action(ToolIds.DayViewMenu, GetType(DayViewMenu), DayViewMenu.ClearDay)>
        Private Sub ChangingWeekViewByClearDay(ByVal value As ToolAttribute)
            Dim selectedDay As VisibleDay = Me.DayView.GetVisibleDayFromPoint(Application.MouseDownLocation)
            If selectedDay IsNot Nothing Then
                ' The events are gathered first and removed after the walk ends, so the subset
                ' being enumerated is not changed under it.
                Dim apps As List(Of Appointment) = New List(Of Appointment)
                Dim enumerator As AppointmentSubsetEnumerator = selectedDay.Day.Appointments.GetEnumerator
                While enumerator.MoveNext
                    ' Every appointment in the view must be a DCAppointment, or the cast throws.
                    Dim dcApp As DCAppointment = CType(enumerator.Current, DCAppointment)
                    apps.Add(dcApp)
                End While

                For Each dcApp As Appointment In apps
                    DayView.CalendarInfo.Appointments.Remove(dcApp)
                Next
                apps.Clear()

            End If
        End Sub

        ''' <summary>
        ''' Change Week View Apply to Monday Through Friday Action
        ''' </summary>
        ''' <param name="value">enables method to perform specefic task regarding the actions happened in the application</param>
        ''' <remarks>Apply MOnday throug Friday Appoitment to other weekdays</remarks>
        <Action(ToolIds.DayViewMenu, GetType(DayViewMenu), DayViewMenu.ApplyToMondayThroughFriday)>
        Private Sub ChangingWeekViewByApplyToMondayToFriday(ByVal value As ToolAttribute)

            'copy every thing
            ChangingWeekViewByCopyDay(Nothing)

            Dim firstDay As Date = GetFirstDayDate()
            Dim mondayDay As Infragistics.Win.UltraWinSchedule.Day = Nothing

            ' Here MaximumWeeksVisible is used as the number of visible days.
            Select Case MaximumWeeksVisible
                Case 5
                    'do nothing monday is first day
                    mondayDay = DayView.CalendarInfo.GetDay(firstDay, False)
                    PasteAppointments(mondayDay, mondayDay.DayNumber + 4, GetSavedItems)
                Case 7
                    ' With seven days the week may not start on Monday, so the search finds
                    ' Monday's date first. Monday plus 4 is Friday.
                    mondayDay = GetUltraWinScheduleDay(DayOfWeek.Monday.ToString)
                    PasteAppointments(mondayDay, mondayDay.DayNumber + 4, GetSavedItems)
                Case Else
                    mondayDay = DayView.CalendarInfo.GetDay(firstDay, False)
                    PasteAppointments(mondayDay, mondayDay.DayNumber + MaximumWeeksVisible - 1, GetSavedItems)
            End Select

        End Sub


        ''' <summary>
        ''' startDay must be a DayOfWeek name such as "Monday". The search goes forward from the
        ''' first day of the week.
        ''' </summary>
        Private Function GetUltraWinScheduleDay(ByVal startDay As String) As Infragistics.Win.UltraWinSchedule.Day
            Dim firstDay As Date = GetFirstDayDate()
            While Not firstDay.DayOfWeek.ToString.Equals(startDay)
                firstDay = firstDay.AddDays(1)
            End While
            Return DayView.CalendarInfo.GetDay(firstDay, False)
        End Function

        ''' <summary>
        ''' Change Time View Clear Week Action
        ''' </summary>
        ''' <param name="value">enables method to perform specefic task regarding the actions happened in the application</param>
        <Action(ToolIds.DayViewMenu, GetType(DayViewMenu), DayViewMenu.ClearWeek)>
        Private Sub ChangingWeekViewByClearWeek(ByVal value As ToolAttribute)
            ' Clears every event in the view, not only the selected day's.
            DayView.CalendarInfo.Appointments.Clear()
        End Sub

        ''' <summary>
        ''' Change Time View Copy Day Action
        ''' </summary>
        ''' <param name="value">enables method to perform specefic task regarding the actions happened in the application</param>
        ''' <remarks>Copy saserlected Appointments</remarks>
        <Action(ToolIds.DayViewMenu, GetType(DayViewMenu), DayViewMenu.CopyDay)>
        Private Sub ChangingWeekViewByCopyDay(ByVal value As ToolAttribute)
            CopySelectedItems(False)
        End Sub

        ''' <summary>
        ''' The saved list is emptied first, even when nothing is found to copy.
        ''' </summary>
        Protected Overrides Sub CopySelectedItems(ByVal isCut As Boolean)
            ' Clear saved items list.
            Application.SavedItems.Clear()
            Dim selectedDay As VisibleDay = Me.DayView.GetVisibleDayFromPoint(Application.MouseDownLocation)


            'seek selected day
            If selectedDay Is Nothing OrElse selectedDay.Day.Appointments.Count = 0 Then
                'Either the day was empty or the mouse click point is not in the visible 
                'appointment area. So get the selected appointment instead.
                If Me.CalendarInfo.SelectedAppointments.Count = 0 Then Exit Sub

                'The user can select only one appointment at a time in DayView.
                'get the selected appointment's day instead.
                selectedDay = Me.DayView.VisibleDays(Me.CalendarInfo.SelectedAppointments(0).Day.Date)
            End If

            If selectedDay IsNot Nothing Then
                Dim enumerator As AppointmentSubsetEnumerator = selectedDay.Day.Appointments.GetEnumerator
                While enumerator.MoveNext
                    'convert Appointment to dcAppointment
                    Dim dcApp As DCAppointment = CType(enumerator.Current, DCAppointment)
                    'Add savedAppointment
                    Application.SavedItems.Add(New GenericSavedItem(Of EventManager, DCAppointment)(Me, CType(dcApp.Clone, DCAppointment), dcApp, ControlType.ScheduleType, Application.ScheduleManager.Schedule.Index, isCut))

                End While
            End If

        End Sub

        ''' <summary>
        ''' Change Time View Paste Day Action
        ''' </summary>
        ''' <param name="value">enables method to perform specefic task regarding the actions happened in the application</param>
        <Action(ToolIds.DayViewMenu, GetType(DayViewMenu), DayViewMenu.PasteDay)>
        Private Sub ChangingWeekViewByPasteDay(ByVal value As ToolAttribute)
            PasteSavedItems()
        End Sub

        Private Sub PasteAppointments(ByVal startday As Infragistics.Win.UltraWinSchedule.Day, ByVal endDayNumber As Integer, ByVal items As List(Of DCAppointment))
            Dim currentDay As Infragistics.Win.UltraWinSchedule.Day = startday
            Dim lastDay As Date = GetLastDayDate()
            ' Runs endDayNumber - DayNumber + 1 times. Past the last visible day it wraps to the
            ' first, so a range that starts mid-week still covers the days before the start.
            For day As Integer = startday.DayNumber To endDayNumber
                PasteItemsToDay(currentDay, items)
                currentDay = DayView.CalendarInfo.GetDay(currentDay.Date.AddDays(1), False)
                If currentDay Is Nothing OrElse currentDay.Date > lastDay Then
                    currentDay = DayView.CalendarInfo.GetDay(GetFirstDayDate(), False)
                End If

            Next
        End Sub

        Private Sub PasteItemsToDay(ByVal day As Infragistics.Win.UltraWinSchedule.Day, ByVal items As List(Of DCAppointment))
            ' Pasting replaces the day's events instead of adding to them.
            day.Appointments.Clear()
            For Each item As DCAppointment In items
                ' Each item is cloned per day, so the same saved list can be pasted into several
                ' days.
                Dim copy As DCAppointment = CType(item.Clone(), DCAppointment)
                copy.Day = day
                DayView.CalendarInfo.Appointments.Add(copy)
            Next
        End Sub

        Protected Overrides Sub PasteSavedItems()
            ' A nonzero count converts to True.
            If Application.SavedItems.Count Then
                ' Only items whose first owner is an EventManager are pasted.
                If TypeOf (Application.SavedItems(0).Owner) Is EventManager Then

                    Dim items As List(Of DCAppointment) = GetSavedItems()
                    Dim visibleDay As VisibleDay = Me.DayView.GetVisibleDayFromPoint(Application.MouseDownLocation)
                    If visibleDay IsNot Nothing Then
                        ' Start and end are the same day, so exactly one day is replaced.
                        PasteAppointments(visibleDay.Day, visibleDay.Day.DayNumber, items)
                    End If

                End If

            End If
        End Sub

        Protected Overloads Overrides Sub OnRemoveAppointment()
            'call ondelete event from parent class
            MyBase.OnRemoveAppointment()

            ShowConstraintMessage()
        End Sub

        Public Overrides Sub ShowConstraintMessage()
            ' The message uses the same limit as the day-of-week checks.
            MessageBox.Show(String.Format("Cannot add a new event: The maximum number of events is limited to {0} for each day of week.", MaxLimitNumberOfColumnItems), Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Gets a value indicating whether the associated panel is visible.
        ''' </summary>
        Public Overrides Property Focused As Boolean
            Set(ByVal value As Boolean)
                'do not allow to set value
            End Set
            Get
                ' Focus follows panel visibility, and the setter ignores any value.
                Return Me.m_Panel.Visible
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the record manager. 
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Property ScheduleManager As ScheduleManager
            Get
                Return Me.m_UIControlManager
            End Get
            Protected Set(ByVal value As ScheduleManager)
                Me.m_UIControlManager = value
            End Set
        End Property
#End Region

#Region "Add Appointment Items"
        Public Sub Clear()
            CalendarInfo.Appointments.Clear()
            ' Both collections are emptied together, so no edit-exempt entry outlives its event.
            AppointmentsWithoutEdit.Clear()
        End Sub

        Public Sub AddItems(ByVal items As List(Of DCAppointment))
            ' Loading replaces everything, including AppointmentsWithoutEdit.
            Clear()
            Dim normalAppointments As New List(Of DCAppointment)()
            Dim overlappingAppointments As New List(Of DCAppointment)()

            'sort appointments due to overlapping status
            For Each eventItem As DCAppointment In items
                ' Events that cross midnight are held back and added one by one below.
                If [Date].IsCrossingOverDays(eventItem.StartDateTime, eventItem.EndDateTime) Then
                    overlappingAppointments.Add(eventItem)
                Else
                    normalAppointments.Add(eventItem)
                End If
            Next

            'add normal appointment
            CalendarInfo.Appointments.AddRange(normalAppointments.ToArray())

            'add overlapping appointment
            For Each eventItem As DCAppointment In overlappingAppointments
                ' An event that runs past midnight is added clipped to the start of the next day,
                ' so the week view draws only its first day's part. For example, Mon 22:00 to Tue
                ' 02:00 is added as Mon 22:00 to Tue 00:00.
                Dim realEndDateTime As Date = eventItem.EndDateTime
                eventItem.EndDateTime = [Date].BegainningOfDay(eventItem.StartDateTime, 1)
                eventItem = CType(CalendarInfo.Appointments.Add(eventItem), DCAppointment)
                ' The real end is written back only after the add, on the appointment that Add
                ' returned. The stored event keeps its full span while the view shows the clipped
                ' part.
                eventItem.EndDateTime = realEndDateTime

            Next
        End Sub

#End Region

#Region "Check Range"

        ''' <summary>
        ''' Get date from present week for a given Weekday
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function GetDate(ByVal value As StaticWeekDayMenu) As DateTime
            Dim firstDayByWeek As Date = GetFirstDayDate()
            ' Adds the weekday's offset from the first day of the shown week.
            Return firstDayByWeek.AddDays([Date].GetDayNumber(firstDayByWeek, value))
        End Function

        Friend Overrides Function IsNumberOfItemsInRange(ByVal value As DayOfWeek) As Boolean
            Dim appointments As New List(Of DCAppointment)
            For Each eventItem As DCAppointment In CalendarInfo.Appointments
                If eventItem.StartDateTime.DayOfWeek.Equals(value) Then
                    appointments.Add(eventItem)
                End If
            Next
            ' Events count for the day of week they start on. The total comes from GetEventNumber,
            ' not from the list length.
            Return SchedulerApplication.GetEventNumber(appointments) < MaxLimitNumberOfColumnItems
        End Function

#End Region

#Region "Menu"
        ''' <summary>
        ''' Initiliaze Popup Menu
        ''' </summary>
        ''' <remarks></remarks>
        <Action(ToolIds.None, Nothing, "InitiliazeMenu")>
        Protected Overridable Sub InitiliazeMenu()
            ' Does nothing while the panel is hidden.
            If Not Focused Then Exit Sub
            ' The mouse-down is replayed first, so the menu text matches the item under the
            ' pointer.
            DayViewMouseDown(Application.MouseDownLocation, Application.CtrlKeyDown)
            Application.SetPopupMenuText(Me)
        End Sub

#End Region

#Region "Private Methods"
        Private Sub m_Panel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Panel.VisibleChanged
            ' Only showing the panel restarts the timer, while hiding it leaves the timer as it
            ' is.
            If Me.m_Panel.Visible Then
                Me.DayView.Select()
                TimerRefreshOn()
            End If
        End Sub

        Private Sub TimerRefreshOn()
            ' Restarting the count means each time the panel is shown waits the full five ticks
            ' again.
            Me.TimerRefreshDelay = 0
            Me.TimerRefresh.Enabled = True
        End Sub

        Private Sub TimerRefresh_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRefresh.Tick
            If Me.TimerRefresh.Enabled Then
                ' Counts ticks modulo 5, so the timer switches itself off and resets the toolbar
                ' on every fifth tick after TimerRefreshOn.
                Me.TimerRefreshDelay = (Me.TimerRefreshDelay + 1) Mod 5
                If Me.TimerRefreshDelay = 0 Then
                    Me.TimerRefresh.Enabled = False
                    Application.ResetMenuToolbarAvailabilities(CurrentView.WeekView)
                End If
            End If
        End Sub

        Protected Overrides Function GetErrorArgs() As Object()
            ' The limit and the unit " per day " fill the error text.
            Return New Object() {MaxLimitNumberOfColumnItems, " per day "}
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The owned timers, editor manager and panel are disposed before the base.
            Tool.RunTime.Dispose(Me.AppointmentEditorManager)
            Tool.RunTime.Dispose(TimerEditorEnterEditMode)
            Tool.RunTime.Dispose(TimerRefresh)
            Tool.RunTime.Dispose(m_Panel)
            MyBase.Dispose(disposing)
        End Sub

        Private Sub TimeViewManager_AddingAppointment(ByVal sender As Object, ByVal e As AddingAppointmentArgs) Handles MyBase.AddingAppointment
            ' All-day events and events ending after the next midnight cannot be added by hand.
            ' For example, 23:00 to 01:00 is cancelled, while an event ending at exactly 00:00 is
            ' accepted.
            If IsAllDayEvent(e.Appointment) Then
                ' Clears the selected time range so the cancelled add leaves no selection behind.
                Me.DayView.CalendarInfo.SelectedDateRanges.Clear()
                e.Cancel = True
            End If
        End Sub

        Private Function IsAllDayEvent(ByVal appointment As DCAppointment) As Boolean
            Dim dayEndDatetime As DateTime = [Date].BegainningOfDay(appointment.StartDateTime.Date, 1)
            If appointment.AllDayEvent OrElse
                appointment.EndDateTime > dayEndDatetime Then
                Return True
            Else
                Return False
            End If

        End Function
#End Region

#Region "Error Handle"
        ''' <summary>
        ''' Reset All Error Status
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ResetErrorStatus()
            ' Local Variable.
            Dim firstDayOfWeek As Date = [Date].BegainningOfDay(GetFirstDayDate, 0)
            Dim endOfDay As Date

            'get day time imput intervals                 
            Dim dayBound = GetDayBound()
            ' Each event's status is rebuilt from scratch, so old flags do not survive. The day
            ' limit flag is OR-ed on afterwards.
            For Each appointment As DCAppointment In DayView.CalendarInfo.Appointments

                'Update Appointment's Error
                appointment.Stat = GetItemError(appointment, dayBound)

            Next

            'check the day number of events for each day of week
            For dayNumber As Integer = 0 To 6
                endOfDay = firstDayOfWeek.AddDays(1)
                ' The range is trimmed by one second at each end, e.g. Mon 00:00:01 to Mon
                ' 23:59:59, so that it stays inside the one day.
                Dim appointments = DayView.CalendarInfo.GetAppointmentsInRange(firstDayOfWeek.AddSeconds(1), endOfDay.AddSeconds(-1))

                'check number of events of the day
                Dim limitNumberOfEvents = SchedulerApplication.GetEventNumber(appointments)
                ' The check is strictly greater than the limit. A day holding exactly the limit is
                ' not flagged, though IsNumberOfItemsInRange then refuses one more.
                If limitNumberOfEvents > MaxLimitNumberOfColumnItems Then

                    For Each dcAppointemntItem As DCAppointment In appointments
                        'add error to appointment
                        dcAppointemntItem.Stat = dcAppointemntItem.Stat Or ItemStats.NotInLimitRange
                    Next

                End If
                'reset firstDayOfWeek
                firstDayOfWeek = endOfDay

            Next


        End Sub
#End Region

        Public Function GetItemError(ByVal value As DCAppointment, ByVal bound As Tool.Generic.MultipleItems(Of Interval, Date)) As ItemStats

            ' Flags are combined bitwise, so one event can carry several errors.
            Dim errorState As ItemStats = ItemStats.NoError

            'StartDate and EndDate verification
            If IsAppointmentOverlapping(value) Then
                errorState = errorState Or ItemStats.Overlapping
            End If

            'Crossovers Verification
            If IsCrossingOverDays(value, bound) Then
                errorState = errorState Or ItemStats.CrossingOverDays
            End If

            'null duration verification
            If value.StartDateTime.Equals(value.EndDateTime) Then
                errorState = errorState Or ItemStats.NullInterval
            End If

            Return errorState
        End Function

        Public Overrides Function GetExternalItemsStatus(ByVal items As Braretix.Shared.Collections.PowerList(Of DCAppointment)) As ItemStats
            ' This view reports no status for external items.
            Return ItemStats.NoError
        End Function

        Protected Overrides Sub AppointmentEdited(ByVal value As String)
            ScheduleManager.OnEventDefaultValueChanged(value)
        End Sub

    End Class

End Namespace
