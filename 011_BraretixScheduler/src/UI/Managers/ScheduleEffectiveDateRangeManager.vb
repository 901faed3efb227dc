' Keeps the effective-period calendar in step with the start and end dates held by a
' CalendarEntryManager: it selects every visible day that falls in the range, or tints the
' calendar pink and posts an error message when the range is invalid. Date edits, month scrolling
' and the panel becoming visible do not repaint at once; each one re-arms a tick-counting timer,
' and the repaint runs on the third tick, so a burst of events gives one pass. A second timer
' refreshes menu and toolbar availability five ticks after the panel is shown. Mouse downs on the
' surrounding controls repaint immediately. Handlers hooked in the constructor are unhooked in
' Dispose.
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Controls
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Model
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.Model.Enums

Namespace UI.Managers
    Partial Public Class ScheduleEffectiveDateRangeManager
        Inherits MonthViewManager


#Region "Declarations"

        ''' <summary>
        ''' Declared WithEvents so that VisibleMonthsChanged reaches the handler below; the
        ''' overridden MonthView property reads and writes this field.
        ''' </summary>
        Protected WithEvents m_MonthView As UltraMonthViewMulti
        Private m_ScheduleManager As ScheduleManager
        Private WithEvents m_CalendarEntryManager As CalendarEntryManager
        Private m_CalendarEntryProperties As CalendarEntryProperties

        Private m_ScheduleDefaultValueAgent As ScheduleDefaultValueAgent

        ''' <summary>
        ''' Counts VisibleDayTimer ticks modulo 3; VisibleDayTimerOn resets it to zero, so the
        ''' repaint always waits three full ticks after the latest trigger.
        ''' </summary>
        Private m_VisibleDayTimerCount As Integer
        Private WithEvents VisibleDayTimer As Timer

        Private WithEvents m_Panel As Panel

        Private WithEvents TimerRefresh As Timer
        Private WithEvents ButtonCalendar As Button
        ''' <summary>
        ''' Counts TimerRefresh ticks modulo 5, reset by TimerRefreshOn.
        ''' </summary>
        Private TimerRefreshDelay As Integer
        ''' <summary>
        ''' Holds a copy of the current range; UpdateValidation refreshes it so its DateStatus can
        ''' report whether the range is valid.
        ''' </summary>
        Private m_DateRangeItem As SpecialDayEventItem
#End Region

#Region "Properties"

        Public Property ScheduleDefaultValueAgent As ScheduleDefaultValueAgent
            Get
                Return m_ScheduleDefaultValueAgent
            End Get
            Set(ByVal value As ScheduleDefaultValueAgent)
                m_ScheduleDefaultValueAgent = value
            End Set
        End Property

        Public Property CalendarEntryManager As CalendarEntryManager
            Get
                Return m_CalendarEntryManager
            End Get
            Protected Set(ByVal value As CalendarEntryManager)
                m_CalendarEntryManager = value
            End Set
        End Property
        Public Property CalendarEntryProperties As CalendarEntryProperties
            Get
                Return m_CalendarEntryProperties
            End Get
            Set(ByVal value As CalendarEntryProperties)
                m_CalendarEntryProperties = value
            End Set
        End Property

        Friend Property DateRangeItem() As SpecialDayEventItem
            Get
                Return m_DateRangeItem
            End Get
            Set(ByVal value As SpecialDayEventItem)
                m_DateRangeItem = value
            End Set
        End Property


        Public Property ScheduleManager As ScheduleManager
            Get
                Return m_ScheduleManager
            End Get
            Protected Set(ByVal value As ScheduleManager)
                m_ScheduleManager = value
            End Set
        End Property

        Public Overrides Property MonthView As UltraMonthViewMulti
            Get
                Return m_MonthView
            End Get
            Set(ByVal value As UltraMonthViewMulti)
                m_MonthView = value
            End Set
        End Property
        ''' <summary>
        ''' The properties control and the CalendarEntryManager are assigned before AddHandlers
        ''' runs, because AddHandlers subscribes to events on CalendarEntryProperties and its child
        ''' controls.
        ''' </summary>
        Public Sub New(owner As SchedulerApplication, value As UltraMonthViewMulti)
            MyBase.New(owner, value)

            VisibleDayTimer = Braretix.Scheduler.Tool.RunTime.GetNewTimer(owner.MainControl.ComponentsContainer, 60)

            Me.TimerRefresh = Braretix.Scheduler.Tool.RunTime.GetNewTimer(Application.MainControl.ComponentsContainer, 60)
            Me.CalendarEntryProperties = Me.Application.MainControl.EffectiveDateRangeProperties
            Me.CalendarEntryManager = New CalendarEntryManager(Me.Application, Application.MainControl.EffectiveDateRangeProperties, True)


            ' Sets the calendar's cap on selected days so that a long effective period can be
            ' shown as selected across every visible month.
            MonthView.CalendarInfo.MaxSelectedDays = 2500
            Me.Application.IControlManagers.Add(Me)
            Me.AddHandlers()
            ' The item is labelled with the display name of the DateRange recurring type and the
            ' text "Effective Period", and its DataType is set to match.
            m_DateRangeItem = New Braretix.Scheduler.UI.Items.SpecialDayEventItem(Application, "", {Braretix.Scheduler.Tool.[Enum].GetEnumDisplayName(Model.Enums.RecurringType.DateRange), "", "Effective Period"})
            m_DateRangeItem.DataType = Model.Enums.RecurringType.DateRange
            ' Whenever this panel is shown, both timers are re-armed and the focus flags are
            ' updated in m_Panel_VisibleChanged.
            m_Panel = Me.Application.MainControl.StateButtonDateRange.AssociatedObject
            Me.DataInPage = Model.Enums.DataInPage.EffectivePeriod
        End Sub

        ''' <summary>
        ''' ScheduleManager is assigned here rather than in the constructor;
        ''' IsEffectiveDateRangeValid reads ScheduleManager.Application, so validation depends on
        ''' this having run first.
        ''' </summary>
        Protected Overrides Sub Initialization()
            Me.ScheduleManager = Me.Application.ScheduleManager
            Attribute.FillActionCollection(Me, Me.Application.Functions)

        End Sub

        ''' <summary>
        ''' Every control listed here sends its mouse downs to ControlAreaMouseDown, which repaints
        ''' the selection at once. RemoveHandlers must list the same eight subscriptions, or Dispose
        ''' leaves handlers pointing at this manager.
        ''' </summary>
        Protected Sub AddHandlers()
            AddHandler Me.CalendarEntryProperties.MouseDown, AddressOf ControlAreaMouseDown
            AddHandler Me.CalendarEntryProperties.ScheduleDefaultValue1.ControlAreaMouseDown, AddressOf ControlAreaMouseDown
            AddHandler Me.CalendarEntryProperties.StartRange.ControlAreaMouseDown, AddressOf ControlAreaMouseDown
            AddHandler Me.CalendarEntryProperties.EndRange.ControlAreaMouseDown, AddressOf ControlAreaMouseDown
            AddHandler Me.Application.MainControl.PanelPaddingInternalEffectivePeriod.MouseDown, AddressOf ControlAreaMouseDown
            AddHandler Me.Application.MainControl.ScheduleDefaultValueGroupBox.MouseDown, AddressOf ControlAreaMouseDown
            AddHandler Me.Application.MainControl.PanelBorderButtons.MouseDown, AddressOf ControlAreaMouseDown
            AddHandler Me.Application.MainControl.EffectivePeriodGroupBox.MouseDown, AddressOf ControlAreaMouseDown
        End Sub

        Protected Sub RemoveHandlers()
            RemoveHandler Me.CalendarEntryProperties.ScheduleDefaultValue1.ControlAreaMouseDown, AddressOf ControlAreaMouseDown
            RemoveHandler Me.CalendarEntryProperties.StartRange.ControlAreaMouseDown, AddressOf ControlAreaMouseDown
            RemoveHandler Me.CalendarEntryProperties.EndRange.ControlAreaMouseDown, AddressOf ControlAreaMouseDown
            RemoveHandler Me.Application.MainControl.PanelPaddingInternalEffectivePeriod.MouseDown, AddressOf ControlAreaMouseDown
            RemoveHandler Me.Application.MainControl.ScheduleDefaultValueGroupBox.MouseDown, AddressOf ControlAreaMouseDown
            RemoveHandler Me.Application.MainControl.PanelBorderButtons.MouseDown, AddressOf ControlAreaMouseDown
            RemoveHandler Me.Application.MainControl.EffectivePeriodGroupBox.MouseDown, AddressOf ControlAreaMouseDown
            RemoveHandler Me.CalendarEntryProperties.MouseDown, AddressOf ControlAreaMouseDown
        End Sub

