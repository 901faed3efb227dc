' Binds one UltraDayView to the scheduler application and turns its appointments into validated,
' colour-coded schedule items. The constructor configures the view, creates several short WinForms
' timers and attaches handlers. From then on, calendar, day-view and application events are
' forwarded as a single PropertyChanged stream. In-place editing is refused until the schedule's
' event agent, looked up in Tool.RunTime.EventAgents by IdentifierID and the schedule's
' EventAgentKey, raises EditingAppointment; a timer then sets EditAllowed and starts edit mode.
' Any add, remove, move, resize or edit restarts a status timer, which recolours appointments from
' their ItemStats flags once the view is focused and idle. Copy and paste share the
' application-wide SavedItems list, and subclasses supply the per-day checks, paste, item creation
' and error-message arguments.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Shared.Collections
Imports Infragistics.Win.UltraWinSchedule
Imports System.Globalization
Imports Infragistics.Win
Imports NLog

Namespace UI.Managers


    ''' <summary>
    ''' Subclasses supply the day-of-week capacity check, paste, new-item creation, error reset,
    ''' constraint messages, the edited-subject hook, error-message arguments and Focused, which
    ''' gates both edit requests and the status timer.
    ''' </summary>
    Public MustInherit Class EventManager
        Implements IDisposable
        Implements IControlManager


        ''' <summary>
        ''' Raised from CalendarInfoAfterAppointmentAdded before a new DCAppointment is kept; a
        ''' subscriber that sets Cancel on the args makes the handler remove the appointment again.
        ''' </summary>
        Public Event AddingAppointment(ByVal sender As Object, ByVal e As Braretix.Scheduler.UI.Events.AddingAppointmentArgs)
#Region " Properties "

        ''' <summary>
        ''' Shared by every instance; each constructor increments it and copies the result into
        ''' Index, so the first manager gets 1, the second 2, and so on.
        ''' </summary>
        Protected Shared InstanceNumber As Long = 0

        Private Const MaxNumberOfColumnItems As Integer = 6
        Private Shared m_MaxLimitNumberOfColumnItems As Integer = 6
        ''' <summary>
        ''' Receives the exceptions caught while forcing edit mode and while escaping an edit, which
        ''' are logged and not rethrown.
        ''' </summary>
        Protected Property Logger As Logger = LogManager.GetLogger(Braretix.Scheduler.Utils.LoggerNameProvider.UI)
        Protected m_Application As SchedulerApplication
        Protected m_CalendarInfo As UltraCalendarInfo
        Protected m_CalendarLook As UltraCalendarLook
        Private m_ShortcutsEnabled As Boolean = False
        Private m_AppointmentDialogDisabled As Boolean = True
        Private m_DisplayPromptMsgEnabled As Boolean
        Private m_Components As System.ComponentModel.IContainer
        ''' <summary>
        ''' Created with a 10 ms interval by InitializeTimers and armed by EditorEnterEditModeOn; it
        ''' is protected and WithEvents so a subclass can handle its Tick.
        ''' </summary>
        Protected WithEvents TimerEditorEnterEditMode As Timer
        ''' <summary>
        ''' Created in the constructor with a 60 ms interval and restarted by AppointmentStatTimerOn
        ''' after every appointment change; its tick recolours appointments and reports their
        ''' errors.
        ''' </summary>
        Private WithEvents AppointmentStatTimer As Timer


        ''' <summary>
        ''' Support multiple spaces between 2 numbers
        ''' </summary>
        ''' <remarks></remarks>
        Private WithEvents TimerSeparator As Timer = Nothing
        ''' <summary>
        ''' Fills empty subjects in ValidateValueProperty, EscapeEdit and RemoveNullValueItems,
        ''' converted to display text where a string is needed.
        ''' </summary>
        Private m_DefaultValue As Object
        Private m_TextFromKeyBoard As String = String.Empty
        Private m_Disposed As Boolean
        Private m_SupportEditMenu As Boolean = True
        Private m_ErrorProvider As ErrorProvider
        ''' <summary>
        ''' Key code that IsDecimalSeparator compares against the key plus its modifiers; set from
        ''' the culture's separator or learned from the first KeyDown after the separator is sent.
        ''' </summary>
        Private m_SeparatorKeyCode As Keys
        Private m_SeparatorEnabled As Boolean
        Private m_Separator As String
        Private m_Index As Long
        Private m_LastKeyBoardAction As KeyType
        Private m_Control As Control
        Protected m_DayView As UltraDayView

        ' Make editor editable
        Private m_EditAllowed As Boolean
        ''' <summary>
        ''' 10 ms one-shot timer armed when the event agent reports an edit; its tick sets
        ''' EditAllowed and starts in-place editing.
        ''' </summary>
        Private WithEvents EditingAppointmentTimer As Timer
        Private WithEvents LaunchEditorTimer As Timer
        Private m_MaximumWeeksVisible As Integer
        Private m_MouseDownLocation As Point

        ''' <summary>
        ''' Appointments accepted by CalendarInfoAfterAppointmentAdded; an appointment leaves the
        ''' list when CalendarInfoBeforeAppointmentRemoved sees it removed.
        ''' </summary>
        Private m_AppointmentsWithoutEdit As New List(Of DCAppointment)
        Private WithEvents RemoveAppointmentTimer As Timer
        ''' <summary>
        ''' Holds the single appointment waiting for RemoveAppointmentTimer; a second
        ''' RemoveAppointment call before the tick overwrites it, so only the latest one is removed.
        ''' </summary>
        Private m_RemovingAppointment As DCAppointment
#Region " Manual "
        ''' <summary>
        ''' Backing flag for Manual. The constructor keeps it True while it sets up the view; once
        ''' it is False, CalendarInfoBeforeSelectedDateRangeChange cancels every date-range change.
        ''' </summary>
        Private m_Manual As Boolean = False

#End Region
        Private m_AppointmentEditorManager As AppointmentEditorManager
        ''' <summary>
        ''' Selects this manager's table in Tool.RunTime.EventAgents and is matched against
        ''' OwnerIdentifierId of appointments added by serialization.
        ''' </summary>
        Private m_IdentifierID As Integer
        Private m_DataInPage As DataInPage
#End Region

