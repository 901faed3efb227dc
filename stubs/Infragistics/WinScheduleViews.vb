' Stand-in for the views of Infragistics.Win.UltraWinSchedule (the commercial Infragistics day
' view and month views): the called members only, painted with GDI+ on Windows Forms controls.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule

#Region "Day view events"
    Public Delegate Sub BeforeAppointmentEditedEventHandler(sender As Object, e As CancelableAppointmentEventArgs)
    Public Delegate Sub AfterAppointmentEditedEventHandler(sender As Object, e As AppointmentEventArgs)
    Public Delegate Sub AfterAppointmentResizedEventHandler(sender As Object, e As AppointmentEventArgs)
    Public Delegate Sub AfterAppointmentsDeletedEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub AfterTimeSlotSelectionChangedEventHandler(sender As Object, e As EventArgs)

    Public Class BeforeHolidayToolTipDisplayedEventArgs
        Inherits CancelEventArgs
        Public Sub New(holiday As Holiday)
            Me.Holiday = holiday
        End Sub
        Public ReadOnly Property Holiday As Holiday
        Public Property ToolTipText As String
    End Class
    Public Delegate Sub BeforeHolidayToolTipDisplayedEventHandler(sender As Object, e As BeforeHolidayToolTipDisplayedEventArgs)

    Public Class BeforeAppointmentToolTipDisplayedEventArgs
        Inherits CancelEventArgs
        Public Sub New(appointment As Appointment)
            Me.Appointment = appointment
        End Sub
        Public ReadOnly Property Appointment As Appointment
        Public Property ToolTipText As String
    End Class
    Public Delegate Sub BeforeAppointmentToolTipDisplayedEventHandler(sender As Object, e As BeforeAppointmentToolTipDisplayedEventArgs)

    Public Class VisibleDaysCollection
        Inherits List(Of VisibleDay)
        Public Sub New(days As IEnumerable(Of VisibleDay))
            MyBase.New(days)
        End Sub
        Default Public Overloads ReadOnly Property Item([date] As Date) As VisibleDay
            Get
                Return Me.FirstOrDefault(Function(d) d.Date = [date].Date)
            End Get
        End Property
    End Class

    ''' <summary>The selected time slots of a day view.</summary>
    Public Class SelectedTimeSlotRange
        Public Property StartDateTime As Date = Date.Today
        Public Property EndDateTime As Date
    End Class

    ''' <summary>The editor of an appointment's subject in the day view.</summary>
    Public Class AppointmentSubjectEditor
        Inherits EditorWithText
    End Class