#End Region

#Region "Actions"
        ''' <summary>
        ''' Rebuilds the description of the effective date range popup menu from the days currently
        ''' selected in the calendar.
        ''' </summary>
        <Action(ToolIds.None, Nothing, "InitiliazeMenu")>
        Protected Overridable Sub InitiliazeMenu()
            SelectionDayAnalyser.SetDateRangeMenuDescription(DirectCast(Me.Application.ToolBarsManager.Tools(ToolIds.EffectiveDateRangeMenu.ToString()), PopupMenuTool), GetSelectedDays())
        End Sub

        ''' <summary>
        ''' ThisEffectiveDateRange applies the first range the selection analyser found, and
        ''' EffectiveDateRangeOfMonth applies the start and end of its first month range. If the
        ''' analyser has no range, the zero index throws and the error is only logged, not shown to
        ''' the user.
        ''' </summary>
        <Action(ToolIds.EffectiveDateRangeMenu, GetType(Enums.EffectiveDateRangeMenu), ToolIds.EffectiveDateRangeMenu)>
        Protected Overridable Sub EffectiveDateRangeMenu(ByVal value As ToolAttribute)
            Try
                Select Case CType(value.Item(), Enums.EffectiveDateRangeMenu)
                    Case Enums.EffectiveDateRangeMenu.ThisEffectiveDateRange
                        Me.CalendarEntryManager.SetDateRange(SelectionDayAnalyser.DateRanges(0))
                    Case Enums.EffectiveDateRangeMenu.EffectiveDateRangeOfMonth
                        Me.CalendarEntryManager.SetDateRangeOfMonth(SelectionDayAnalyser.DateRangesOfMonth(0)(Interval.Start), SelectionDayAnalyser.DateRangesOfMonth(0)(Interval.[End]))
                End Select

            Catch ex As Exception
                Logger.Error("An error occurred while configuring the effective date range:", ex)
            End Try
        End Sub