#Region " Constructors "
        ''' <summary>
        ''' maxWeeks is used as a count of visible days, and it is also used to choose the first
        ''' displayed date. The day view passed here is disposed by Dispose, so the manager owns it
        ''' from now on.
        ''' </summary>
        Public Sub New(ByVal owner As SchedulerApplication, ByVal value As UltraDayView, ByVal maxWeeks As Integer, ByVal appEditor As AppointmentEditor, ByVal id As Integer, ByVal manageDefaultValue As Boolean)
            MyBase.New()
            ' Manual stays True for the whole constructor and is cleared only at the end.
            Manual = True
            Me.Application = owner
            IdentifierID = id
            Me.DayView = value

            Me.CalendarInfo = Me.DayView.CalendarInfo
            Me.DayView.CurrentTimeIndicatorVisible = DefaultableBoolean.False
            Me.CalendarLook = Me.DayView.CalendarLook

            ' The editor manager gets the same owner and IdentifierID. Its PropertyChanged is
            ' later routed into ApplicationPropertyChanged, so its notifications are handled like
            ' the application's own.
            AppointmentEditorManager = New AppointmentEditorManager(owner, appEditor, IdentifierID, manageDefaultValue)
            MaximumWeeksVisible = maxWeeks
            ' Intervals are in milliseconds: 10 for entering edit mode, 500 for launching the
            ' editor, and 60 for deferred removal and status refresh. All four timers are
            ' registered in the main control's components container.
            EditingAppointmentTimer = Tool.RunTime.GetNewTimer(owner.MainControl.ComponentsContainer, 10)
            LaunchEditorTimer = Tool.RunTime.GetNewTimer(owner.MainControl.ComponentsContainer, 500)
            RemoveAppointmentTimer = Tool.RunTime.GetNewTimer(owner.MainControl.ComponentsContainer, 60)
            AppointmentStatTimer = Tool.RunTime.GetNewTimer(owner.MainControl.ComponentsContainer, 60)
            ' Show non working hour color
            DayView.WorkingHourTimeSlotAppearance.BackColor = Tool.Color.NonWorkingTimeSlotBackColor()
            ' Working-hour slots get the same colours as non-working slots, so the view shows no
            ' separate working-hour band.
            DayView.NonWorkingHourTimeSlotAppearance.BackColor = Tool.Color.NonWorkingTimeSlotBackColor()

            ' Show non working hour Border color
            DayView.WorkingHourTimeSlotAppearance.BorderColor = Tool.Color.NonWorkingTimeSlotBorderColor()
            DayView.NonWorkingHourTimeSlotAppearance.BorderColor = Tool.Color.NonWorkingTimeSlotBorderColor()

            ' Index must be assigned before InitializeDayView and AddHandlers, so it is already
            ' set when the first handler runs.
            EventManager.InstanceNumber += 1
            Index = EventManager.InstanceNumber
            ' InitializeDayView runs before AddHandlers, so setting the initial selected date
            ' range triggers none of this manager's handlers.
            InitializeDayView()
            AddHandlers()

            ' All-day events are switched off here as well as removed in
            ' CalendarInfoAfterAppointmentAdded, so an all-day appointment that still gets added
            ' is discarded there.
            Me.DayView.CalendarInfo.AllowAllDayEvents = False

            Manual = False
        End Sub
#End Region

#Region " Handlers And Initialization "
        ''' <summary>
        ''' Every subscription here must have a matching line in RemoveHandlers. An entry left out
        ''' there keeps this manager reachable from the application and calendar after Dispose.
        ''' </summary>
        Private Sub AddHandlers()
            AddHandler m_Application.AddingAppointmentBySeriliazation, New SchedulerApplication.AddingAppointmentBySeriliazationEventHandler(AddressOf ApplicationAddingAppointmentBySeriliazation)
            AddHandler m_Application.EditingRequest, New SchedulerApplication.EditingRequestEventHandler(AddressOf ApplicationEditingRequest)
            AddHandler m_Application.PropertyChanged, New SchedulerApplication.PropertyChangedEventHandler(AddressOf ApplicationPropertyChanged)

            AddHandler m_CalendarInfo.AfterAppointmentAdded, New AppointmentEventHandler(AddressOf CalendarInfoAfterAppointmentAdded)
            AddHandler m_CalendarInfo.AppointmentDataError, New AppointmentDataErrorEventHandler(AddressOf CalendarInfoAppointmentDataError)
            AddHandler m_CalendarInfo.BeforeAppointmentRemoved, New CancelableAppointmentEventHandler(AddressOf CalendarInfoBeforeAppointmentRemoved)
            AddHandler m_DayView.BeforeAppointmentsDeleted, New BeforeAppointmentsDeletedEventHandler(AddressOf DayViewBeforeAppointmentsDeleted)
            AddHandler m_CalendarInfo.BeforeDisplayAppointmentDialog, New DisplayAppointmentDialogEventHandler(AddressOf BeforeDisplayAppointmentDialog)
            AddHandler m_CalendarInfo.OwnerDataError, New OwnerDataErrorEventHandler(AddressOf CalendarInfoOwnerDataError)
            AddHandler m_CalendarInfo.ProjectDataError, New ProjectDataErrorHandler(AddressOf CalendarInfoProjectDataError)
            AddHandler m_CalendarInfo.TaskDataError, New TaskDataErrorHandler(AddressOf CalendarInfoTaskDataError)
            AddHandler m_DayView.BeforeAppointmentEdited, New BeforeAppointmentEditedEventHandler(AddressOf DayViewBeforeAppointmentEdited)
            AddHandler m_CalendarInfo.AfterSelectedAppointmentsChange, New EventHandler(AddressOf CalendarInfoAfterSelectedAppointmentsChange)
            AddHandler m_CalendarInfo.BeforeSelectedDateRangeChange, New BeforeSelectedDateRangeChangeEventHandler(AddressOf CalendarInfoBeforeSelectedDateRangeChange)
            AddHandler m_DayView.AfterTimeSlotSelectionChanged, New AfterTimeSlotSelectionChangedEventHandler(AddressOf DayViewAfterTimeSlotSelectionChanged)
            AddHandler m_CalendarInfo.BeforeSelectedHolidaysChange, New BeforeSelectedHolidaysChangeEventHandler(AddressOf CalendarInfoBeforeSelectedHolidaysChange)

            ' The editor manager's PropertyChanged shares ApplicationPropertyChanged with the
            ' application, so property names such as "AppointmentRange" from either source take
            ' the same path.
            AddHandler Me.AppointmentEditorManager.PropertyChanged, New AppointmentEditorManager.PropertyChangedEventHandler(AddressOf ApplicationPropertyChanged)
            AddHandler DayView.BeforeHolidayToolTipDisplayed, New BeforeHolidayToolTipDisplayedEventHandler(AddressOf DayViewBeforeHolidayToolTipDisplayed)
            AddHandler DayView.BeforeAppointmentToolTipDisplayed, New BeforeAppointmentToolTipDisplayedEventHandler(AddressOf DayViewBeforeAppointmentToolTipDisplayed)
            AddHandler m_DayView.AfterAppointmentEdited, New AfterAppointmentEditedEventHandler(AddressOf DayViewAfterAppointmentEdited)

            AddHandler m_DayView.AfterAppointmentResized, New AfterAppointmentResizedEventHandler(AddressOf DayViewAfterAppointmentResized)
            AddHandler m_DayView.AfterAppointmentsDeleted, New AfterAppointmentsDeletedEventHandler(AddressOf DayViewAfterAppointmentsDeleted)
            AddHandler m_DayView.AfterAppointmentsMoved, New AfterAppointmentsMovedEventHandler(AddressOf DayViewAfterAppointmentsMoved)
            AddHandler m_CalendarInfo.AfterAppointmentRemoved, New EventHandler(AddressOf CalendarInfoAfterAppointmentRemoved)
        End Sub

        ''' <summary>
        ''' Each RemoveHandler builds a new delegate. VB matches it against the subscribed one by
        ''' target and method, so the original subscription is still removed.
        ''' </summary>
        Private Sub RemoveHandlers()
            RemoveHandler m_Application.AddingAppointmentBySeriliazation, New SchedulerApplication.AddingAppointmentBySeriliazationEventHandler(AddressOf ApplicationAddingAppointmentBySeriliazation)
            RemoveHandler m_Application.EditingRequest, New SchedulerApplication.EditingRequestEventHandler(AddressOf ApplicationEditingRequest)
            RemoveHandler m_Application.PropertyChanged, New SchedulerApplication.PropertyChangedEventHandler(AddressOf ApplicationPropertyChanged)

            RemoveHandler m_CalendarInfo.AfterAppointmentAdded, New AppointmentEventHandler(AddressOf CalendarInfoAfterAppointmentAdded)
            RemoveHandler m_CalendarInfo.AppointmentDataError, New AppointmentDataErrorEventHandler(AddressOf CalendarInfoAppointmentDataError)
            RemoveHandler m_CalendarInfo.BeforeAppointmentRemoved, New CancelableAppointmentEventHandler(AddressOf CalendarInfoBeforeAppointmentRemoved)
            RemoveHandler m_DayView.BeforeAppointmentsDeleted, New BeforeAppointmentsDeletedEventHandler(AddressOf DayViewBeforeAppointmentsDeleted)
            RemoveHandler m_CalendarInfo.BeforeDisplayAppointmentDialog, New DisplayAppointmentDialogEventHandler(AddressOf BeforeDisplayAppointmentDialog)
            RemoveHandler m_CalendarInfo.OwnerDataError, New OwnerDataErrorEventHandler(AddressOf CalendarInfoOwnerDataError)
            RemoveHandler m_CalendarInfo.ProjectDataError, New ProjectDataErrorHandler(AddressOf CalendarInfoProjectDataError)
            RemoveHandler m_CalendarInfo.TaskDataError, New TaskDataErrorHandler(AddressOf CalendarInfoTaskDataError)
            RemoveHandler m_DayView.BeforeAppointmentEdited, New BeforeAppointmentEditedEventHandler(AddressOf DayViewBeforeAppointmentEdited)
            RemoveHandler m_CalendarInfo.AfterSelectedAppointmentsChange, New EventHandler(AddressOf CalendarInfoAfterSelectedAppointmentsChange)
            RemoveHandler m_CalendarInfo.BeforeSelectedDateRangeChange, New BeforeSelectedDateRangeChangeEventHandler(AddressOf CalendarInfoBeforeSelectedDateRangeChange)
            RemoveHandler m_DayView.AfterTimeSlotSelectionChanged, New AfterTimeSlotSelectionChangedEventHandler(AddressOf DayViewAfterTimeSlotSelectionChanged)
            RemoveHandler m_CalendarInfo.BeforeSelectedHolidaysChange, New BeforeSelectedHolidaysChangeEventHandler(AddressOf CalendarInfoBeforeSelectedHolidaysChange)
            RemoveHandler Me.AppointmentEditorManager.PropertyChanged, New AppointmentEditorManager.PropertyChangedEventHandler(AddressOf ApplicationPropertyChanged)
            RemoveHandler DayView.BeforeHolidayToolTipDisplayed, New BeforeHolidayToolTipDisplayedEventHandler(AddressOf DayViewBeforeHolidayToolTipDisplayed)
            RemoveHandler DayView.BeforeAppointmentToolTipDisplayed, New BeforeAppointmentToolTipDisplayedEventHandler(AddressOf DayViewBeforeAppointmentToolTipDisplayed)
            RemoveHandler m_DayView.AfterAppointmentEdited, New AfterAppointmentEditedEventHandler(AddressOf DayViewAfterAppointmentEdited)

            RemoveHandler m_DayView.AfterAppointmentResized, New AfterAppointmentResizedEventHandler(AddressOf DayViewAfterAppointmentResized)
            RemoveHandler m_DayView.AfterAppointmentsDeleted, New AfterAppointmentsDeletedEventHandler(AddressOf DayViewAfterAppointmentsDeleted)
            RemoveHandler m_DayView.AfterAppointmentsMoved, New AfterAppointmentsMovedEventHandler(AddressOf DayViewAfterAppointmentsMoved)
            RemoveHandler m_CalendarInfo.AfterAppointmentRemoved, New EventHandler(AddressOf CalendarInfoAfterAppointmentRemoved)

            ' Also detaches the EditingAppointment subscription made by AddEventAgentEventHander,
            ' but only from the agent of the schedule that is current at disposal time.
            If Application.ScheduleManager.Schedule IsNot Nothing AndAlso Not String.IsNullOrEmpty(Application.ScheduleManager.Schedule.EventAgentKey) Then
                RemoveHandler Tool.RunTime.EventAgents(IdentifierID).Item(Application.ScheduleManager.Schedule.EventAgentKey).EditingAppointment, New EventAgent.EditingAppointmentEventHandler(AddressOf AppointmentManagerEditingAppointment)
            End If
        End Sub

        ''' <summary>
        ''' Only the edit-mode timer is created here, against the container passed in, with the same
        ''' 10 ms default used by EditorEnterEditModeOn.
        ''' </summary>
        Private Sub InitializeTimers(ByVal components As System.ComponentModel.IContainer)
            TimerEditorEnterEditMode = Tool.RunTime.GetNewTimer(components, 10)
        End Sub
        ''' <summary>
        ''' Get Decimal Separator Key and manage it
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeDecimalSeparator()
            'Culture info return the right decimal separator but does not allow it to be shifted
            Separator = CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator
            ' For "." or "," the separator key is known in advance. For any other separator, the
            ' key code is learned at run time by typing the separator once and recording which key
            ' produced it.
            Select Case Separator
                Case "."
                    m_SeparatorKeyCode = Keys.OemPeriod
                Case ","
                    m_SeparatorKeyCode = Keys.Oemcomma
                ' The 50 ms timer sends the separator through SendKeys, and the KeyDown handler
                ' attached here captures the key code the system produces for it.
                Case Else
                    AddHandler m_Control.KeyDown, New KeyEventHandler(AddressOf ControlKeyDown)
                    TimerSeparator = Tool.RunTime.GetNewTimer(Components, 50)
                    TimerSeparator.Enabled = True
            End Select
        End Sub
        ''' <summary>
        ''' Can not insert space in Calendar appointmentEditor.Instead, Enter separator 2 times
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub TimerSeparator_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerSeparator.Tick
            ' Disabling the timer first makes the tick one-shot, so the separator is sent only
            ' once.
            If TimerSeparator.Enabled Then
                TimerSeparator.Enabled = False
                ' SendKeys treats some characters as commands, so the separator is wrapped in
                ' braces to be sent literally; for example "," is sent as "{,}".
                SendKeys.Send(String.Format("{0}{1}{2}", "{", CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator, "}"))
            End If
        End Sub
        Private Sub ControlKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If TimerSeparator IsNot Nothing Then
                ' The first KeyDown after the timer is created stores its key code as the
                ' separator. The handler then disposes the timer and unhooks itself, so later keys
                ' leave the stored code unchanged.
                m_SeparatorKeyCode = e.KeyCode
                TimerSeparator = DirectCast(Tool.RunTime.Dispose(TimerSeparator), Timer)
                RemoveHandler m_Control.KeyDown, New KeyEventHandler(AddressOf ControlKeyDown)
            End If
        End Sub
#End Region


        ''' <summary>
        ''' An appointment with a null or empty Subject is given DefaultValue through SetValue, so
        ''' it never keeps an empty value; appointments that already have a subject are left as they
        ''' are.
        ''' </summary>
        Public Overridable Sub ValidateValueProperty(ByVal value As DCAppointment)
            If String.IsNullOrEmpty(value.Subject) Then
                value.SetValue(Me.DefaultValue)
            End If
        End Sub

        Public Sub EditorEnterEditModeOn(ByVal item As DCAppointment)
            EditorEnterEditModeOn(item, 10)
        End Sub
        ''' <param name="value">In Milisecond</param>
        Public Sub EditorEnterEditModeOn(ByVal item As DCAppointment, ByVal value As Long)
            ' The interval is narrowed from Long to Integer before it is assigned, so callers must
            ' pass a value that fits in Integer. The one-argument overload passes 10.
            TimerEditorEnterEditMode.Interval = CInt(value)
            TimerEditorEnterEditMode.Enabled = True
        End Sub

        Private Function IsDecimalSeparator(ByVal keyCode As Keys, ByVal modifiers As Keys) As Boolean
            ' Combining the key with its modifiers means Shift plus the separator key only matches
            ' a stored code that includes Shift. The numeric keypad's Keys.Decimal is accepted
            ' whatever the stored code is.
            Dim finalKeyCode As Keys = keyCode Or modifiers
            If finalKeyCode.Equals(Keys.Decimal) Then 'decimal pad or Separator
                Return True
            Else
                Return (m_SeparatorKeyCode = finalKeyCode)
            End If
        End Function

        ''' <summary>
        ''' Ctrl+V without Alt is classed as a paste. Any other Ctrl or Alt chord is an action. The
        ''' boxed Boolean tells the caller whether the key was classified here.
        ''' </summary>
        Private Function ControlCheck(ByRef params As KeyTypeResults, ByVal e As KeyEventArgs) As Object
            If e.Control AndAlso e.Alt = False Then
                Select Case e.KeyCode
                    Case Keys.V
                        params.Index = KeyType.Paste
                    Case Else
                        params.Index = KeyType.Action
                End Select
                Return True
            ElseIf e.Alt Then
                params.Index = KeyType.Action
                Return True
            Else
                Return False
            End If
        End Function

        Private Function NumberCheck(ByRef results As KeyTypeResults, ByVal e As KeyEventArgs) As Object

            ' Shift with a digit key yields a symbol such as "%". Without Shift, the D0 to D9 key
            ' codes (48 to 57) equal the ASCII digits, so Keys.D5 gives 53, which is "5".
            If e.Shift Then
                results.Index = KeyType.Symbol
            Else
                results.Index = KeyType.Number
                results.Ascii = CByte(e.KeyCode) 'Unicode for chr(KeyDown + 48 or KeyPress)
            End If

            Return (Not e.Shift)
        End Function

        Private Function PadNumberCheck(ByRef results As KeyTypeResults, ByVal e As KeyEventArgs) As Object
            ' With NumLock on, a keypad key maps to its digit: NumPad7 is 103, and 103 - 96 + 48 =
            ' 55, which is "7".
            If My.Computer.Keyboard.NumLock Then
                results.Index = KeyType.Number
                results.Ascii = CByte(CInt(e.KeyCode) - 96 + 48) 'Unicode for chr(KeyDown + 48 or KeyPress)
                Return True
            Else
                ' With NumLock off, the keypad acts as arrows: 4 and 6 move horizontally, 2 and 8
                ' move vertically, and every other keypad key is a generic move. The method then
                ' returns False because no digit was produced.
                Select Case CInt(e.KeyCode) - 96
                    Case 4, 6
                        results.Index = KeyType.MoveHorizontal
                    Case 2, 8
                        results.Index = KeyType.MoveVertical
                    Case Else
                        results.Index = KeyType.Move
                End Select
                Return False
            End If
        End Function

        ''' <summary>
        ''' Setting SuppressKeyPress as well as Handled also stops the KeyPress event, so the
        ''' character never reaches the editor.
        ''' </summary>
        Protected Sub CancelAction(ByVal e As KeyEventArgs)
            e.Handled = True
            e.SuppressKeyPress = True
        End Sub

        Private Sub MenuItem(ByVal sender As Object, ByVal e As EventArgs)
            ' Menu text is normalised by dropping mnemonic ampersands and spaces and lower-casing,
            ' so "&Copy Item" becomes "copyitem".
            MenuClick(DirectCast(sender, System.Windows.Forms.MenuItem).Text.Replace("&", "").Replace(" ", "").ToLower())
        End Sub

        Private Sub MenuClick(ByVal name As String)
        End Sub

        ''' <summary>
        ''' The Disposed flag makes repeated calls harmless. Handlers are removed before the timers
        ''' and the day view are disposed, so no handler runs against a disposed object.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Disposed = False Then
                If disposing Then
                    RemoveHandlers()
                    Tool.RunTime.Dispose(AppointmentEditorManager)
                    Tool.RunTime.Dispose(DayView)
                    Tool.RunTime.Dispose(EditingAppointmentTimer)
                    Tool.RunTime.Dispose(LaunchEditorTimer)
                    Tool.RunTime.Dispose(RemoveAppointmentTimer)
                    Tool.RunTime.Dispose(AppointmentStatTimer)
                    Tool.RunTime.Dispose(TimerEditorEnterEditMode)
                    Tool.RunTime.Dispose(TimerSeparator)
                End If
            End If
            Disposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public ReadOnly Property EventAgent() As EventAgent
            Get
                ' The platform key check runs on every read, before the lookup; with no platform (the
                ' device closed) there is none.
                Application.PlatForm?.CheckScheduleEditorKey(Application.ScheduleManager.Schedule)
                ' Returns Nothing whenever there is no current schedule or its key is not
                ' registered for this IdentifierID, so the result can change whenever the schedule
                ' changes.
                If Application.ScheduleManager.Schedule IsNot Nothing AndAlso Tool.RunTime.IsValidTypeKey(IdentifierID, Application.ScheduleManager.Schedule.EventAgentKey) Then
                    Return Tool.RunTime.EventAgents(IdentifierID).Item(Application.ScheduleManager.Schedule.EventAgentKey)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' This handler and the project, task and appointment data-error handlers all ask the
        ''' calendar to show its own message box, without logging or correcting anything.
        ''' </summary>
        Private Sub CalendarInfoOwnerDataError(ByVal sender As Object, ByVal e As OwnerDataErrorEventArgs)
            e.ShowMessageBox = True
        End Sub
        ' The calendar's own appointment dialog is never shown: events are edited in place.
        Private Sub BeforeDisplayAppointmentDialog(ByVal sender As Object, ByVal e As DisplayAppointmentDialogEventArgs)
            e.Cancel = True
        End Sub
        Private Sub CalendarInfoProjectDataError(ByVal sender As Object, ByVal e As ProjectDataErrorEventArgs)
            e.ShowMessageBox = True
        End Sub
        Private Sub CalendarInfoTaskDataError(ByVal sender As Object, ByVal e As TaskDataErrorEventArgs)
            e.ShowMessageBox = True
        End Sub