#End Region

    ''' <summary>The selected days side by side, in time slots, with their appointments.</summary>
    Public Class UltraDayView
        Inherits UltraScheduleControlBase
        Implements ISelectionManager

        Private Const HeaderHeight As Integer = 22
        Private Const TimeColumnWidth As Integer = 56
        Private Const SlotHeight As Integer = 20
        Private ReadOnly m_Scroll As New VScrollBar() With {.Dock = DockStyle.Right}
        Private ReadOnly m_Tip As New ToolTip()
        Private m_SelectionStart As Date?

        Public Sub New()
            Controls.Add(m_Scroll)
            AddHandler m_Scroll.ValueChanged, Sub() Invalidate()
            AppointmentEditor = New AppointmentSubjectEditor()
        End Sub

        ''' <summary>Selects the day of a visible day.</summary>
        Public Sub SelectItem(item As Infragistics.Shared.ISelectableItem, clearExistingSelection As Boolean) Implements ISelectionManager.SelectItem
            Dim day = TryCast(item, VisibleDay)
            If day Is Nothing Then Return
            CalendarInfo.SelectedDateRanges.Add(day.Date, day.Date, clearExistingSelection)
        End Sub

        Public Property TimeSlotInterval As TimeSlotInterval = TimeSlotInterval.ThirtyMinutes
        Public Property TimeSlotDescriptorLabelStyle As TimeSlotDescriptorLabelStyle
        Public Property DayTextFormat As String = "ddd dd"
        Public Property MaximumVisibleDays As Integer = 7
        ''' <summary>
        ''' ShowClickToAddIndicator, CurrentTimeIndicatorVisible, AutoAppointmentCreate and
        ''' TimeSlotDescriptorLabelStyle are only stored in this stub and change nothing it draws or
        ''' does. In the library they control the click-to-add prompt, the current-time line,
        ''' creating an appointment by typing, and the time labels.
        ''' </summary>
        Public Property ShowClickToAddIndicator As DefaultableBoolean
        Public Property CurrentTimeIndicatorVisible As DefaultableBoolean
        Public Property AutoAppointmentDialog As Boolean = True
        Public Property AutoAppointmentCreate As Boolean
        ''' <summary>
        ''' These appearance properties, and the four at the end of the class, are only stored.
        ''' OnPaint uses fixed system colours and hard-coded brushes instead, whereas the library's
        ''' day view applies its appearances to the matching areas.
        ''' </summary>
        Public Property WorkingHourTimeSlotAppearance As AppearanceBase = New Appearance()
        Public Property NonWorkingHourTimeSlotAppearance As AppearanceBase = New Appearance()
        Public Property TimeSlotDescriptorAppearance As AppearanceBase = New Appearance()
        Public Property AppointmentEditor As EmbeddableEditorBase
        Public ReadOnly Property SelectedTimeSlotRange As New SelectedTimeSlotRange()
        Public ReadOnly Property ClientArea As Control
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' This stub never raises AfterAppointmentResized, AfterAppointmentsMoved,
        ''' BeforeAppointmentEdited or BeforeHolidayToolTipDisplayed, because it has no dragging,
        ''' resizing, in-place subject editing or holiday display. The library's day view raises
        ''' them from those user actions. OnAppointmentEdited is the only path to
        ''' AfterAppointmentEdited here.
        ''' </summary>
        Public Event BeforeAppointmentEdited As BeforeAppointmentEditedEventHandler
        Public Event AfterAppointmentEdited As AfterAppointmentEditedEventHandler
        Public Event AfterAppointmentResized As AfterAppointmentResizedEventHandler
        Public Event AfterAppointmentsMoved As AfterAppointmentsMovedEventHandler
        Public Event BeforeAppointmentsDeleted As BeforeAppointmentsDeletedEventHandler
        Public Event AfterAppointmentsDeleted As AfterAppointmentsDeletedEventHandler
        Public Event AfterTimeSlotSelectionChanged As AfterTimeSlotSelectionChangedEventHandler
        Public Event BeforeHolidayToolTipDisplayed As BeforeHolidayToolTipDisplayedEventHandler
        Public Event BeforeAppointmentToolTipDisplayed As BeforeAppointmentToolTipDisplayedEventHandler

        ''' <summary>The days shown: the selected days, else the active day.</summary>
        Public ReadOnly Property VisibleDays As VisibleDaysCollection
            Get
                Dim dates = CalendarInfo.SelectedDateRanges.Dates
                If dates.Count = 0 Then dates = New List(Of Date) From {CalendarInfo.ActiveDay.Date}
                Return New VisibleDaysCollection(dates.Take(Math.Max(1, MaximumVisibleDays)).Select(Function(d) New VisibleDay(CalendarInfo.GetDay(d, True))))
            End Get
        End Property

        Private ReadOnly Property SlotMinutes As Integer
            Get
                Return Math.Max(1, CInt(TimeSlotInterval))
            End Get
        End Property

        Private ReadOnly Property SlotCount As Integer
            Get
                Return 24 * 60 \ SlotMinutes
            End Get
        End Property

        Private Function DayColumn(index As Integer, count As Integer) As Rectangle
            Dim width = Math.Max(1, (ClientSize.Width - m_Scroll.Width - TimeColumnWidth) \ Math.Max(1, count))
            Return New Rectangle(TimeColumnWidth + index * width, 0, width, ClientSize.Height)
        End Function

        Private Function SlotTop(minutes As Double) As Integer
            Return HeaderHeight + CInt(minutes / SlotMinutes * SlotHeight) - m_Scroll.Value
        End Function

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            m_Scroll.Maximum = Math.Max(0, SlotCount * SlotHeight)
            m_Scroll.LargeChange = Math.Max(1, ClientSize.Height - HeaderHeight)
            m_Scroll.SmallChange = SlotHeight
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            m_Scroll.Value = Math.Max(0, Math.Min(m_Scroll.Maximum - m_Scroll.LargeChange + 1, m_Scroll.Value - e.Delta \ 120 * SlotHeight * 3))
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            OnResize(EventArgs.Empty)
            Dim g = e.Graphics
            Dim days = VisibleDays
            Using gridPen As New Pen(SystemColors.ControlLight), borderPen As New Pen(SystemColors.ControlDark), selBrush As New SolidBrush(SystemColors.Highlight), apptBrush As New SolidBrush(Color.FromArgb(230, 238, 255)), selApptBrush As New SolidBrush(Color.FromArgb(255, 230, 160))
                For s = 0 To SlotCount - 1
                    Dim y = SlotTop(s * SlotMinutes)
                    If y + SlotHeight < HeaderHeight OrElse y > ClientSize.Height Then Continue For
                    g.DrawLine(gridPen, 0, y, ClientSize.Width, y)
                    If (s * SlotMinutes) Mod 60 = 0 Then TextRenderer.DrawText(g, Date.Today.AddMinutes(s * SlotMinutes).ToShortTimeString(), Font, New Point(2, y + 2), ForeColor)
                Next
                For i = 0 To days.Count - 1
                    Dim col = DayColumn(i, days.Count)
                    Dim d = days(i).Date
                    If SelectedTimeSlotRange.EndDateTime > SelectedTimeSlotRange.StartDateTime AndAlso SelectedTimeSlotRange.StartDateTime.Date = d Then
                        Dim top = SlotTop((SelectedTimeSlotRange.StartDateTime - d).TotalMinutes)
                        Dim bottom = SlotTop((SelectedTimeSlotRange.EndDateTime - d).TotalMinutes)
                        g.FillRectangle(Brushes.LightSteelBlue, col.X, top, col.Width, bottom - top)
                    End If
                    For Each a In CalendarInfo.GetAppointmentsInRange(d, d.AddDays(1))
                        Dim r = AppointmentBounds(a, col, d)
                        g.FillRectangle(If(a.IsSelected, selApptBrush, apptBrush), r)
                        g.DrawRectangle(borderPen, r)
                        TextRenderer.DrawText(g, a.Subject, Font, r, ForeColor, TextFormatFlags.WordBreak Or TextFormatFlags.EndEllipsis)
                    Next
                    g.DrawLine(borderPen, col.X, 0, col.X, ClientSize.Height)
                    Dim header As New Rectangle(col.X, 0, col.Width, HeaderHeight)
                    g.FillRectangle(SystemBrushes.Control, header)
                    TextRenderer.DrawText(g, d.ToString(If(String.IsNullOrEmpty(DayTextFormat), "ddd dd", DayTextFormat)), Font, header, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                    g.DrawRectangle(borderPen, header)
                Next
            End Using
        End Sub

        Private Function AppointmentBounds(a As Appointment, col As Rectangle, d As Date) As Rectangle
            Dim startMinutes = If(a.AllDayEvent OrElse a.StartDateTime < d, 0, (a.StartDateTime - d).TotalMinutes)
            Dim endMinutes = If(a.AllDayEvent OrElse a.EndDateTime > d.AddDays(1), 24 * 60, (a.EndDateTime - d).TotalMinutes)
            Dim top = SlotTop(startMinutes)
            Dim height = Math.Max(SlotHeight, SlotTop(endMinutes) - top)
            Return New Rectangle(col.X + 6, top, Math.Max(4, col.Width - 10), height)
        End Function

        Private Function DateTimeFromPoint(point As Point) As Date?
            Dim days = VisibleDays
            For i = 0 To days.Count - 1
                Dim col = DayColumn(i, days.Count)
                If point.X >= col.X AndAlso point.X < col.Right AndAlso point.Y >= HeaderHeight Then
                    Dim minutes = (point.Y - HeaderHeight + m_Scroll.Value) \ SlotHeight * SlotMinutes
                    Return days(i).Date.AddMinutes(Math.Min(minutes, 24 * 60 - SlotMinutes))
                End If
            Next
            Return Nothing
        End Function

        Public Function GetVisibleDayFromPoint(point As Point) As VisibleDay
            Dim days = VisibleDays
            For i = 0 To days.Count - 1
                Dim col = DayColumn(i, days.Count)
                If point.X >= col.X AndAlso point.X < col.Right Then Return days(i)
            Next
            Return Nothing
        End Function

        Public Function GetAppointmentFromPoint(point As Point) As Appointment
            Dim days = VisibleDays
            For i = 0 To days.Count - 1
                Dim col = DayColumn(i, days.Count)
                Dim d = days(i).Date
                For Each a In CalendarInfo.GetAppointmentsInRange(d, d.AddDays(1))
                    If AppointmentBounds(a, col, d).Contains(point) Then Return a
                Next
            Next
            Return Nothing
        End Function

        Public Function GetAppointmentFromPoint(x As Integer, y As Integer) As Appointment
            Return GetAppointmentFromPoint(New Point(x, y))
        End Function

        ''' <summary>A click selects the appointment under the mouse, or starts a time slot selection.</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            Dim a = GetAppointmentFromPoint(e.Location)
            If a IsNot Nothing Then
                If (ModifierKeys And Keys.Control) = 0 Then CalendarInfo.SelectedAppointments.Clear()
                a.IsSelected = True
            Else
                CalendarInfo.SelectedAppointments.Clear()
                Dim t = DateTimeFromPoint(e.Location)
                If t.HasValue Then
                    m_SelectionStart = t
                    SetSelection(t.Value, t.Value.AddMinutes(SlotMinutes))
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button = MouseButtons.Left AndAlso m_SelectionStart.HasValue Then
                Dim t = DateTimeFromPoint(e.Location)
                If t.HasValue AndAlso t.Value.Date = m_SelectionStart.Value.Date Then
                    Dim a = If(t.Value < m_SelectionStart.Value, t.Value, m_SelectionStart.Value)
                    Dim b = If(t.Value < m_SelectionStart.Value, m_SelectionStart.Value, t.Value)
                    SetSelection(a, b.AddMinutes(SlotMinutes))
                End If
            ElseIf e.Button = MouseButtons.None Then
                Dim a = GetAppointmentFromPoint(e.Location)
                If a IsNot Nothing Then
                    Dim args As New BeforeAppointmentToolTipDisplayedEventArgs(a) With {.ToolTipText = a.Subject}
                    RaiseEvent BeforeAppointmentToolTipDisplayed(Me, args)
                    If Not args.Cancel AndAlso m_Tip.GetToolTip(Me) <> args.ToolTipText Then m_Tip.SetToolTip(Me, args.ToolTipText)
                Else
                    m_Tip.SetToolTip(Me, Nothing)
                End If
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            m_SelectionStart = Nothing
        End Sub

        Private Sub SetSelection(start As Date, [end] As Date)
            If SelectedTimeSlotRange.StartDateTime = start AndAlso SelectedTimeSlotRange.EndDateTime = [end] Then Return
            SelectedTimeSlotRange.StartDateTime = start
            SelectedTimeSlotRange.EndDateTime = [end]
            Invalidate()
            RaiseEvent AfterTimeSlotSelectionChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Double click on an appointment asks to show its dialog (BeforeDisplayAppointmentDialog).</summary>
        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim a = GetAppointmentFromPoint(e.Location)
            If a IsNot Nothing AndAlso AutoAppointmentDialog Then
                CalendarInfo.OnBeforeDisplayAppointmentDialog(a, True)
            End If
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Delete AndAlso Not e.Handled Then PerformAction(UltraDayViewAction.DeleteSelectedAppointments)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Return keyData = Keys.Delete OrElse MyBase.IsInputKey(keyData)
        End Function

        Public Function PerformAction(action As UltraDayViewAction) As Boolean
            ' Only DeleteSelectedAppointments and ExitEditMode do anything in this stub; every
            ' other action falls through and returns False. The library carries out its other
            ' actions too, such as moving the selection or the active day.
            Select Case action
                Case UltraDayViewAction.DeleteSelectedAppointments
                    If CalendarInfo.SelectedAppointments.Count = 0 Then Return False
                    Dim e As New BeforeAppointmentsDeletedEventArgs()
                    RaiseEvent BeforeAppointmentsDeleted(Me, e)
                    If e.Cancel Then Return False
                    For Each a In CalendarInfo.SelectedAppointments.ToList()
                        CalendarInfo.Appointments.Remove(a)
                    Next
                    RaiseEvent AfterAppointmentsDeleted(Me, EventArgs.Empty)
                    Return True
                Case UltraDayViewAction.ExitEditMode
                    If AppointmentEditor IsNot Nothing Then AppointmentEditor.ExitEditMode(True, True)
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' The shift and control arguments are ignored here, so a key action behaves as if no
        ''' modifier were held. The library uses them as the modifier state for actions that extend
        ''' a selection.
        ''' </summary>
        Public Function PerformKeyAction(action As UltraDayViewAction, shift As Boolean, control As Boolean) As Boolean
            Return PerformAction(action)
        End Function

        Protected Sub OnAppointmentEdited(a As Appointment)
            RaiseEvent AfterAppointmentEdited(Me, New AppointmentEventArgs(a))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_Tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
        Public Property AllDayEventAreaAppearance As AppearanceBase = New Appearance()
        Public Property EditAppearance As AppearanceBase = New Appearance()
        Public Property SelectedTimeSlotAppearance As AppearanceBase = New Appearance()
        Public Property SelectedVisibleDayAppearance As AppearanceBase = New Appearance()
    End Class

    ''' <summary>One or more months; a click selects days in the calendar info.</summary>
    Public Class UltraMonthViewMulti
        Inherits UltraScheduleControlBase

        Private m_FirstMonth As Date = New Date(Date.Today.Year, Date.Today.Month, 1)
        Private m_Anchor As Date?

        Public Property MonthDimensions As Size = New Size(1, 1)
        Public Property TrailingDaysVisible As Boolean = True
        ''' <summary>
        ''' MonthPopupVisible and WeekNumbersVisible are stored but unused in this stub: no month
        ''' popup opens and no week-number column is drawn, unlike the library's multi-month view.
        ''' </summary>
        Public Property MonthPopupVisible As Boolean
        Public Property WeekNumbersVisible As Boolean
        Public Property FirstMonth As Date
            Get
                Return m_FirstMonth
            End Get
            Set(value As Date)
                m_FirstMonth = New Date(value.Year, value.Month, 1)
                Invalidate()
                RaiseEvent VisibleMonthsChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Event VisibleMonthsChanged As EventHandler

        Public ReadOnly Property VisibleMonths As List(Of MonthViewMulti.VisibleMonth)
            Get
                Dim n = Math.Max(1, MonthDimensions.Width * MonthDimensions.Height)
                Return Enumerable.Range(0, n).Select(Function(i) New MonthViewMulti.VisibleMonth(New Month(CalendarInfo, m_FirstMonth.AddMonths(i).Year, m_FirstMonth.AddMonths(i).Month))).ToList()
            End Get
        End Property

        Private Function MonthRect(index As Integer) As Rectangle
            Dim cols = Math.Max(1, MonthDimensions.Width)
            Dim rows = Math.Max(1, MonthDimensions.Height)
            Dim w = ClientSize.Width \ cols
            Dim h = ClientSize.Height \ rows
            Return New Rectangle((index Mod cols) * w, (index \ cols) * h, w, h)
        End Function

        Private Function FirstCell(month As Date) As Date
            Return CalendarInfo.GetDateForFirstDayOfWeek(month)
        End Function

        Private Function CellRect(area As Rectangle, cell As Integer) As Rectangle
            Dim top = area.Y + 40
            Dim w = area.Width \ 7
            Dim h = Math.Max(1, (area.Height - 40) \ 6)
            Return New Rectangle(area.X + (cell Mod 7) * w, top + (cell \ 7) * h, w, h)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim months = VisibleMonths
            For i = 0 To months.Count - 1
                Dim area = MonthRect(i)
                Dim m = New Date(months(i).Month.YearNumber, months(i).Month.MonthNumber, 1)
                Dim title As New Rectangle(area.X, area.Y, area.Width, 20)
                g.FillRectangle(SystemBrushes.Control, title)
                TextRenderer.DrawText(g, m.ToString("MMMM yyyy"), Font, title, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                Dim first = FirstCell(m)
                For c = 0 To 6
                    Dim r = CellRect(area, c)
                    TextRenderer.DrawText(g, first.AddDays(c).ToString("ddd").Substring(0, 2), Font, New Rectangle(r.X, area.Y + 20, r.Width, 20), SystemColors.GrayText, TextFormatFlags.HorizontalCenter)
                Next
                For c = 0 To 41
                    Dim d = first.AddDays(c)
                    If d.Month <> m.Month AndAlso Not TrailingDaysVisible Then Continue For
                    Dim r = CellRect(area, c)
                    If CalendarInfo.SelectedDateRanges.Contains(d) Then g.FillRectangle(SystemBrushes.Highlight, r)
                    Dim bold = CalendarInfo.GetAppointmentsInRange(d, d.AddDays(1)).Count > 0
                    Using f As New Font(Font, If(bold, FontStyle.Bold, FontStyle.Regular))
                        Dim color = If(CalendarInfo.SelectedDateRanges.Contains(d), SystemColors.HighlightText, If(d.Month = m.Month, ForeColor, SystemColors.GrayText))
                        TextRenderer.DrawText(g, d.Day.ToString(), f, r, color, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                    End Using
                    If d = Date.Today Then g.DrawRectangle(Pens.Red, r.X, r.Y, r.Width - 1, r.Height - 1)
                Next
            Next
        End Sub

        Public Function GetDayFromPoint(point As Point) As Day
            Dim months = VisibleMonths
            For i = 0 To months.Count - 1
                Dim area = MonthRect(i)
                If Not area.Contains(point) Then Continue For
                Dim m = New Date(months(i).Month.YearNumber, months(i).Month.MonthNumber, 1)
                Dim first = FirstCell(m)
                For c = 0 To 41
                    If CellRect(area, c).Contains(point) Then Return CalendarInfo.GetDay(first.AddDays(c), True)
                Next
            Next
            Return Nothing
        End Function

        Public Function GetDayFromPoint(x As Integer, y As Integer) As Day
            Return GetDayFromPoint(New Point(x, y))
        End Function

        ''' <summary>Click selects a day (shift: a range); a click on the title moves a month.</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim area = MonthRect(0)
            ' Scrolling in this stub comes only from a left-button click in the left or right half
            ' of the first month's 20-pixel title, moving one month back or forward. The library's
            ' multi-month view has scroll buttons for this, which is what its scroll button
            ' appearances style; here those appearances do nothing.
            If e.Y < area.Y + 20 AndAlso area.Contains(e.Location) Then
                FirstMonth = If(e.X < area.X + area.Width \ 2, m_FirstMonth.AddMonths(-1), m_FirstMonth.AddMonths(1))
                Return
            End If
            Dim d = GetDayFromPoint(e.Location)
            If d Is Nothing Then Return
            If (ModifierKeys And Keys.Shift) <> 0 AndAlso m_Anchor.HasValue Then
                Dim a = If(d.Date < m_Anchor.Value, d.Date, m_Anchor.Value)
                Dim b = If(d.Date < m_Anchor.Value, m_Anchor.Value, d.Date)
                If (b - a).TotalDays + 1 > CalendarInfo.MaxSelectedDays AndAlso CalendarInfo.MaxSelectedDays > 0 Then b = a.AddDays(CalendarInfo.MaxSelectedDays - 1)
                CalendarInfo.SelectedDateRanges.Add(a, b, True)
            ElseIf (ModifierKeys And Keys.Control) <> 0 Then
                CalendarInfo.SelectedDateRanges.Add(d.Date)
            Else
                m_Anchor = d.Date
                CalendarInfo.SelectedDateRanges.Add(d.Date, d.Date, True)
            End If
            CalendarInfo.ActiveDay = d
        End Sub
        ''' <summary>
        ''' These appearances are only stored. OnPaint draws with fixed system brushes and colours.
        ''' </summary>
        Public Property MonthPopupAppearance As AppearanceBase = New Appearance()
        Public Property MonthScrollButtonAppearance As AppearanceBase = New Appearance()
        Public Property ScrollButtonAppearance As AppearanceBase = New Appearance()
        Public Property YearScrollButtonAppearance As AppearanceBase = New Appearance()
    End Class

    ''' <summary>One month in weeks, with the appointments of each day listed in its cell.</summary>
    Public Class UltraMonthViewSingle
        Inherits UltraMonthViewMulti
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim area = New Rectangle(0, 0, ClientSize.Width, ClientSize.Height)
            Dim first = CalendarInfo.GetDateForFirstDayOfWeek(FirstMonth)
            Dim w = area.Width \ 7
            Dim h = Math.Max(1, (area.Height - 40) \ 6)
            For c = 0 To 41
                Dim d = first.AddDays(c)
                Dim r As New Rectangle((c Mod 7) * w, 40 + (c \ 7) * h, w, h)
                Dim y = r.Y + 14
                For Each a In CalendarInfo.GetAppointmentsInRange(d, d.AddDays(1))
                    If y > r.Bottom - 12 Then Exit For
                    TextRenderer.DrawText(e.Graphics, a.Subject, Font, New Rectangle(r.X + 2, y, r.Width - 4, 12), ForeColor, TextFormatFlags.EndEllipsis)
                    y += 12
                Next
            Next
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti
    Public Class VisibleMonth
        Public Sub New(month As Month)
            Me.Month = month
        End Sub
        Public ReadOnly Property Month As Month
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
    Public Class AppointmentUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement, appointment As Appointment)
            MyBase.New(parent)
            Me.Appointment = appointment
        End Sub
        Public ReadOnly Property Appointment As Appointment
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinSchedule
    ''' <summary>The seven days of the active day's week, in time slots.</summary>
    Public Class UltraWeekView
        Inherits UltraDayView
        ''' <summary>
        ''' The week view here is the day view with the active day's week selected when the control
        ''' is created, which overwrites the calendar info's selected date ranges. It therefore
        ''' shows the week in time slots. The library's week view lays the days out as blocks
        ''' instead.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            Dim first = CalendarInfo.GetDateForFirstDayOfWeek(CalendarInfo.ActiveDay.Date)
            CalendarInfo.SelectedDateRanges.Add(first, first.AddDays(6), True)
            MyBase.OnCreateControl()
        End Sub
    End Class
End Namespace