#End Region

#Region "Methods"

        Public Overrides Sub ShowItem(ByVal item As SpecialDayEventItem)

        End Sub

        ''' <summary>
        ''' Only re-arms the delayed repaint while the calendar is visible; a hidden calendar is
        ''' repainted when its panel is shown again.
        ''' </summary>
        Private Sub m_MonthView_VisibleMonthsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MonthView.VisibleMonthsChanged
            If (Me.m_MonthView.Visible) Then
                Me.VisibleDayTimerOn()
            End If
        End Sub

        ''' <summary>
        ''' The Manual flag blocks re-entry: while days are being selected, any nested call does
        ''' nothing. Validity is worked out once, and when it fails every visible day is deselected.
        ''' Each day of each visible month is visited; for example, a visible February 2024 gives
        ''' days 1 to 29. GetDay is called with True so that it returns a Day object for every date.
        ''' An exception in the loop is shown in a message box, but layout is still resumed and
        ''' Manual is still cleared afterwards.
        ''' </summary>
        Protected Overrides Sub SetSelectionDays(ByVal item As SpecialDayEventItem)
            If (Not Me.Manual) Then
                Dim validRange As Boolean = True
                If (Not Me.IsEffectiveDateRangeValid()) Then
                    validRange = False
                End If
                Me.Manual = True
                Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me.MonthView.Parent)
                Try
                    For Each visibleMonth As MonthViewMulti.VisibleMonth In Me.MonthView.VisibleMonths
                        For currentDay As Integer = 1 To visibleMonth.Month.DaysInMonth Step 1
                            Dim date1 As New DateTime(visibleMonth.Month.Year.YearNumber, visibleMonth.Month.MonthNumber, currentDay)
                            Dim day1 As Infragistics.Win.UltraWinSchedule.Day = Me.MonthView.CalendarInfo.GetDay(date1, True)
                            day1.Selected = validRange AndAlso IsDaySelected(day1)
                        Next

                    Next

                Catch ex As System.Exception
                    MessageBox.Show(ex.Message, Braretix.[Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try
                ' The background colour is set outside the Try, so an invalid range turns the
                ' calendar pink even if the selection loop failed.
                Me.MonthView.Appearance.BackColor = IIf(validRange, System.Drawing.Color.White, System.Drawing.Color.Pink)
                If Not validRange Then
                    Me.Application.ShowMessage("Effective period error : " + GetErrorMessage(), False)
                End If
                Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me.MonthView.Parent)

                Me.Manual = False
            End If
        End Sub

        ''' <summary>
        ''' Returns "Invalid Date" when either endpoint is not a real calendar date under the Any
        ''' weekday rule. When both endpoints are real dates, the fault must lie in how they relate
        ''' to each other, so the message is "Invalid period".
        ''' </summary>
        Private Function GetErrorMessage() As String
            If Not Braretix.Scheduler.Tool.[Date].IsValidDate(CalendarEntryManager.DateTimeDateRangeStart.Day(), CalendarEntryManager.DateTimeDateRangeStart.Month(), _
                                                           CalendarEntryManager.DateTimeDateRangeStart.Year(), StaticWeekDayMenu.Any) OrElse Not Braretix.Scheduler.Tool.[Date].IsValidDate(CalendarEntryManager.DateTimeDateRangeEnd.Day(), _
                                                      CalendarEntryManager.DateTimeDateRangeEnd.Month(), CalendarEntryManager.DateTimeDateRangeEnd.Year(), StaticWeekDayMenu.Any) Then
                Return "Invalid Date"
            End If
            Return "Invalid period"
        End Function


        ''' <summary>
        ''' Checks the six date parts of both endpoints against the application's
        ''' DateRangeAnyRuleOnAction rule.
        ''' </summary>
        Private Function IsEffectiveDateRangeValid() As Boolean

            Return Braretix.Scheduler.Tool.[Date].IsDateRangeValid(CalendarEntryManager.DateTimeDateRangeStart.Day(), CalendarEntryManager.DateTimeDateRangeStart.Month(), CalendarEntryManager.DateTimeDateRangeStart.Year(), _
                Me.CalendarEntryManager.DateTimeDateRangeEnd.Day, Me.CalendarEntryManager.DateTimeDateRangeEnd.Month, Me.CalendarEntryManager.DateTimeDateRangeEnd.Year, Me.ScheduleManager.Application.DateRangeAnyRuleOnAction)
        End Function

        ''' <summary>
        ''' Passes the same endpoints and the same application rule as the validity check, so
        ''' selection and validation agree on which days the range covers.
        ''' </summary>
        Private Function IsDaySelected(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Return Braretix.Scheduler.Tool.[Date].IsDaySelected(value, Me.CalendarEntryManager.DateTimeDateRangeStart.Day, Me.CalendarEntryManager.DateTimeDateRangeStart.Month, Me.CalendarEntryManager.DateTimeDateRangeStart.Year, Me.CalendarEntryManager.DateTimeDateRangeEnd.Day, Me.CalendarEntryManager.DateTimeDateRangeEnd.Month, Me.CalendarEntryManager.DateTimeDateRangeEnd.Year, Application.DateRangeAnyRuleOnAction)
        End Function

        ''' <summary>
        ''' Only the "DateChanged" notification is acted on, and none while the application is
        ''' disabled; it re-arms the delayed repaint rather than repainting at once.
        ''' </summary>
        Private Sub CalendarEntryManager_PropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs) Handles m_CalendarEntryManager.PropertyChanged
            If Not Application.Disabled Then
                Select Case e.PropertyName

                    Case "DateChanged"
                        Me.VisibleDayTimerOn()
                End Select
            End If
        End Sub

        ''' <summary>
        ''' The counter runs 1, 2, 0; when it returns to 0 the timer stops itself and the selection
        ''' is repainted. Any new trigger before then resets the count and pushes the repaint back.
        ''' </summary>
        Private Sub VisibleDayTimer_Tick(sender As Object, e As EventArgs) Handles VisibleDayTimer.Tick
            If Me.VisibleDayTimer.Enabled Then
                m_VisibleDayTimerCount = (m_VisibleDayTimerCount + 1) Mod 3
                If m_VisibleDayTimerCount = 0 Then
                    Me.VisibleDayTimer.Enabled = False
                    SetSelectionDays(Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Resetting the counter before enabling the timer means that a timer which is already
        ''' running starts its three-tick wait over again.
        ''' </summary>
        Protected Sub VisibleDayTimerOn()
            m_VisibleDayTimerCount = 0
            Me.VisibleDayTimer.Enabled = True
        End Sub

        Public Overrides Sub CreateNewItem()
        End Sub

        ''' <summary>
        ''' Showing the panel schedules both a repaint and a toolbar refresh. The focus flags on
        ''' this manager, the CalendarEntryManager and its effective period manager always follow
        ''' the panel's visibility, whether it is shown or hidden.
        ''' </summary>
        Private Sub m_Panel_VisibleChanged(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) _
                                   Handles m_Panel.VisibleChanged
            If m_Panel.Visible Then
                VisibleDayTimerOn()
                TimerRefreshOn()
            End If
            Me.CalendarEntryManager.Focused = m_Panel.Visible
            Me.CalendarEntryManager.ScheduleEffectivePeriodManager.Focused = m_Panel.Visible
            Me.Focused = m_Panel.Visible
        End Sub



        Private Sub ButtonCalendarClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCalendar.Click
        End Sub



        ''' <summary>
        ''' Re-arms the toolbar refresh; a new call before the fifth tick restarts the count.
        ''' </summary>
        Private Sub TimerRefreshOn()
            Me.TimerRefreshDelay = 0
            Me.TimerRefresh.Enabled = True
        End Sub

        ''' <summary>
        ''' The counter runs 1 to 4 and then 0; on 0 the timer stops and menu and toolbar
        ''' availability is recomputed for the EffectiveDateRange view.
        ''' </summary>
        Private Sub TimerRefresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerRefresh.Tick
            If Me.TimerRefresh.Enabled Then
                Me.TimerRefreshDelay = (Me.TimerRefreshDelay + 1) Mod 5
                If Me.TimerRefreshDelay = 0 Then
                    Me.TimerRefresh.Enabled = False
                    Me.Application.ResetMenuToolbarAvailabilities(CurrentView.EffectiveDateRange)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Public so that the controls listed in AddHandlers can subscribe to it; it repaints
        ''' immediately and does not go through the timer.
        ''' </summary>
        Public Sub ControlAreaMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            SetSelectionDays(Nothing)
        End Sub


        ''' <summary>
        ''' Handlers are removed first so that no mouse down reaches this manager while the objects
        ''' it uses are being disposed; the base class is disposed last.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Me.RemoveHandlers()
            Braretix.Scheduler.Tool.RunTime.Dispose(CalendarEntryManager)

            Braretix.Scheduler.Tool.RunTime.Dispose(Me.TimerRefresh)
            Braretix.Scheduler.Tool.RunTime.Dispose(Me.VisibleDayTimer)
            Braretix.Scheduler.Tool.RunTime.Dispose(Me.m_Panel)
            MyBase.Dispose(disposing)

        End Sub

        ''' <summary>
        ''' Copies the current range into the item before reading its status, so the status always
        ''' reflects the latest edits.
        ''' </summary>
        Public Overrides Function GetItemsStatus() As ItemStats
            UpdateValidation()
            Return DateRangeItem.DateStatus
        End Function

        ''' <summary>
        ''' Copies the six date parts of both endpoints from CalendarEntryManager into the item,
        ''' then has the item recompute its DateStatus.
        ''' </summary>
        Private Sub UpdateValidation()
            m_DateRangeItem.DateRangeYearStart = CalendarEntryManager.DateTimeDateRangeStart.Year()
            m_DateRangeItem.DateRangeMonthStart = CalendarEntryManager.DateTimeDateRangeStart.Month()
            m_DateRangeItem.DateRangeDayStart = CalendarEntryManager.DateTimeDateRangeStart.Day()
            m_DateRangeItem.DateRangeYearEnd = CalendarEntryManager.DateTimeDateRangeEnd.Year()
            m_DateRangeItem.DateRangeMonthEnd = CalendarEntryManager.DateTimeDateRangeEnd.Month()
            m_DateRangeItem.DateRangeDayEnd = CalendarEntryManager.DateTimeDateRangeEnd.Day()
            m_DateRangeItem.SetDateStatus(False, False)
        End Sub

#End Region
    End Class
End Namespace