#Region " Appointments "
        Private Sub EditingAppointmant(ByVal item As DCAppointment)
            EditingAppointmentTimer.Enabled = True
        End Sub
        ''' <summary>
        ''' In-place editing is refused unless EditAllowed is set. When it is allowed, listeners get
        ''' a "BeforeAppointmentEdited" notification carrying True, which is paired with the False
        ''' sent from DayViewAfterAppointmentEdited.
        ''' </summary>
        Private Sub DayViewBeforeAppointmentEdited(ByVal sender As Object, ByVal e As CancelableAppointmentEventArgs)
            e.Cancel = Not EditAllowed
            If EditAllowed Then
                RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, True, True, "BeforeAppointmentEdited"))
                'Not Editable anymore thank to Handler of Activation of Edit Mode (ActivationHooker)
            Else
                'Enter Edit Mode is ON by default
            End If
        End Sub

        ''' <summary>
        ''' The chain runs as follows: the agent raises EditingAppointment, EditingAppointmant
        ''' enables this 10 ms timer, and the tick sets EditAllowed and asks the view to begin
        ''' editing. The check on the editor skips all of this if editing is already under way.
        ''' </summary>
        Private Sub TimerEditingAppointment_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles EditingAppointmentTimer.Tick
            If EditingAppointmentTimer.Enabled Then
                EditingAppointmentTimer.Enabled = False
                If Me.EventAgent.Editor.IsInEditMode = False Then
                    'Editable now thank to Handler of Activation of Edit Mode (ActivationHooker)
                    EditAllowed = True
                    Try
                        DayView.PerformKeyAction(UltraDayViewAction.BeginEditMode, False, False)
                    Catch ex As Exception
                        Logger.Error("EditorEnterEditMode", ex)
                    End Try
                End If
            End If
        End Sub
