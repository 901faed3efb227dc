' Stand-in for Infragistics.Win.UltraWinSchedule (the commercial Infragistics schedule controls):
' the called members only. The calendar info holds the appointments and the selected days; the
' day view draws the selected days in time slots with their appointments, the month views show
' months (days with appointments in bold) and select days.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

#Region "Enumerations"
    ''' <summary>The days of the week, numbered as System.DayOfWeek.</summary>
    Public Enum DayOfWeekEnum
        Sunday
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
    End Enum
    Public Enum MonthEnum
        January = 1
        February
        March
        April
        May
        June
        July
        August
        September
        October
        November
        December
    End Enum
    Public Enum ViewStyle
        [Default]
        Standard
        Office2003
        Office2007
        MicrosoftOutlook2003
        Office2010
    End Enum
    Public Enum TimeSlotInterval
        OneMinute = 1
        TwoMinutes = 2
        FiveMinutes = 5
        SixMinutes = 6
        TenMinutes = 10
        FifteenMinutes = 15
        ThirtyMinutes = 30
        SixtyMinutes = 60
    End Enum
    Public Enum TimeSlotDescriptorLabelStyle
        [Default]
        ShowStart
        ShowStartAndEnd
        ShowOnlyAM_PM
        TwentyFourHour
        TwelveHourHalfDay
    End Enum
    Public Enum UltraDayViewAction
        None
        ExitEditMode
        EnterEditMode
        BeginEditMode
        DeleteSelectedAppointments
        FirstTimeSlotOfDay
        LastTimeSlotOfDay
        NextTimeSlot
        PreviousTimeSlot
    End Enum
    Public Enum UltraCalendarAction
        None
    End Enum
#End Region

#Region "Appointments"
    ''' <summary>An appointment: a subject over a span of time.</summary>
    Public Class Appointment
        Inherits KeyedSubObjectBase
        Friend m_Info As UltraCalendarInfo
        Public Sub New()
        End Sub
        Public Sub New(startDateTime As Date, endDateTime As Date)
            Me.StartDateTime = startDateTime
            Me.EndDateTime = endDateTime
        End Sub
        Public Overridable Property StartDateTime As Date
        Public Overridable Property EndDateTime As Date
        Public Overridable Property Subject As String
        Public Property Description As String
        Public Property Location As String
        Public Property AllDayEvent As Boolean
        Public Property Locked As Boolean
        Public Property Visible As Boolean = True
        Public Property BarColor As Color
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property OwnerKey As String
        Public Property DataKey As Object
        Public ReadOnly Property CalendarInfo As UltraCalendarInfo
            Get
                Return m_Info
            End Get
        End Property
        Public Property IsSelected As Boolean
            Get
                Return m_Info IsNot Nothing AndAlso m_Info.SelectedAppointments.Contains(Me)
            End Get
            Set(value As Boolean)
                If m_Info Is Nothing Then Return
                If value AndAlso Not m_Info.SelectedAppointments.Contains(Me) Then m_Info.SelectedAppointments.Add(Me)
                If Not value Then m_Info.SelectedAppointments.Remove(Me)
            End Set
        End Property
        Public ReadOnly Property Duration As TimeSpan
            Get
                Return EndDateTime - StartDateTime
            End Get
        End Property
        Friend Function Overlaps(start As Date, [end] As Date) As Boolean
            If AllDayEvent Then Return StartDateTime.Date < [end] AndAlso EndDateTime.Date.AddDays(1) > start
            Return StartDateTime < [end] AndAlso EndDateTime > start OrElse (StartDateTime = EndDateTime AndAlso StartDateTime >= start AndAlso StartDateTime < [end])
        End Function
        ' The day the appointment starts; setting it moves the appointment to that day, keeping its times.
        Public Property Day As Day
            Get
                Return If(m_Info Is Nothing, Nothing, m_Info.GetDay(StartDateTime, True))
            End Get
            Set(value As Day)
                Dim shift = value.Date - StartDateTime.Date
                StartDateTime = StartDateTime.Add(shift)
                EndDateTime = EndDateTime.Add(shift)
            End Set
        End Property
        ''' <summary>
        ''' Only StartDateTime, EndDateTime and Subject go through serialization in this stub, so
        ''' every other property of a restored appointment comes back at its default. The
        ''' Infragistics appointment serializes more of its properties.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            StartDateTime = info.GetDateTime("StartDateTime")
            EndDateTime = info.GetDateTime("EndDateTime")
            Subject = info.GetString("Subject")
        End Sub
        Protected Overridable Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            info.AddValue("StartDateTime", StartDateTime)
            info.AddValue("EndDateTime", EndDateTime)
            info.AddValue("Subject", Subject)
        End Sub
    End Class

    Public Class AppointmentsCollection
        Inherits KeyedSubObjectsCollectionBase(Of Appointment)
        Private ReadOnly m_Info As UltraCalendarInfo
        Friend Sub New(info As UltraCalendarInfo)
            m_Info = info
        End Sub
        Public Overloads Function Add(startDateTime As Date, subject As String) As Appointment
            Return Add(startDateTime, startDateTime, subject)
        End Function
        Public Overloads Function Add(startDateTime As Date, endDateTime As Date, subject As String) As Appointment
            Dim a As New Appointment(startDateTime, endDateTime) With {.Subject = subject}
            Add(a)
            Return a
        End Function
        Public Overloads Function Add(appointment As Appointment) As Appointment
            MyBase.Add(appointment)
            Return appointment
        End Function
        Public Shadows Function GetEnumerator() As AppointmentEnumerator
            Return New AppointmentEnumerator(Me)
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As Appointment)
            item.m_Info = m_Info
            MyBase.InsertItem(index, item)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item = Me(index)
            Dim e As New CancelableAppointmentEventArgs(item)
            If m_Info IsNot Nothing Then m_Info.OnBeforeAppointmentRemoved(e)
            If e.Cancel Then Return
            MyBase.RemoveItem(index)
        End Sub
        Protected Overrides Sub OnItemAdded(item As Appointment)
            If m_Info IsNot Nothing Then m_Info.OnAfterAppointmentAdded(item)
        End Sub
        Protected Overrides Sub OnItemRemoved(item As Appointment)
            If m_Info IsNot Nothing Then m_Info.OnAfterAppointmentRemoved(item)
        End Sub
    End Class

    ''' <summary>The appointments found in a span of time (read only).</summary>
    Public Class AppointmentsSubsetCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of Appointment)
        Friend Sub New(items As IEnumerable(Of Appointment))
            MyBase.New(items.ToList())
        End Sub
        Public Shadows Function GetEnumerator() As AppointmentSubsetEnumerator
            Return New AppointmentSubsetEnumerator(Me)
        End Function
        ''' <summary>Empties the subset (the appointments stay in the calendar info).</summary>
        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    ''' <summary>Walks a list of appointments (over a copy, so the list may change meanwhile).</summary>
    Public Class AppointmentEnumerator
        Implements IEnumerator
        Private ReadOnly m_Items As List(Of Appointment)
        Private m_Index As Integer = -1
        Friend Sub New(items As IEnumerable(Of Appointment))
            m_Items = items.ToList()
        End Sub
        Public ReadOnly Property Current As Appointment
            Get
                Return m_Items(m_Index)
            End Get
        End Property
        Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            m_Index += 1
            Return m_Index < m_Items.Count
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            m_Index = -1
        End Sub
    End Class

    Public Class AppointmentSubsetEnumerator
        Inherits AppointmentEnumerator
        Friend Sub New(items As IEnumerable(Of Appointment))
            MyBase.New(items)
        End Sub
    End Class

    ''' <summary>Walks a list of holidays.</summary>
    Public Class HolidayEnumerator
        Implements IEnumerator
        Private ReadOnly m_Items As List(Of Holiday)
        Private m_Index As Integer = -1
        Friend Sub New(items As IEnumerable(Of Holiday))
            m_Items = items.ToList()
        End Sub
        Public ReadOnly Property Current As Holiday
            Get
                Return m_Items(m_Index)
            End Get
        End Property
        Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            m_Index += 1
            Return m_Index < m_Items.Count
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            m_Index = -1
        End Sub
    End Class

    Public Class SelectedAppointmentsCollection
        Inherits System.Collections.ObjectModel.Collection(Of Appointment)
        Private ReadOnly m_Info As UltraCalendarInfo
        Friend Sub New(info As UltraCalendarInfo)
            m_Info = info
        End Sub
        Public Sub AddRange(items As IEnumerable(Of Appointment))
            For Each i In items : Add(i) : Next
        End Sub
        Public ReadOnly Property All As Object()
            Get
                Return Me.Cast(Of Object).ToArray()
            End Get
        End Property
        Public Shadows Function GetEnumerator() As AppointmentEnumerator
            Return New AppointmentEnumerator(Me)
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As Appointment)
            MyBase.InsertItem(index, item)
            m_Info.OnAfterSelectedAppointmentsChange()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            m_Info.OnAfterSelectedAppointmentsChange()
        End Sub
        Protected Overrides Sub ClearItems()
            If Count = 0 Then Return
            MyBase.ClearItems()
            m_Info.OnAfterSelectedAppointmentsChange()
        End Sub
    End Class

    Public Class Holiday
        Inherits KeyedSubObjectBase
        Public Sub New()
        End Sub
        Public Sub New(startDate As Date, subject As String)
            Me.StartDate = startDate
            Me.EndDate = startDate
            Me.Subject = subject
        End Sub
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property Subject As String
        Public Property Description As String
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Name As String
        Public ReadOnly Property Day As Day
            Get
                ' The day comes from a fresh UltraCalendarInfo made for this call, not from any
                ' info that holds the holiday. Its Appointments, Selected and Activated therefore
                ' see an empty, separate calendar. In Infragistics the holiday's day belongs to
                ' its own calendar info.
                Return New UltraCalendarInfo().GetDay(StartDate, True)
            End Get
        End Property
    End Class

    Public Class HolidaysCollection
        Inherits KeyedSubObjectsCollectionBase(Of Holiday)
        Public Shadows Function GetEnumerator() As HolidayEnumerator
            Return New HolidayEnumerator(Me)
        End Function
        Public Overloads Function Add(startDate As Date, subject As String) As Holiday
            Dim h As New Holiday(startDate, subject)
            Add(h)
            Return h
        End Function
    End Class

    Public Class Owner
        Inherits KeyedSubObjectBase
        Public Property Name As String
    End Class
