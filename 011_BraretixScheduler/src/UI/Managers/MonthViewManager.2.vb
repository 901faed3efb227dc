' Abstract base that links a multi-month calendar control to the scheduler application and shows
' special-day items as the calendar's day selection. Derived classes supply the MonthView control,
' Initialization, ShowItem and CreateNewItem. The Manual flag is shared by every selection method:
' each sets it while rewriting the selection and returns at once if it is already set, so a nested
' call changes nothing. Each selection pass suspends the parent's layout, walks every day of every
' visible month, and then resumes layout.
Imports System.Windows.Forms
Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Application.Main
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI.Items
Imports System.Data.SqlClient

Imports Infragistics.Win.UltraWinSchedule
Imports System.Runtime.InteropServices
Imports Braretix.Scheduler.Tool


Imports Braretix.Shared.Runtime
Imports Braretix.Scheduler.TaskItem
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Shared
Imports Braretix.Scheduler.UI.Property
Imports Braretix.Scheduler.TaskItem.wfrmManage
Imports Braretix.Scheduler.TaskItem.ItemInfo
Imports Braretix.Win.Controls
Imports Infragistics.Win
Imports Infragistics.Shared
Imports NLog
Imports Braretix.Scheduler.Utils
Imports System.Reflection


Namespace UI.Managers

    Public MustInherit Class MonthViewManager

        Implements IControlManager, IDisposable

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.UI)
        Public MustOverride Property MonthView As UltraMonthViewMulti
        Public Property DataInPage As DataInPage Implements IControlManager.DataInPage

        Private m_Disposed As Boolean
        Public Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

        ''' <summary>
        ''' Guard set by the selection methods while they change day selection. Because it is
        ''' public, outside code can also set it to block those methods.
        ''' </summary>
        Public Property Manual As Boolean = False
        Public Overridable Property Focused As Boolean Implements IControlManager.Focused
        ''' <summary>
        ''' Created in the constructor from the owning application.
        ''' </summary>
        Public Property SelectionDayAnalyser As DayCollectionAnalyser

        Private m_Functions As Dictionary(Of String, MethodInfo)
        Public Property Functions As Dictionary(Of String, MethodInfo)
            Get
                Return m_Functions
            End Get
            Protected Set(ByVal value As Dictionary(Of String, MethodInfo))
                m_Functions = value
            End Set
        End Property

#Region "Events"

#End Region


        ''' <summary>
        ''' The order matters here. Assigning Application calls Initialization before MonthView is
        ''' assigned, so overridden Initialization code runs before the control passed in here is
        ''' stored. The 2500 limit lets the selection methods mark that many days across all visible
        ''' months.
        ''' </summary>
        Public Sub New(ByVal owner As SchedulerApplication, ByVal value As UltraMonthViewMulti)
            Application = owner
            Me.MonthView = value
            SelectionDayAnalyser = New DayCollectionAnalyser(Me.Application)
            MonthView.CalendarInfo.MaxSelectedDays = 2500
        End Sub

        ''' <summary>
        ''' Builds each visible date from year, month and day number and asks the calendar for its
        ''' Day with create set to True, so no visible date is skipped. For visible January and
        ''' February 2024, 31 + 29 = 60 days are checked. The result is ordered by visible month,
        ''' then by day.
        ''' </summary>
        Protected Overridable Function GetSelectedDays() As List(Of Infragistics.Win.UltraWinSchedule.Day)

            Dim list As List(Of Infragistics.Win.UltraWinSchedule.Day) = New List(Of Infragistics.Win.UltraWinSchedule.Day)

            For Each month As MonthViewMulti.VisibleMonth In MonthView.VisibleMonths
                Dim m = month.Month
                For i = 1 To m.DaysInMonth
                    Dim itemDat = New DateTime(m.Year.YearNumber, m.MonthNumber, i)
                    Dim d As Infragistics.Win.UltraWinSchedule.Day = MonthView.CalendarInfo.GetDay(itemDat, True)
                    If d.Selected Then
                        list.Add(d)
                    End If
                Next
            Next

            Return list
        End Function

#Region "Select"

        ''' <summary>
        ''' Replaces the selection with the days of one item. A Reference item whose calendar entry
        ''' is not valid clears the selection instead. ClearSelectedDays is called before Manual is
        ''' set here, so its own guard does not stop it.
        ''' </summary>
        Protected Overridable Sub SetSelectionDays(ByVal item As SpecialDayEventItem)

            If Me.Manual Then Exit Sub
            If item Is Nothing Then Exit Sub

            If item.DataType = RecurringType.Reference Then
                If Not (Application.PlatForm.ContainsValidCalendarEntry(item.ReferenceIndex)) Then
                    Me.ClearSelectedDays()
                    Exit Sub
                End If
            End If

            Me.Manual = True
            LayoutLogic.SuspendLayout(MonthView.Parent)
            Try
                For Each month As MonthViewMulti.VisibleMonth In MonthView.VisibleMonths
                    Dim calendarMonth = month.Month
                    For i = 1 To calendarMonth.DaysInMonth
                        Dim itemDat = New DateTime(calendarMonth.Year.YearNumber, calendarMonth.MonthNumber, i)
                        Dim specialDay = MonthView.CalendarInfo.GetDay(itemDat, True)
                        ' Reference items take their days from the platform by ReferenceIndex.
                        ' Other items decide for themselves. Every day is set to True or False, so
                        ' any earlier selection is overwritten.
                        If item.DataType = RecurringType.Reference Then
                            specialDay.Selected = Me.Application.PlatForm.IsDaySelected(specialDay, item.ReferenceIndex)
                        Else
                            specialDay.Selected = item.IsDaySelected(specialDay)
                        End If
                    Next
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            LayoutLogic.ResumeLayout(MonthView.Parent)
            Me.Manual = False
        End Sub

        ''' <summary>
        ''' Uses GetDay with create set to False, so Day objects that were never created are skipped
        ''' rather than built. Only days that are selected are touched.
        ''' </summary>
        Public Sub ClearSelectedDays()

            If Manual Then Exit Sub
            Manual = True
            LayoutLogic.SuspendLayout(MonthView.Parent)
            For Each month As MonthViewMulti.VisibleMonth In MonthView.VisibleMonths
                For i = 1 To month.Month.DaysInMonth
                    Dim datItem As DateTime = New DateTime(month.Month.Year.YearNumber, month.Month.MonthNumber, i)
                    Dim day As Infragistics.Win.UltraWinSchedule.Day = MonthView.CalendarInfo.GetDay(datItem, False)
                    If day IsNot Nothing Then
                        If day.Selected Then day.Selected = False
                    End If
                Next
            Next
            LayoutLogic.ResumeLayout(MonthView.Parent)

            Me.Manual = False
        End Sub

        ''' <summary>
        ''' Selects the union of all items' days. For example, if one item marks Mondays and another
        ''' marks the 1st, a day is selected when either matches.
        ''' </summary>
        Public Overridable Sub SetSelectionDays(ByVal items As List(Of SpecialDayEventItem), calendars As Model.Data.Calendars)
            If Manual Then Exit Sub
            Manual = True
            LayoutLogic.SuspendLayout(MonthView.Parent)
            Try
                ' A null or empty list deselects every visible day.
                If items Is Nothing OrElse items.Count = 0 Then
                    For Each month As MonthViewMulti.VisibleMonth In MonthView.VisibleMonths
                        For i = 1 To month.Month.DaysInMonth
                            Dim datItem As DateTime = New DateTime(month.Month.Year.YearNumber, month.Month.MonthNumber, i)
                            Dim specialDay As Infragistics.Win.UltraWinSchedule.Day = MonthView.CalendarInfo.GetDay(datItem, True)
                            specialDay.Selected = False
                        Next
                    Next
                Else
                    For Each month As MonthViewMulti.VisibleMonth In MonthView.VisibleMonths
                        For i = 1 To month.Month.DaysInMonth
                            Dim datItem As DateTime = New DateTime(month.Month.Year.YearNumber, month.Month.MonthNumber, i)
                            Dim specialDay = MonthView.CalendarInfo.GetDay(datItem, True)
                            Dim selected As Boolean = False
                            For Each p As SpecialDayEventItem In items
                                ' Unlike the single-item overload, a Reference item with a
                                ' negative ReferenceIndex falls back to its own IsDaySelected. The
                                ' platform's entry validity is not checked here.
                                If p.DataType = RecurringType.Reference AndAlso p.ReferenceIndex >= 0 Then
                                    ' Or is used rather than OrElse, so every item is evaluated
                                    ' even after a match.
                                    selected = selected Or Me.Application.PlatForm.IsDaySelected(specialDay, p.ReferenceIndex)
                                Else
                                    selected = selected Or p.IsDaySelected(specialDay)
                                End If
                            Next
                            specialDay.Selected = selected
                        Next
                    Next
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            LayoutLogic.ResumeLayout(MonthView.Parent)

            Manual = False
        End Sub

        ''' <summary>
        ''' True only when the control is this manager's MonthView and the manager is marked as
        ''' focused.
        ''' </summary>
        Public Function IsControlOwner(ctrl As System.Windows.Forms.Control) As Boolean Implements IControlManager.IsControlOwner
            Return ctrl Is MonthView AndAlso Focused
        End Function

        Private Sub m_Application_PropertyChanged(sender As Object, e As PropertyChangedArgs) Handles m_Application.PropertyChanged
            Select Case e.PropertyName
            End Select
        End Sub