#End Region


        ''' <summary>
        ''' After construction, the user cannot move the displayed date range, because every change
        ''' is cancelled once Manual is False.
        ''' </summary>
        Private Sub CalendarInfoBeforeSelectedDateRangeChange(ByVal sender As Object, ByVal e As BeforeSelectedDateRangeChangeEventArgs)
            If Manual = False Then
                e.Cancel = True
            End If
        End Sub

        ''' <summary>
        ''' One-shot tick: it opens the agent's editor by passing a synthetic Enter key to
        ''' LaunchEditor.
        ''' </summary>
        Private Sub TimerLaunchEditor_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles LaunchEditorTimer.Tick
            If LaunchEditorTimer.Enabled Then
                LaunchEditorTimer.Enabled = False
                Me.EventAgent.LaunchEditor(sender, New KeyEventArgs(Keys.Enter))
            End If
        End Sub

        ''' <summary>
        ''' Only DCAppointment instances are kept; any other appointment type is removed at once. A
        ''' DCAppointment is dropped when AddingAppointment is cancelled or when it is all-day;
        ''' otherwise it is tracked and announced as "Added".
        ''' </summary>
        Private Sub CalendarInfoAfterAppointmentAdded(ByVal sender As Object, ByVal e As AppointmentEventArgs)
            If TypeOf (e.Appointment) Is DCAppointment Then
                Dim addingAppointmentArgs As Braretix.Scheduler.UI.Events.AddingAppointmentArgs = New Braretix.Scheduler.UI.Events.AddingAppointmentArgs(CType(e.Appointment, DCAppointment))
                RaiseEvent AddingAppointment(Me, addingAppointmentArgs)
                If addingAppointmentArgs.Cancel OrElse e.Appointment.AllDayEvent Then
                    DayView.CalendarInfo.Appointments.Remove(e.Appointment)
                Else
                    AppointmentsWithoutEdit.Add(CType(e.Appointment, DCAppointment))
                    RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, e.Appointment, Nothing, "Added"))
                End If
            Else
                DayView.CalendarInfo.Appointments.Remove(e.Appointment)
            End If
            ' Runs whether or not the appointment was kept, so removals made here also lead to a
            ' status refresh.
            AppointmentStatTimerOn()
        End Sub
#Region " Remove Appointment "
        Private Sub CalendarInfoAppointmentDataError(ByVal sender As Object, ByVal e As AppointmentDataErrorEventArgs)
            e.ShowMessageBox = True
        End Sub

        ''' <summary>
        ''' Removal is never cancelled here; the handler only stops tracking the appointment and
        ''' announces "Removed" before it leaves the collection.
        ''' </summary>
        Private Sub CalendarInfoBeforeAppointmentRemoved(ByVal sender As Object, ByVal e As CancelableAppointmentEventArgs)
            If TypeOf (e.Appointment) Is DCAppointment Then
                If AppointmentsWithoutEdit.Contains(CType(e.Appointment, DCAppointment)) _
                   Then AppointmentsWithoutEdit.Remove(CType(e.Appointment, DCAppointment))
                RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, e.Appointment, Nothing, "Removed"))
            End If
        End Sub

#End Region
        ''' <summary>
        ''' Deleting appointments from the view never asks for confirmation.
        ''' </summary>
        Private Sub DayViewBeforeAppointmentsDeleted(ByVal sender As Object, ByVal e As BeforeAppointmentsDeletedEventArgs)
            e.DisplayPromptMsg = False
        End Sub
        ''' <summary>
        ''' Each appointment is cast to DCAppointment. This relies on
        ''' CalendarInfoAfterAppointmentAdded having removed every appointment of another type.
        ''' </summary>
        Public Function GetAppointments() As List(Of DCAppointment)
            Dim value As New List(Of DCAppointment)
            Dim appointmentEnumerator As AppointmentEnumerator = Me.CalendarInfo.Appointments.GetEnumerator
            While appointmentEnumerator.MoveNext
                Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                value.Add(item)
            End While
            Return value
        End Function
        ''' <summary>
        ''' With anything other than exactly one selected appointment, only the status refresh is
        ''' scheduled.
        ''' </summary>
        Public Sub EscapeEdit()
            If DayView.CalendarInfo.SelectedAppointments.Count <> 1 Then
                AppointmentStatTimerOn()
            Else
                Braretix.Win.Controls.LayoutLogic.SuspendLayout(DayView.Parent)
                Try
                    ' An empty subject is replaced by DefaultValue's display text. The same
                    ' appointment is then deselected and reselected, with Application.DoEvents
                    ' between the two so the cleared selection is processed before the re-add.
                    Dim Appointment As DCAppointment = DirectCast(DayView.CalendarInfo.SelectedAppointments.Item(0), DCAppointment)
                    If String.IsNullOrEmpty(Appointment.Subject) Then
                        Appointment.Subject = Tool.Convert.ToDisplayString(Me.DefaultValue)
                    End If
                    DayView.CalendarInfo.SelectedAppointments.Clear()
                    Application.DoEvents()
                    DayView.CalendarInfo.SelectedAppointments.Add(CType(Appointment, Infragistics.Win.UltraWinSchedule.Appointment))
                    AppointmentStatTimerOn()
                Catch ex As Exception
                    Logger.Error("EscapeEdit", ex)
                Finally
                    ' Layout is resumed in Finally, so it is restored even when an exception is
                    ' caught and logged.
                    Braretix.Win.Controls.LayoutLogic.ResumeLayout(DayView.Parent)
                End Try
            End If
        End Sub