#End Region

#Region "Days and months"
    ''' <summary>A day of the calendar.</summary>
    Public Class Day
        Friend ReadOnly m_Info As UltraCalendarInfo
        Friend Sub New(info As UltraCalendarInfo, [date] As Date)
            m_Info = info
            Me.Date = [date].Date
        End Sub
        Public ReadOnly Property [Date] As Date
        Public ReadOnly Property DayOfWeek As DayOfWeekInfo
            Get
                Return New DayOfWeekInfo(CType(Me.Date.DayOfWeek, DayOfWeekEnum))
            End Get
        End Property
        Public ReadOnly Property DayNumber As Integer
            Get
                Return Me.Date.Day
            End Get
        End Property
        Public ReadOnly Property Month As Month
            Get
                Return New Month(m_Info, Me.Date.Year, Me.Date.Month)
            End Get
        End Property
        ''' <summary>The appointments touching this day.</summary>
        Public ReadOnly Property Appointments As AppointmentsSubsetCollection
            Get
                Return m_Info.GetAppointmentsInRange(Me.Date, Me.Date.AddDays(1))
            End Get
        End Property
        Public ReadOnly Property Holidays As List(Of Holiday)
            Get
                Return m_Info.Holidays.Where(Function(h) h.StartDate.Date <= Me.Date AndAlso h.EndDate.Date >= Me.Date).ToList()
            End Get
        End Property
        Public Property Selected As Boolean
            Get
                Return m_Info.SelectedDateRanges.Contains(Me.Date)
            End Get
            Set(value As Boolean)
                If value Then m_Info.SelectedDateRanges.Add(Me.Date) Else m_Info.SelectedDateRanges.Remove(Me.Date)
            End Set
        End Property
        Public Property Activated As Boolean
            Get
                Return m_Info.ActiveDay IsNot Nothing AndAlso m_Info.ActiveDay.Date = Me.Date
            End Get
            Set(value As Boolean)
                If value Then m_Info.ActiveDay = Me
            End Set
        End Property
        Public ReadOnly Property IsWorkDay As Boolean
            Get
                Return Me.Date.DayOfWeek <> System.DayOfWeek.Saturday AndAlso Me.Date.DayOfWeek <> System.DayOfWeek.Sunday
            End Get
        End Property
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim d = TryCast(obj, Day)
            Return d IsNot Nothing AndAlso d.Date = Me.Date
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return Me.Date.GetHashCode()
        End Function
        Public Overrides Function ToString() As String
            Return Me.Date.ToShortDateString()
        End Function
        Public ReadOnly Property Week As Week
            Get
                Return New Week(m_Info, m_Info.GetDateForFirstDayOfWeek(Me.Date))
            End Get
        End Property
    End Class

    ''' <summary>A day of the week, as a calendar object.</summary>
    ' Infragistics calls this class DayOfWeek; here it has another name so that DayOfWeek stays
    ' System.DayOfWeek in the files that import this namespace.
    Public Class DayOfWeekInfo
        Friend Sub New(day As DayOfWeekEnum)
            DayOfTheWeek = day
        End Sub
        Public ReadOnly Property DayOfTheWeek As DayOfWeekEnum
        Public Overrides Function ToString() As String
            Return DayOfTheWeek.ToString()
        End Function
    End Class

    Public Class Month
        Private ReadOnly m_Info As UltraCalendarInfo
        Friend Sub New(info As UltraCalendarInfo, year As Integer, month As Integer)
            m_Info = info
            Me.YearNumber = year
            Me.MonthNumber = month
        End Sub
        Public ReadOnly Property MonthNumber As Integer
        Public ReadOnly Property YearNumber As Integer
        Public ReadOnly Property FirstDay As Day
            Get
                Return m_Info.GetDay(New Date(YearNumber, MonthNumber, 1), True)
            End Get
        End Property
        Public ReadOnly Property LastDay As Day
            Get
                Return m_Info.GetDay(New Date(YearNumber, MonthNumber, Date.DaysInMonth(YearNumber, MonthNumber)), True)
            End Get
        End Property
        Public ReadOnly Property DaysInMonth As Integer
            Get
                Return Date.DaysInMonth(YearNumber, MonthNumber)
            End Get
        End Property
        Public ReadOnly Property Days As List(Of Day)
            Get
                Return Enumerable.Range(1, DaysInMonth).Select(Function(d) m_Info.GetDay(New Date(YearNumber, MonthNumber, d), True)).ToList()
            End Get
        End Property
        Public ReadOnly Property LongDescription As String
            Get
                Return New Date(YearNumber, MonthNumber, 1).ToString("MMMM yyyy")
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return LongDescription
        End Function
        Public ReadOnly Property Year As Year
            Get
                Return New Year(m_Info, YearNumber)
            End Get
        End Property
    End Class

    Public Class VisibleDay
        Implements ISelectableItem
        Public Sub New(day As Day)
            Me.Day = day
        End Sub
        Public ReadOnly Property Day As Day
        Public ReadOnly Property [Date] As Date
            Get
                Return Day.Date
            End Get
        End Property
    End Class


    ''' <summary>The selected days, kept as a sorted set of dates.</summary>
    Public Class DateRange
        Public Sub New(startDate As Date, endDate As Date)
            Me.StartDate = startDate
            Me.EndDate = endDate
        End Sub
        Public ReadOnly Property StartDate As Date
        Public ReadOnly Property EndDate As Date
    End Class

    Public Class SelectedDateRange
        Inherits DateRange
        Public Sub New(startDate As Date, endDate As Date)
            MyBase.New(startDate, endDate)
        End Sub
        ' The range's first and last days (their dates; the range knows no calendar info).
        Public ReadOnly Property FirstDay As Day
            Get
                ' The day is built with no calendar info, so any member of it that reads m_Info
                ' (Appointments, Holidays, Selected, Activated, Month, Week) throws a
                ' NullReferenceException in this stub. Only Date, DayNumber, DayOfWeek and
                ' IsWorkDay work. The Infragistics range returns days of its calendar info.
                Return New Day(Nothing, StartDate)
            End Get
        End Property
        Public ReadOnly Property LastDay As Day
            Get
                Return New Day(Nothing, EndDate)
            End Get
        End Property
    End Class

    Public Class SelectedDateRanges
        Implements IEnumerable
        Private ReadOnly m_Info As UltraCalendarInfo
        Private ReadOnly m_Dates As New SortedSet(Of Date)
        Friend Sub New(info As UltraCalendarInfo)
            m_Info = info
        End Sub
        Public Sub Add([date] As Date)
            Add([date], [date])
        End Sub
        Public Sub Add(startDate As Date, endDate As Date)
            Dim e As New CancelEventArgs()
            m_Info.OnBeforeSelectedDateRangeChange(e)
            If e.Cancel Then Return
            Dim d = startDate.Date
            While d <= endDate.Date
                m_Dates.Add(d)
                d = d.AddDays(1)
            End While
            m_Info.OnAfterSelectedDateRangeChange()
        End Sub
        Public Sub Add(startDate As Date, endDate As Date, clearExisting As Boolean)
            If clearExisting Then m_Dates.Clear()
            Add(startDate, endDate)
        End Sub
        Public Sub Remove([date] As Date)
            If m_Dates.Remove([date].Date) Then m_Info.OnAfterSelectedDateRangeChange()
        End Sub
        Public Sub Clear()
            If m_Dates.Count = 0 Then Return
            Dim e As New CancelEventArgs()
            m_Info.OnBeforeSelectedDateRangeChange(e)
            If e.Cancel Then Return
            m_Dates.Clear()
            m_Info.OnAfterSelectedDateRangeChange()
        End Sub
        Public Function Contains([date] As Date) As Boolean
            Return m_Dates.Contains([date].Date)
        End Function
        Public ReadOnly Property SelectedDaysCount As Integer
            Get
                Return m_Dates.Count
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return m_Dates.Count
            End Get
        End Property
        Public ReadOnly Property Dates As List(Of Date)
            Get
                Return m_Dates.ToList()
            End Get
        End Property
        ' The selected days as ranges of consecutive days.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim r As New List(Of SelectedDateRange)
            Dim start As Date? = Nothing, last As Date = Date.MinValue
            For Each d In m_Dates
                If start.HasValue AndAlso d <> last.AddDays(1) Then
                    r.Add(New SelectedDateRange(start.Value, last))
                    start = Nothing
                End If
                If Not start.HasValue Then start = d
                last = d
            Next
            If start.HasValue Then r.Add(New SelectedDateRange(start.Value, last))
            Return r.GetEnumerator()
        End Function
    End Class