#End Region

#Region "Initialization"

        Protected MustOverride Sub Initialization()

        ''' <summary>
        ''' Each assignment of a non-null value runs Initialization again, not just the first one.
        ''' </summary>
        Public Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal value As SchedulerApplication)
                m_Application = value
                If value IsNot Nothing Then Initialization()
            End Set
        End Property

        ''' <summary>
        ''' Declared WithEvents so the PropertyChanged handler above is attached to whatever
        ''' application is assigned.
        ''' </summary>
        Private WithEvents m_Application As SchedulerApplication

#End Region

#Region "Implements ICommand"

        ''' <summary>
        ''' Always returns 0, whatever the calendar selection is.
        ''' </summary>
        Public Function SelectedItemsCount() As Integer Implements IControlManager.SelectedItemsCount
            Return 0
        End Function

        Public MustOverride Sub ShowItem(ByVal item As SpecialDayEventItem)
        Public MustOverride Sub CreateNewItem()

        ''' <summary>
        ''' The control is released only when disposing is True. Disposed is set in every case, so a
        ''' second call leaves the control alone.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Disposed Then
                If disposing Then
                    RunTime.Dispose(Me.MonthView)
                End If
            End If
            Disposed = True
        End Sub

        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Always reports NoError.
        ''' </summary>
        Public Overridable Function GetItemsStatus() As ItemStats Implements IControlManager.GetItemsStatus
            Return ItemStats.NoError
        End Function

#End Region

    End Class

End Namespace