#Region "Dynamic Event Agent Creation"

        ''' <summary>
        ''' Ensures an event agent exists for the schedule's value type and returns its key, which
        ''' is the type's short Name.
        ''' </summary>
        Public Function LoadEventAgent(ByVal value As Schedule) As String
            Return LoadDayViewManagerDynamic(value.Type)
        End Function

        Private Function LoadDayViewManagerDynamic(ByVal typeValue As Type) As String
            Return GetDayViewEditorManager(typeValue)
        End Function
        Private Function GetDayViewEditorManager(ByVal typeValue As Type) As String
            ' Agents are cached per IdentifierID under the type's Name, so later requests for the
            ' same type return the existing key without building another agent.
            Dim key As String = typeValue.Name
            If Not Tool.RunTime.EventAgents(IdentifierID).ContainsKey(key) Then
                If typeValue.IsEnum Then
                    Tool.RunTime.EventAgents(IdentifierID).Add(key, New EventAgentEnum(Me, key, DayView, typeValue, Tool.Enum.GetEnumDefaultItem(typeValue)))
                Else
                    ' Enum types get an enum agent seeded with the enum's default member. Every
                    ' other type is converted to an EditorType and given a generic agent.
                    Tool.RunTime.EventAgents(IdentifierID).Add(key, CType(LoadDayViewGenericManager(Tool.Convert.SystemTypeToEditType(typeValue), key), EventAgent))
                End If
            End If
            Return key
        End Function

        Private Function LoadDayViewGenericManager(ByVal value As EditorType, ByVal key As String) As EventAgentBase
            Dim typeValue As EditorTypeAttribute = Tool.Attribute.GetEnumMemberAttribute(Of EditorTypeAttribute)(value)
            ' The attribute on the EditorType member supplies the generic type argument. Zero
            ' converted to that type becomes the agent's initial value; for Double it is 0.0.
            Return DirectCast(Tool.Generic.LoadGenericManager(typeValue.EditorTypeValue, "EventAgentNumeric", Me, key, DayView, System.Convert.ChangeType(0, typeValue.EditorTypeValue), value), EventAgentBase)
        End Function

#Region " Activity "
#End Region
#End Region

        Private Sub ChangingEnumType(ByVal value As Infragistics.Win.UltraWinToolbars.StateButtonTool)
            Application.ScheduleManager.Schedule.Type = Tool.Enum.Item(value.Key)
            ' Changing the schedule type here opens the editor straight away only while the
            ' DayView menu flag reads 0.
            If CInt(Application.GetMenuFlag(ToolIds.DayViewMenu.ToString())) = 0 Then
                Me.EventAgent.LaunchEditor(Me, New KeyEventArgs(Keys.Enter))
            End If
        End Sub
        Private Sub OnViewChanged()
            LoadAppointmentManager()
        End Sub
#Region " Event Agent Activation "
        ''' <summary>
        ''' Disables the current agent if it is enabled; AddEventAgentEventHander is what enables it
        ''' again.
        ''' </summary>
        Private Sub LoadAppointmentManager()
            If Me.EventAgent IsNot Nothing AndAlso Me.EventAgent.Enabled Then _
                Me.EventAgent.Enabled = False
        End Sub
#End Region

        Private Sub AppointmentManagerEditingAppointment(ByVal sender As Object, ByVal e As Braretix.Scheduler.UI.Events.AddingAppointmentArgs)
            EditingAppointmant(e.Appointment)
        End Sub

        Private Sub ApplicationAddingAppointmentBySeriliazation(ByVal sender As Object, ByVal e As Braretix.Scheduler.UI.Events.AddingAppointmentArgs)
            If IdentifierID.Equals(e.Appointment.OwnerIdentifierId) Then
                ' Only appointments owned by this manager are checked. One that breaks the
                ' subclass's per-day limit gets the error colour in BackColor2 and records this
                ' manager as its owner.
                If Not IsNumberOfItemsInRange(e.Appointment.StartDateTime.DayOfWeek) Then
                    e.Appointment.Appearance.BackColor2 = Application.AppointmentErrorColor
                    e.Owner = Me
                End If
            End If
        End Sub

        Private Sub ApplicationPropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)
            Select Case e.PropertyName
                Case "EditorType"
                ' When the agent key changes, the appointment editor is cleared and the
                ' EditingAppointment subscription moves from the old agent to the new one.
                ' Existing appointment values are then converted to the new type. "EditorType" is
                ' matched on purpose so it is ignored.
                Case "EventAgentKey"
                    DayView.AppointmentEditor = Nothing
                    RemoveEventAgentEventHander(CStr(e.OldPropertyValue))
                    AddEventAgentEventHander(CStr(e.NewPropertyValue))
                    UpdateAppointmentValues()
                    Dim appointmentEditor As EmbeddableEditorBase = DayView.AppointmentEditor
                Case "DefaultValueChanged"
                    ResetDefaultValueInDayView(e.NewPropertyValue)
                ' Range changes are re-raised to listeners and restart the status timer;
                ' "EventValueChanged" is only re-raised.
                Case "AppointmentRange"
                    RaiseEvent PropertyChanged(Me, e)
                    AppointmentStatTimerOn()
                Case "EventValueChanged"
                    RaiseEvent PropertyChanged(Me, e)
            End Select
        End Sub

        Private Sub ResetDefaultValueInDayView(ByVal value As Object)
            Dim displayText As String = ""
            If Application.ScheduleManager IsNot Nothing AndAlso Application.ScheduleManager.Schedule IsNot Nothing Then
                ' A null value leaves the text empty, an enum uses its display name, and any other
                ' value uses ToString. Every holiday on the view is renamed to this text, which
                ' its tooltip then shows.
                If Not Tool.Text.IsValueNull(value) Then
                    If value.GetType().IsEnum Then
                        displayText = Tool.Enum.GetEnumDisplayName(DirectCast(value, System.Enum))
                    Else
                        displayText = value.ToString()
                    End If
                End If
                Dim holidayEnumerator As HolidayEnumerator = DayView.CalendarInfo.Holidays.GetEnumerator
                While holidayEnumerator.MoveNext
                    holidayEnumerator.Current.Name = displayText
                End While
            End If
        End Sub

        Protected Sub AddEventAgentEventHander(ByVal key As String)
            If Tool.RunTime.IsValidTypeKey(IdentifierID, key) Then
                AddHandler Tool.RunTime.EventAgents(IdentifierID).Item(key).EditingAppointment, New EventAgent.EditingAppointmentEventHandler(AddressOf AppointmentManagerEditingAppointment)
                ' Enables the agent resolved from the current schedule, which is not necessarily
                ' the agent just subscribed for key.
                Me.EventAgent.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' Must receive the same key that was passed to AddEventAgentEventHander, or the old agent
        ''' keeps calling this manager.
        ''' </summary>
        Protected Sub RemoveEventAgentEventHander(ByVal key As String)
            If Tool.RunTime.IsValidTypeKey(IdentifierID, key) Then
                RemoveHandler Tool.RunTime.EventAgents(IdentifierID).Item(key).EditingAppointment, New EventAgent.EditingAppointmentEventHandler(AddressOf AppointmentManagerEditingAppointment)
            End If
        End Sub

        Protected Sub InitializeDayView()
            ' The same number sets how many days are visible and which first date GetFirstDayDate
            ' returns, so the two settings must agree.
            DayView.MaximumVisibleDays = MaximumWeeksVisible
            ' "dddd" shows the full weekday name with no date in the header.
            DayView.DayTextFormat = "dddd"
            DayView.CalendarLook.DayHeaderAppearance.TextHAlign = HAlign.Center
            DayView.AutoAppointmentCreate = False
            DayView.AutoAppointmentDialog = False
            DayView.ShowClickToAddIndicator = DefaultableBoolean.False
            ' Ten-minute slots set the granularity of selections and of the moves and resizes the
            ' user makes in the view.
            DayView.TimeSlotInterval = TimeSlotInterval.TenMinutes
            DayView.CalendarInfo.SelectedDateRanges.Clear()
            DayView.CalendarInfo.SelectedDateRanges.Add(GetFirstDayDate(), GetLastDayDate())
        End Sub

        ''' <summary>
        ''' With 5 days, the range starts eight days after the first day of StartingDate's week. If
        ''' weeks start on Sunday, that is the following Monday, so Monday to Friday is shown. With
        ''' 7 days, it starts exactly one week later. Any other count uses SpecialDayDate.
        ''' </summary>
        Public Function GetFirstDayDate() As Date
            Select Case MaximumWeeksVisible
                Case 5
                    Return DayView.CalendarInfo.GetDateForFirstDayOfWeek(SchedulerApplication.StartingDate).AddDays(8)
                Case 7
                    Return DayView.CalendarInfo.GetDateForFirstDayOfWeek(SchedulerApplication.StartingDate).AddDays(7)
                Case Else
                    Return SchedulerApplication.SpecialDayDate
            End Select
        End Function

        ''' <summary>
        ''' Inclusive end date: with 5 days, the last day is four days after the first.
        ''' </summary>
        Public Function GetLastDayDate() As Date
            Return GetFirstDayDate().AddDays(MaximumWeeksVisible - 1)
        End Function

        Private Sub RemoveAppointmentTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveAppointmentTimer.Tick
            If RemoveAppointmentTimer.Enabled Then
                RemoveAppointmentTimer.Enabled = False
                OnRemoveAppointment()
            End If
        End Sub

        ''' <summary>
        ''' Runs 60 ms after RemoveAppointment, so the removal happens outside the event that asked
        ''' for it. Clearing the field afterwards means a later tick has nothing left to remove.
        ''' </summary>
        Protected Overridable Sub OnRemoveAppointment()
            CalendarInfo.Appointments.Remove(RemovingAppointment)
            RemovingAppointment = Nothing
        End Sub

        Public Sub RemoveAppointment(ByVal e As DCAppointment)
            RemovingAppointment = e
            RemoveAppointmentTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' The editor manager follows the selection only when exactly one appointment is selected;
        ''' with zero or several it is cleared. Listeners receive the new selection count.
        ''' </summary>
        Private Sub CalendarInfoAfterSelectedAppointmentsChange(ByVal sender As Object, ByVal e As EventArgs)
            If CalendarInfo.SelectedAppointments.Count = 1 Then
                AppointmentEditorManager.Appointment = CType(CalendarInfo.SelectedAppointments.Item(0), DCAppointment)
            Else
                AppointmentEditorManager.Appointment = Nothing
            End If
            RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, CalendarInfo.SelectedAppointments.Count, 0, "SelectedAppointments"))
        End Sub

        Private Sub DayViewAfterTimeSlotSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, "", "", "TimeSlotSelection"))
        End Sub

        ''' <summary>
        ''' Holiday names hold the default value's display text, so this tooltip shows the value
        ''' used for empty subjects.
        ''' </summary>
        Private Sub DayViewBeforeHolidayToolTipDisplayed(ByVal sender As Object, ByVal e As BeforeHolidayToolTipDisplayedEventArgs)
            e.ToolTipText = "Default Value : " & e.Holiday.Name
        End Sub

        Protected Sub ApplicationEditingRequest(ByVal sender As Object, ByVal e As Model.Events.EditingRequestArgs)
            ' A request is handled only when it targets this manager's own view and the subclass
            ' reports focus, so a single request reaches one manager. The command text is parsed
            ' into an EditMenu value.
            If e.Owner Is DayView AndAlso Focused Then
                Select Case Tool.Enum.GetEnumValueByString(Of EditMenu)(e.Command.Item.ToString)
                    Case EditMenu.Copy
                        CopySelectedItems(False)
                    Case EditMenu.Delete
                        RemoveSelectedItems()
                    Case EditMenu.Paste
                        PasteSavedItems()
                    Case EditMenu.NewItem
                        CreateNewItem(Nothing)
                End Select
            End If
        End Sub