#End Region

#Region "Events"
    Public Class AppointmentEventArgs
        Inherits EventArgs
        Public Sub New(appointment As Appointment)
            Me.Appointment = appointment
        End Sub
        Public ReadOnly Property Appointment As Appointment
    End Class
    Public Delegate Sub AppointmentEventHandler(sender As Object, e As AppointmentEventArgs)

    Public Class CancelableAppointmentEventArgs
        Inherits CancelEventArgs
        Public Sub New(appointment As Appointment)
            Me.Appointment = appointment
        End Sub
        Public ReadOnly Property Appointment As Appointment
    End Class
    Public Delegate Sub CancelableAppointmentEventHandler(sender As Object, e As CancelableAppointmentEventArgs)

    Public Class BeforeAppointmentsDeletedEventArgs
        Inherits CancelEventArgs
        Public Property DisplayPromptMsg As Boolean = True
    End Class
    Public Delegate Sub BeforeAppointmentsDeletedEventHandler(sender As Object, e As BeforeAppointmentsDeletedEventArgs)

    Public Class AfterAppointmentsMovedEventArgs
        Inherits EventArgs
        Public Sub New(appointments As Appointment())
            Me.Appointments = appointments
        End Sub
        Public ReadOnly Property Appointments As Appointment()
    End Class
    Public Delegate Sub AfterAppointmentsMovedEventHandler(sender As Object, e As AfterAppointmentsMovedEventArgs)

    Public Class DisplayAppointmentDialogEventArgs
        Inherits CancelEventArgs
        Public Sub New(appointment As Appointment, isExistingAppointment As Boolean)
            Me.Appointment = appointment
            Me.IsExistingAppointment = isExistingAppointment
        End Sub
        Public ReadOnly Property Appointment As Appointment
        Public ReadOnly Property IsExistingAppointment As Boolean
    End Class
    Public Delegate Sub DisplayAppointmentDialogEventHandler(sender As Object, e As DisplayAppointmentDialogEventArgs)

    Public Class ErrorEventArgs
        Inherits EventArgs
        Public Property ErrorText As String
        Public Property DisplayErrorMessage As Boolean
    End Class
    Public Delegate Sub ErrorEventHandler(sender As Object, e As ErrorEventArgs)
    Public Class AppointmentDataErrorEventArgs
        Inherits ErrorEventArgs
        Public Property ShowMessageBox As Boolean
    End Class
    Public Delegate Sub AppointmentDataErrorEventHandler(sender As Object, e As AppointmentDataErrorEventArgs)
    Public Class OwnerDataErrorEventArgs
        Inherits ErrorEventArgs
        Public Property ShowMessageBox As Boolean
    End Class
    Public Delegate Sub OwnerDataErrorEventHandler(sender As Object, e As OwnerDataErrorEventArgs)
    Public Class ProjectDataErrorEventArgs
        Inherits ErrorEventArgs
        Public Property ShowMessageBox As Boolean
    End Class
    Public Delegate Sub ProjectDataErrorHandler(sender As Object, e As ProjectDataErrorEventArgs)
    Public Class TaskDataErrorEventArgs
        Inherits ErrorEventArgs
        Public Property ShowMessageBox As Boolean
    End Class
    Public Delegate Sub TaskDataErrorHandler(sender As Object, e As TaskDataErrorEventArgs)

    Public Class BeforeSelectedDateRangeChangeEventArgs
        Inherits CancelEventArgs
    End Class
    Public Delegate Sub BeforeSelectedDateRangeChangeEventHandler(sender As Object, e As BeforeSelectedDateRangeChangeEventArgs)

    Public Class BeforeSelectedHolidaysEventArgs
        Inherits CancelEventArgs
        Public Property NewSelectedHolidays As New List(Of Holiday)
    End Class
    Public Delegate Sub BeforeSelectedHolidaysChangeEventHandler(sender As Object, e As BeforeSelectedHolidaysEventArgs)