#Region " Maintenance "
        Private Sub RemoveSelectedItems()
            ' Removing from the end keeps the indices still to be visited valid. With five
            ' appointments where those at indices 1 and 3 are selected, index 3 is removed before
            ' index 1, and neither removal shifts an item not yet checked.
            For index As Integer = CalendarInfo.Appointments.Count - 1 To 0 Step -1
                Dim appointment As DCAppointment = CType(Me.CalendarInfo.Appointments.Item(index), DCAppointment)
                If appointment.IsSelected Then
                    CalendarInfo.Appointments.Remove(appointment)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs only when the schedule has a non-empty agent key and a non-empty type code and an
        ''' agent is available; each appointment is then converted to the agent's value type.
        ''' </summary>
        Private Sub UpdateAppointmentValues()
            If IsDataConvertible(Application.ScheduleManager.Schedule) Then
                If EventAgent IsNot Nothing Then
                    Dim value As New Double
                    Dim domainValue As Object
                    Dim DataType As System.Type = EventAgent.GetValueType
                    Dim validValueRegion As Tool.Generic.MultipleItems(Of Interval, Double) = Tool.Convert.GetValidValueRegion(DataType)
                    Dim stype As ScheduleType = Tool.Convert.GetScheduleTypeByType(DataType)
                    Dim appointmentEnumerator As AppointmentEnumerator = CalendarInfo.Appointments.GetEnumerator
                    While appointmentEnumerator.MoveNext
                        Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                        ' The numeric value is clamped to the type's valid region: with a region
                        ' of 0 to 100, 150 becomes 100 and -5 becomes 0. The clamped value is then
                        ' converted to the domain type, and the appointment is re-tagged with the
                        ' current agent key.
                        value = item.GetNumericValue
                        'Check projection in range
                        value = Math.Max(validValueRegion(Interval.Start), Math.Min(value, validValueRegion(Interval.End)))

                        domainValue = Tool.Convert.ToValue(stype, value, DataType)
                        item.Key = Application.ScheduleManager.Schedule.EventAgentKey
                        item.SetValue(domainValue)
                    End While
                End If
            End If
        End Sub

        ''' <summary>
        ''' Used as the gate for reconverting values: it needs a schedule, a non-empty agent key and
        ''' a TypeCode other than Empty.
        ''' </summary>
        Private Function IsDataConvertible(ByVal value As Schedule) As Boolean
            Return value IsNot Nothing AndAlso _
                                           Not String.IsNullOrEmpty(value.EventAgentKey) AndAlso _
                                           value.TypeCode <> TypeCode.Empty
        End Function
#End Region
#Region " Copy Paste "
        Protected Overridable Sub CopySelectedItems(ByVal isCut As Boolean)
            ' The saved-item list belongs to the application and is cleared first, so copying here
            ' discards anything copied from any other manager.
            Application.SavedItems.Clear()
            Dim elements As AppointmentEnumerator = Me.CalendarInfo.SelectedAppointments.GetEnumerator
            While elements.MoveNext
                Dim item As DCAppointment = CType(elements.Current, DCAppointment)
                ' Each entry stores a clone for pasting, the original for ownership and count
                ' checks, the schedule index and the cut flag.
                Application.SavedItems.Add(New Items.Opeartions.GenericSavedItem(Of EventManager, DCAppointment)(Me, CType(item.Clone, DCAppointment), item, ControlType.ScheduleType, Application.ScheduleManager.Schedule.Index, isCut))
            End While
        End Sub

#End Region

#Region " Properties Manager "

#Region " Properties "
        ''' <summary>
        ''' The property is announced only when Tool.RunTime.OnPropertyChanging accepts it, and the
        ''' return value tells the caller whether that happened.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
            If Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
                RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, reference, name))
                Return True
            End If
            Return False
        End Function
#End Region

#End Region


        ''' <summary>
        ''' Asked by ApplicationAddingAppointmentBySeriliazation for the start day of each
        ''' serialized appointment; False marks the appointment with the error colour.
        ''' </summary>
        Friend MustOverride Function IsNumberOfItemsInRange(ByVal value As DayOfWeek) As Boolean
#Region "Paste"
        Protected MustOverride Sub PasteSavedItems()
#End Region

        Protected MustOverride Sub CreateNewItem(ByVal value As ToolAttribute)

        Public MustOverride Sub ShowConstraintMessage()

        Public MustOverride Sub ResetErrorStatus()

        Public MustOverride Function GetExternalItemsStatus(ByVal items As PowerList(Of DCAppointment)) As ItemStats

        Protected MustOverride Sub AppointmentEdited(ByVal value As String)

        Public Function GetSavedItemsCount() As Integer
            Dim count As Integer
            ' Returns 0 unless this manager owns the first saved item, which is how the
            ' clipboard's owner is judged. Otherwise it counts the saved originals that are still
            ' in this view, so saved items whose originals were deleted do not count.
            If Application.SavedItems.Count = 0 OrElse Not Application.SavedItems(0).Owner Is Me Then
                count = 0
            Else
                count = 0
                For Each value As Items.Opeartions.GenericSavedItem(Of EventManager, DCAppointment) In Application.SavedItems
                    If Me.CalendarInfo.Appointments.Contains(value.OriginalItem) Then
                        count += 1
                    End If
                Next
            End If
            Return count
        End Function

        ''' <summary>
        ''' Any exception during the hit test counts as an invalid position rather than propagating.
        ''' </summary>
        Public Function IsPastePositionValid() As Boolean
            Try
                Dim visibleDay As VisibleDay = DayView.GetVisibleDayFromPoint(Application.MouseDownLocation)
                If visibleDay Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copying is possible when the clicked day has appointments or when any appointment is
        ''' already selected.
        ''' </summary>
        Public Function IsCopyPositionValid() As Boolean
            Dim value As VisibleDay = DayView.GetVisibleDayFromPoint(Application.MouseDownLocation)
            If value IsNot Nothing AndAlso value.Day.Appointments.Count > 0 Then
                Return True
            End If
            Return DayView.CalendarInfo.SelectedAppointments.Count > 0
        End Function

        ''' <summary>
        ''' Both ends of the selected slot range must lie between the start of the first selected
        ''' day and midnight after the last. The range must also be longer than a minute: 10:00 to
        ''' 10:01 fails, while 10:00 to 10:10 passes.
        ''' </summary>
        Public Function IsSelectedTimeRangeValid() As Boolean
            If DayView.SelectedTimeSlotRange Is Nothing Then
                Return False
            Else
                If DayView.SelectedTimeSlotRange.StartDateTime >= DayView.CalendarInfo.SelectedDateRanges(0).FirstDay.Date AndAlso DayView.SelectedTimeSlotRange.StartDateTime <= DayView.CalendarInfo.SelectedDateRanges(0).LastDay.Date.AddDays(1) Then
                    If DayView.SelectedTimeSlotRange.EndDateTime >= DayView.CalendarInfo.SelectedDateRanges(0).FirstDay.Date AndAlso DayView.SelectedTimeSlotRange.EndDateTime <= DayView.CalendarInfo.SelectedDateRanges(0).LastDay.Date.AddDays(1) Then
                        Return DayView.SelectedTimeSlotRange.StartDateTime.AddMinutes(1) < DayView.SelectedTimeSlotRange.EndDateTime
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gates both edit requests and the status refresh; while it is False, AppointmentStatTimer
        ''' keeps ticking without doing anything.
        ''' </summary>
        Public MustOverride Property Focused() As Boolean Implements IControlManager.Focused


        Public Function IsControlOwner(ByVal ctrl As Control) As Boolean Implements IControlManager.IsControlOwner
            Return ctrl Is DayView
        End Function

        Public Function SelectedItemsCount() As Integer Implements IControlManager.SelectedItemsCount
            Return Me.CalendarInfo.SelectedAppointments.Count
        End Function

#Region "Copy Paste"




        Protected Function GetSavedItems() As List(Of DCAppointment)
            Dim list As New List(Of DCAppointment)
            ' Items copied from any EventManager are accepted, not only this one. A fresh clone is
            ' made on every call, so pasting twice yields separate appointments.
            If (Application.SavedItems.Count > 0 AndAlso (TypeOf (Application.SavedItems(0).Owner) Is EventManager)) Then
                For Each item As Items.Opeartions.GenericSavedItem(Of EventManager, DCAppointment) In Application.SavedItems
                    list.Add(CType(item.ClonedItem.Clone(), DCAppointment))
                Next
            End If
            Return list
        End Function


#End Region

#Region " Holidays Processing "
        ''' <summary>
        ''' Selecting a holiday is turned into selecting its day: the date range and the visible day
        ''' are selected directly, and the holiday selection itself is cancelled.
        ''' </summary>
        Private Sub CalendarInfoBeforeSelectedHolidaysChange(ByVal sender As Object, ByVal e As BeforeSelectedHolidaysEventArgs)
            DayView.CalendarInfo.SelectedDateRanges.Clear()
            DayView.CalendarInfo.SelectedDateRanges.Add(e.NewSelectedHolidays.Item(0).Day.Date)
            Dim visibleDay As Infragistics.Win.UltraWinSchedule.VisibleDay = DayView.VisibleDays(e.NewSelectedHolidays.Item(0).Day.Date)
            DirectCast(DayView, ISelectionManager).SelectItem(visibleDay, False)
            e.Cancel = True
        End Sub
#End Region

#Region " Error Management "


        ''' <summary>
        ''' True as soon as any appointment shares time with another. The loop stops at the first
        ''' overlap.
        ''' </summary>
        Public Function IsAppointmentsOverlapping() As Boolean 'work under SynchornizeDayViewConstraint Free
            Dim appointmentEnumerator As AppointmentEnumerator = Me.DayView.CalendarInfo.Appointments.GetEnumerator
            While appointmentEnumerator.MoveNext
                Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                If IsAppointmentOverlapping(item) Then
                    Return True
                End If
            End While
            Return False
        End Function
        Public Function IsAppointmentOverlapping(ByVal value As DCAppointment) As Boolean 'work under SynchornizeDayViewConstraint Free
            ' The range is shrunk by one second at each end so that appointments which only touch,
            ' such as 9:00 to 10:00 and 10:00 to 11:00, do not count. More than one result is
            ' needed because the appointment falls inside its own range.
            Return DayView.CalendarInfo.GetAppointmentsInRange(value.StartDateTime.AddSeconds(1), value.EndDateTime.AddSeconds(-1)).Count > 1
        End Function

        ''' <summary>
        ''' Returns the first two appointments found in the first overlapping range, in collection
        ''' order; Nothing means no overlap.
        ''' </summary>
        Public Function GetAppointmentsOverlapping() As Tool.Generic.Couple(Of DCAppointment, DCAppointment)
            Dim appointmentEnumerator As AppointmentEnumerator = Me.DayView.CalendarInfo.Appointments.GetEnumerator

            While appointmentEnumerator.MoveNext
                Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                Dim appointments As AppointmentsSubsetCollection = DayView.CalendarInfo.GetAppointmentsInRange(item.StartDateTime.AddSeconds(1), item.EndDateTime.AddSeconds(-1))
                If appointments IsNot Nothing AndAlso appointments.Count > 1 Then
                    Return New Tool.Generic.Couple(Of DCAppointment, DCAppointment)(CType(appointments.Item(0), DCAppointment), CType(appointments.Item(1), DCAppointment))
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' True when any appointment's start and end fall on different days, as judged by
        ''' Tool.Date.IsCrossingOverDays.
        ''' </summary>
        Public Overridable Function ExistAppointmentOfCrossingOverDays() As Boolean
            Dim appointmentEnumerator As AppointmentEnumerator = Me.DayView.CalendarInfo.Appointments.GetEnumerator
            While appointmentEnumerator.MoveNext
                Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                If Tool.Date.IsCrossingOverDays(item.StartDateTime, item.EndDateTime) Then
                    Return True
                End If
            End While
            Return False
        End Function

        Public Function IsCrossingOverDays(ByVal value As DCAppointment, ByVal bound As Tool.Generic.MultipleItems(Of Interval, Date)) As Boolean
            ' The appointment is first clipped to the bound, so only the part inside the displayed
            ' range is tested for crossing a day boundary.
            Dim start As Date = CDate(IIf(value.StartDateTime >= bound(Interval.Start), value.StartDateTime, bound(Interval.Start)))
            Dim [end] As Date = CDate(IIf(value.EndDateTime <= bound(Interval.End), value.EndDateTime, bound(Interval.End)))
            Return Tool.Date.IsCrossingOverDays(start, [end])
        End Function

        ''' <summary>
        ''' Error flags are reset before each appointment's Stat is combined with OR, so the result
        ''' holds every error kind present. Unlike GetItemsStatus, no colours are changed.
        ''' </summary>
        Public Function GetCheckAppointmentsResult() As ItemStats
            ResetErrorStatus()
            Dim value As ItemStats = ItemStats.NoError
            Dim appointmentEnumerator As AppointmentEnumerator = Me.DayView.CalendarInfo.Appointments.GetEnumerator
            While appointmentEnumerator.MoveNext
                Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                value = value Or item.Stat
            End While
            Return value
        End Function

        ''' <summary>
        ''' Returns the first appointment that spans more than one day, or Nothing.
        ''' </summary>
        Private Function GetOverDays() As DCAppointment
            Dim appointmentEnumerator As AppointmentEnumerator = Me.DayView.CalendarInfo.Appointments.GetEnumerator
            While appointmentEnumerator.MoveNext
                Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                If Tool.Date.IsCrossingOverDays(item.StartDateTime, item.EndDateTime) Then
                    Return item
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Both ends of VB's Case To ranges are inclusive, so an inner range touching the outer
        ''' bounds still counts as inside.
        ''' </summary>
        Private Function IsInside(ByVal innerStart As Date, ByVal innerEnd As Date, ByVal outerStart As Date, ByVal outerEnd As Date) As Boolean
            Select Case innerStart
                Case outerStart To outerEnd
                    Select Case innerEnd
                        Case outerStart To outerEnd
                            Return True
                        Case Else
                            Return False
                    End Select
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Despite the name, nothing is removed: empty subjects are filled with DefaultValue's
        ''' display text. Both branches return True.
        ''' </summary>
        Private Function RemoveNullValueItems() As Boolean
            If Me.DefaultValue Is Nothing Then
                Return True
            Else
                Dim item As String = Tool.Convert.ToDisplayString(Me.DefaultValue)
                Dim appointmentEnumerator As AppointmentEnumerator = Me.DayView.CalendarInfo.Appointments.GetEnumerator
                While appointmentEnumerator.MoveNext
                    Dim value As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                    If String.IsNullOrEmpty(value.Subject) Then
                        value.Subject = item
                    End If
                End While
                Return True
            End If
        End Function


        ''' <summary>
        ''' Appointments whose Stat carries the NullInterval flag are deleted. The loop runs from
        ''' the end so removals do not skip items.
        ''' </summary>
        Private Function RemoveNullIntervalItems() As Boolean
            For index As Integer = DayView.CalendarInfo.Appointments.Count - 1 To 0 Step -1
                Dim appointment As DCAppointment = CType(DayView.CalendarInfo.Appointments.Item(index), DCAppointment)
                If (appointment.Stat And ItemStats.NullInterval) <> ItemStats.NoError Then
                    DayView.CalendarInfo.Appointments.Remove(appointment)
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Compares the full start and end times of both items with Tool.Date.IsOverlapping,
        ''' without the one-second margins used by IsAppointmentOverlapping.
        ''' </summary>
        Protected Function ItemsOverlapping(ByVal item1 As DCAppointment, ByVal item2 As DCAppointment) As Boolean
            Return Tool.Date.IsOverlapping(item1.StartDateTime, item1.EndDateTime, item2.StartDateTime, item2.EndDateTime)
        End Function
        ''' <summary>
        ''' Required to invalidate Layout after noerror status
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetStatColor()
            ' Error flags are reset first, so the colours reflect each appointment's current Stat.
            ResetErrorStatus()
            Braretix.Win.Controls.LayoutLogic.SuspendLayout(DayView.Parent)

            Dim status As ItemStats = ItemStats.NoError
            Dim elements As AppointmentEnumerator = DayView.CalendarInfo.Appointments.GetEnumerator
            While elements.MoveNext
                Dim item As DCAppointment = CType(elements.Current, DCAppointment)
                ' An appointment is coloured normally when its Stat is NoError and with the error
                ' colour otherwise.
                Dim newColor As Color = If(item.Stat = ItemStats.NoError, Me.Application.AppointmentColor, Me.Application.AppointmentErrorColor)
                ' Where a customizable "AppointmentError" property exists for DCAppointment, the
                ' main back colour carries the state; otherwise the secondary gradient colour
                ' does. The colour is only written when it differs from the current one.
                If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(GetType(DCAppointment), "AppointmentError") Then
                    If item.Appearance.BackColor <> newColor Then
                        item.Appearance.BackColor = newColor
                    End If
                Else
                    If item.Appearance.BackColor2 <> newColor Then
                        item.Appearance.BackColor2 = newColor
                    End If
                End If
                status = status Or item.Stat
            End While

            Braretix.Win.Controls.LayoutLogic.ResumeLayout(DayView.Parent)
            ' The combined flags either produce one message listing every error kind with
            ' GetErrorArgs, or clear the data-error info when nothing is wrong.
            If status <> ItemStats.NoError Then 'Not status = No error in all dayview Event items
                Application.ShowMessage("Event Error: " & Tool.Enum.ToString(Of ItemStats)(CInt(status), "; ", ".", "", GetErrorArgs()), False)
            Else
                Application.ClearInfo(ErrorType.Data)
            End If
        End Sub

        Protected MustOverride Function GetErrorArgs() As Object()