#End Region

#Region "Calendar info and look"
    Public Class DataBindings
        Public Property BindingContextControl As Control
        Public Property DataSource As Object
        Public Property DataMember As String
    End Class

    ''' <summary>The appointments, holidays and selected days the schedule controls share.</summary>
    Public Class UltraCalendarInfo
        Inherits Component
        Private m_ActiveDay As Day

        Public Sub New()
            Appointments = New AppointmentsCollection(Me)
            SelectedAppointments = New SelectedAppointmentsCollection(Me)
            SelectedDateRanges = New SelectedDateRanges(Me)
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Appointments As AppointmentsCollection
        Public ReadOnly Property SelectedAppointments As SelectedAppointmentsCollection
        Public ReadOnly Property SelectedDateRanges As SelectedDateRanges
        Public ReadOnly Property Holidays As New HolidaysCollection()
        Public ReadOnly Property Owners As New KeyedSubObjectsCollectionBase(Of Owner)
        ''' <summary>
        ''' Nothing in this stub reads MaxSelectedDays, so SelectedDateRanges.Add selects every day
        ''' of the span however long it is. Infragistics keeps the selection within this many days.
        ''' </summary>
        Public Property MaxSelectedDays As Integer = 7
        Public Property FirstDayOfWeek As System.DayOfWeek = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek
        Public Property AllowAllDayEvents As Boolean = True
        Public Property AllowRecurringAppointments As Boolean
        ''' <summary>
        ''' Both data bindings only hold what is set on them: no appointments or owners are ever
        ''' read from DataSource in this stub. Infragistics fills Appointments and Owners from the
        ''' bound data.
        ''' </summary>
        Public Property DataBindingsForAppointments As New DataBindings()
        Public Property DataBindingsForOwners As New DataBindings()
        Public Property MinDate As Date = New Date(1900, 1, 1)
        Public Property MaxDate As Date = New Date(2100, 12, 31)

        Public Event AfterAppointmentAdded As AppointmentEventHandler
        Public Event BeforeAppointmentRemoved As CancelableAppointmentEventHandler
        Public Event AfterAppointmentRemoved As EventHandler
        Public Event AfterSelectedAppointmentsChange As EventHandler
        Public Event BeforeDisplayAppointmentDialog As DisplayAppointmentDialogEventHandler
        Public Event BeforeSelectedDateRangeChange As BeforeSelectedDateRangeChangeEventHandler
        Public Event AfterSelectedDateRangeChange As EventHandler
        Public Event BeforeSelectedHolidaysChange As BeforeSelectedHolidaysChangeEventHandler
        Public Event AfterActiveDayChanged As EventHandler
        Public Event AppointmentDataError As AppointmentDataErrorEventHandler
        Public Event OwnerDataError As OwnerDataErrorEventHandler
        Public Event ProjectDataError As ProjectDataErrorHandler
        Public Event TaskDataError As TaskDataErrorHandler
        Friend Event Changed As EventHandler

        Public Property ActiveDay As Day
            Get
                If m_ActiveDay Is Nothing Then m_ActiveDay = GetDay(Date.Today, True)
                Return m_ActiveDay
            End Get
            Set(value As Day)
                m_ActiveDay = value
                RaiseEvent AfterActiveDayChanged(Me, EventArgs.Empty)
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' Each call returns a new Day, equal to others of the same date only through Equals, and
        ''' createIfNotExists is ignored. Infragistics keeps one Day object per date and returns
        ''' Nothing when the day does not yet exist and createIfNotExists is False. For example,
        ''' GetDay(d, True) Is GetDay(d, True) is False here.
        ''' </summary>
        Public Function GetDay([date] As Date, createIfNotExists As Boolean) As Day
            Return New Day(Me, [date])
        End Function

        Public Function GetDateForFirstDayOfWeek([date] As Date) As Date
            Dim d = [date].Date
            While d.DayOfWeek <> FirstDayOfWeek
                d = d.AddDays(-1)
            End While
            Return d
        End Function

        ''' <summary>The appointments that touch the span, by start time.</summary>
        Public Function GetAppointmentsInRange(startDate As Date, endDate As Date) As AppointmentsSubsetCollection
            If endDate <= startDate Then endDate = startDate.Date.AddDays(1)
            Return New AppointmentsSubsetCollection(Appointments.Where(Function(a) a.Overlaps(startDate, endDate)).OrderBy(Function(a) a.StartDateTime))
        End Function

        Public Function IsDaySelected([date] As Date) As Boolean
            Return SelectedDateRanges.Contains([date])
        End Function

        Friend Sub OnAfterAppointmentAdded(a As Appointment)
            RaiseEvent AfterAppointmentAdded(Me, New AppointmentEventArgs(a))
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Friend Sub OnBeforeAppointmentRemoved(e As CancelableAppointmentEventArgs)
            RaiseEvent BeforeAppointmentRemoved(Me, e)
        End Sub
        Friend Sub OnAfterAppointmentRemoved(a As Appointment)
            SelectedAppointments.Remove(a)
            RaiseEvent AfterAppointmentRemoved(Me, EventArgs.Empty)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Friend Sub OnAfterSelectedAppointmentsChange()
            RaiseEvent AfterSelectedAppointmentsChange(Me, EventArgs.Empty)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Friend Sub OnBeforeSelectedDateRangeChange(e As CancelEventArgs)
            Dim args As New BeforeSelectedDateRangeChangeEventArgs()
            RaiseEvent BeforeSelectedDateRangeChange(Me, args)
            e.Cancel = args.Cancel
        End Sub
        Friend Sub OnAfterSelectedDateRangeChange()
            RaiseEvent AfterSelectedDateRangeChange(Me, EventArgs.Empty)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Friend Function OnBeforeDisplayAppointmentDialog(a As Appointment, existing As Boolean) As Boolean
            Dim e As New DisplayAppointmentDialogEventArgs(a, existing)
            RaiseEvent BeforeDisplayAppointmentDialog(Me, e)
            Return Not e.Cancel
        End Function
    End Class

    Public Class UltraCalendarLook
        Inherits Component
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public Property ViewStyle As ViewStyle
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property AppointmentAppearance As AppearanceBase = New Appearance()
        Public Property DayAppearance As AppearanceBase = New Appearance()
        Public Property HolidayAppearance As AppearanceBase = New Appearance()
        Public Property SelectedAppointmentAppearance As AppearanceBase = New Appearance()
        Public Property TodayAppearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        Public Property DayHeaderAppearance As AppearanceBase = New Appearance()
    End Class

    ''' <summary>A schedule control bound to a calendar info, repainted when it changes.</summary>
    Public MustInherit Class UltraScheduleControlBase
        Inherits Control
        Implements ISupportInitialize
        Private m_Info As UltraCalendarInfo
        Protected Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
        End Sub
        Public Property CalendarInfo As UltraCalendarInfo
            Get
                If m_Info Is Nothing Then Me.CalendarInfo = New UltraCalendarInfo()
                Return m_Info
            End Get
            Set(value As UltraCalendarInfo)
                If m_Info IsNot Nothing Then RemoveHandler m_Info.Changed, AddressOf InfoChanged
                m_Info = value
                If value IsNot Nothing Then AddHandler value.Changed, AddressOf InfoChanged
                Invalidate()
            End Set
        End Property
        Public Property CalendarLook As UltraCalendarLook
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property BorderStyle As UIElementBorderStyle
        Public Property UseAppStyling As Boolean
        Public Property CreationFilter As IUIElementCreationFilter
        Public Property DrawFilter As IUIElementDrawFilter
        Private Sub InfoChanged(sender As Object, e As EventArgs)
            OnCalendarInfoChanged()
            Invalidate()
        End Sub
        Protected Overridable Sub OnCalendarInfoChanged()
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
#End Region