#End Region

#Region " Property Changed "
#End Region

        ''' <summary>
        ''' Counter used by the status tick; AppointmentStatTimerOn resets it to 0.
        ''' </summary>
        Private AppointmentStatTimerCount As Integer
        Private Sub AppointmentStatTimerTick(ByVal sender As Object, ByVal e As EventArgs) Handles AppointmentStatTimer.Tick
            If AppointmentStatTimer.Enabled Then
                ' While the view is unfocused or the editor is editing, the tick does nothing and
                ' the timer stays enabled, so the check repeats every 60 ms until both conditions
                ' allow the refresh.
                If Focused AndAlso Not Me.EventAgent.Editor.IsInEditMode Then
                    ' Any integer Mod 1 is 0, so the refresh runs on the first tick that passes
                    ' the focus and edit-mode check.
                    AppointmentStatTimerCount = (AppointmentStatTimerCount + 1) Mod 1
                    If AppointmentStatTimerCount = 0 Then
                        AppointmentStatTimer.Enabled = False
                        UpdateAppointmentOwner()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The base implementation only recolours; overrides can add owner updates but should keep
        ''' calling it or ResetStatColor.
        ''' </summary>
        Protected Overridable Sub UpdateAppointmentOwner()
            ResetStatColor()
        End Sub

#Region " Mouse Events Handlers "
        ''' <summary>
        ''' Clicking an appointment that is not selected adds it to the selection; without Ctrl the
        ''' existing selection is cleared first. Clicking an appointment that is already selected
        ''' leaves the selection unchanged.
        ''' </summary>
        Protected Sub DayViewMouseDown(ByVal e As Point, ByVal ctrlKeyDown As Boolean)
            Dim selectedAppointment As Appointment = DayView.GetAppointmentFromPoint(e)
            If Not DayView.CalendarInfo.SelectedAppointments.Contains(selectedAppointment) Then
                If ctrlKeyDown = False Then
                    DayView.CalendarInfo.SelectedAppointments.Clear()
                End If
                DayView.CalendarInfo.SelectedAppointments.Add(selectedAppointment)
            End If
        End Sub

        ''' <summary>
        ''' The subclass receives the edited subject text before listeners hear
        ''' "AfterAppointmentEdited" with False, and the status refresh follows.
        ''' </summary>
        Private Sub DayViewAfterAppointmentEdited(ByVal sender As Object, ByVal e As AppointmentEventArgs)
            AppointmentEdited(e.Appointment.Subject)
            RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, False, False, "AfterAppointmentEdited"))
            AppointmentStatTimerOn()
        End Sub
#End Region
#Region " Must Be Removed "
        ''' <summary>
        ''' A resized appointment is made part of the selection so the editor manager and the
        ''' selection stay consistent, and then the editor manager is told about its new range.
        ''' </summary>
        Private Sub DayViewAfterAppointmentResized(ByVal sender As Object, ByVal e As AppointmentEventArgs)
            If DayView.CalendarInfo.SelectedAppointments.Contains(e.Appointment) = False Then
                DayView.CalendarInfo.SelectedAppointments.Add(e.Appointment)
            End If
            AppointmentEditorManager.RangeChanged(e.Appointment)
            AppointmentStatTimerOn()
        End Sub

        Private Sub DayViewAfterAppointmentsDeleted(ByVal sender As Object, ByVal e As EventArgs)
            AppointmentStatTimerOn()
        End Sub

        ''' <summary>
        ''' Only single-appointment moves update the editor manager's range; multi-appointment moves
        ''' just trigger the status refresh.
        ''' </summary>
        Private Sub DayViewAfterAppointmentsMoved(ByVal sender As Object, ByVal e As AfterAppointmentsMovedEventArgs)
            If e.Appointments.Length = 1 Then
                AppointmentEditorManager.RangeChanged(e.Appointments(0))
            End If
            AppointmentStatTimerOn()
        End Sub

        Private Sub CalendarInfoAfterAppointmentRemoved(ByVal sender As Object, ByVal e As EventArgs)
            AppointmentStatTimerOn()
        End Sub

        ''' <summary>
        ''' Resetting the counter and re-enabling the timer means a burst of changes produces one
        ''' refresh, 60 ms after the last change.
        ''' </summary>
        Private Sub AppointmentStatTimerOn()
            AppointmentStatTimerCount = 0
            AppointmentStatTimer.Enabled = True
        End Sub


#End Region



#Region "Bound DayView"
        ''' <summary>
        ''' The bound pairs Start with the first displayed day passed to BegainningOfDay with offset
        ''' 0, and End with the last displayed day passed with offset 1. IsCrossingOverDays clips
        ''' appointments to it.
        ''' </summary>
        Public Overridable Function GetDayBound() As Tool.Generic.MultipleItems(Of Interval, Date)
            Dim value As Tool.Generic.MultipleItems(Of Interval, Date)
            value = New Tool.Generic.MultipleItems(Of Interval, Date)( _
                            New Interval() {Interval.Start, Interval.End}, _
                            New Date() {Tool.Date.BegainningOfDay(Me.GetFirstDayDate, 0), _
                                        Tool.Date.BegainningOfDay(Me.GetLastDayDate, 1)})
            Return value
        End Function

        ''' <summary>
        ''' Recolours and reports through ResetStatColor, then returns the OR of every appointment's
        ''' flags.
        ''' </summary>
        Public Overridable Function GetItemsStatus() As ItemStats Implements IControlManager.GetItemsStatus
            ResetStatColor()
            Dim value As ItemStats = ItemStats.NoError
            Dim appointmentEnumerator As AppointmentEnumerator = Me.DayView.CalendarInfo.Appointments.GetEnumerator
            While appointmentEnumerator.MoveNext
                Dim item As DCAppointment = CType(appointmentEnumerator.Current, DCAppointment)
                value = value Or item.Stat
            End While
            Return value
        End Function

#End Region
#Region " Other Definitions "
        ''' <summary>
        ''' A null appointment or one without errors keeps the calendar's own tooltip text;
        ''' otherwise the tooltip lists the error kinds, formatted like the status message.
        ''' </summary>
        Private Function GetAppointmentToolTipText(ByVal value As DCAppointment, ByVal defaultText As String) As String
            If value Is Nothing OrElse value.Stat = ItemStats.NoError Then
                Return defaultText
            Else
                Return "Error: " & Tool.Enum.ToString(Of ItemStats)(CInt(value.Stat), "; ", ".", "", GetErrorArgs())
            End If
        End Function


        Private Sub DayViewBeforeAppointmentToolTipDisplayed(ByVal sender As Object, ByVal e As BeforeAppointmentToolTipDisplayedEventArgs)
            e.ToolTipText = GetAppointmentToolTipText(CType(e.Appointment, DCAppointment), e.ToolTipText)
        End Sub
#End Region

#Region " Properties "
        ''' <summary>
        ''' Result of classifying a key press: the kind of key plus, for digits, its ASCII code. The
        ''' constructor leaves Ascii at 0.
        ''' </summary>
        Protected Structure KeyTypeResults
            Public Index As KeyType
            Public Ascii As Byte
            Public Sub New(ByVal value As KeyType)
                Index = value
                Ascii = 0
            End Sub
        End Structure

        ''' <summary>
        ''' Kinds of keys produced by the classification helpers; None is the default value of a new
        ''' KeyTypeResults.
        ''' </summary>
        Protected Enum KeyType
            None
            Action
            Letter
            Symbol
            Number
            MoveVertical
            MoveHorizontal
            Move
            Enter
            Back
            Delete
            Paste
            DecimalSeparator
            SignNegative
            SignPositive
            Space
            UnderScope
            Escape
        End Enum

#End Region

#Region " Events "
        ''' <summary>
        ''' Single notification channel for selection, add and remove, edit start and end, time-slot
        ''' selection, range and value changes, each identified by its PropertyName string.
        ''' </summary>
        Public Event PropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)
#End Region
    End Class
End Namespace