End Namespace

Namespace Infragistics.Win.UltraWinSchedule
    Public Class Week
        Friend Sub New(info As UltraCalendarInfo, firstDate As Date)
            Me.CalendarInfo = info
            Me.FirstDate = firstDate
        End Sub
        Public ReadOnly Property CalendarInfo As UltraCalendarInfo
        Public ReadOnly Property FirstDate As Date
        Public ReadOnly Property LastDate As Date
            Get
                Return FirstDate.AddDays(6)
            End Get
        End Property
        ''' <summary>The week of the year, counted with the calendar's first day of week.</summary>
        Public ReadOnly Property WeekNumber As Integer
            Get
                Return Globalization.CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(FirstDate.AddDays(3), Globalization.CalendarWeekRule.FirstFourDayWeek, CalendarInfo.FirstDayOfWeek)
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return WeekNumber.ToString()
        End Function
    End Class

    Public Class Year
        Friend Sub New(info As UltraCalendarInfo, yearNumber As Integer)
            Me.CalendarInfo = info
            Me.YearNumber = yearNumber
        End Sub
        Public ReadOnly Property CalendarInfo As UltraCalendarInfo
        Public ReadOnly Property YearNumber As Integer
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim y = TryCast(obj, Year)
            Return y IsNot Nothing AndAlso y.YearNumber = YearNumber
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return YearNumber
        End Function
        Public Overrides Function ToString() As String
            Return YearNumber.ToString()
        End Function
    End Class
End Namespace
