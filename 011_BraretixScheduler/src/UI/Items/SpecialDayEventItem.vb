' Holds one special-day rule for the scheduler as a list-view row, along with the appointments
' attached to it. DataType selects the kind of rule: a day/month/year date, a date range, a
' week-and-weekday pattern, or a reference to another calendar. Every rule setter goes through
' OnPropertyChanging, which asks Tool.RunTime whether the change took and then calls
' OnPrpertyChanged to refresh the row's sub-items and raise PropertyChanged. The Is...Selected
' functions test a schedule Day against the rule. SetDateStatus combines today's match, the rule's
' validity and the appointment status into ItemStats flags and can paint the row through
' OnlineUpdate. IsSameItem and Copy both work on the per-type subset of properties.
Imports Infragistics.Win.UltraWinListView
Imports Braretix.Shared.Collections
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.Model.Events

Namespace UI.Items
    Public Class SpecialDayEventItem
        Inherits UltraListViewItem

        ''' <summary>
        ''' Raised after an accepted rule change and whenever an appointment is inserted into or
        ''' removed from the list. The args always carry this item and the tag "ListViewItem".
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)

#Region "Members"
        ''' <summary>
        ''' Declared WithEvents so that the list's Inserted and Removed events reach
        ''' AppointmentsChanged. Callers edit this same instance through the Appointments property.
        ''' </summary>
        Private WithEvents m_Appointments As New PowerList(Of DCAppointment)
        Private m_Application As SchedulerApplication
        Private m_DataType As Model.Enums.RecurringType
        ''' <summary>
        ''' Each rule field starts as its Any member, which the selection tests treat as matching
        ''' every value.
        ''' </summary>
        Private m_Day As StaticDayMenu = StaticDayMenu.Any

        Private m_Month As StaticMonthMenu = StaticMonthMenu.Any
        Private m_Year As StaticYearMenu = StaticYearMenu.Any

        Private m_Week As StaticWeekMenu = StaticWeekMenu.Any
        Private m_WeekDay As StaticWeekDayMenu = StaticWeekDayMenu.Any
        Private m_DateRangeDayStart As StaticDayMenu = StaticDayMenu.Any
        Private m_DateRangeDayEnd As StaticDayMenu = StaticDayMenu.Any
        Private m_DateRangeMonthStart As StaticMonthMenu = StaticMonthMenu.Any
        Private m_DateRangeMonthEnd As StaticMonthMenu = StaticMonthMenu.Any
        Private m_DateRangeYearStart As StaticYearMenu = StaticYearMenu.Any
        Private m_DateRangeYearEnd As StaticYearMenu = StaticYearMenu.Any

        ''' <summary>
        ''' Default priority for a new item. A Priority change raises no event and does not touch
        ''' the row.
        ''' </summary>
        Private m_Priority As Int32 = 16
        Private m_Name As String = String.Empty
        Private m_ID As Integer
        ''' <summary>
        ''' Shared by every SpecialDayEventItem, so IDs keep counting across all items created in
        ''' the process.
        ''' </summary>
        Protected Shared m_Count As Integer = 0
        ''' <summary>
        ''' Used only by Reference rules. ToString shows it one-based, so the default -1 reads as
        ''' "Calendar 0".
        ''' </summary>
        Private m_ReferenceIndex As Int32 = -1
        ''' <summary>
        ''' Stays DateActivate until SetDateStatus stores a computed flag set.
        ''' </summary>
        Private m_DateStatus As Model.Enums.ItemStats = Model.Enums.ItemStats.DateActivate
#End Region

#Region "Properties"
        ''' <summary>
        ''' A plain field write: unlike the rule properties, setting this neither refreshes the row
        ''' nor raises PropertyChanged.
        ''' </summary>
        Public Property DateStatus() As Model.Enums.ItemStats
            Get
                Return m_DateStatus
            End Get
            Set(ByVal value As Model.Enums.ItemStats)
                m_DateStatus = value
            End Set
        End Property

        ''' <summary>
        ''' The setter routes through OnPropertyChanging, and OnPrpertyChanged handles the name
        ''' "Application" in its Case Else branch, so the description is refreshed and the event is
        ''' raised as for any other property.
        ''' </summary>
        Public Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                OnPropertyChanging(m_Application, value, NameOf(Application))
            End Set
        End Property

#Region "Properties: Data base fields"
        <Link(NameOf(ReferenceIndex))>
        Public Property ReferenceIndex() As Int32
            Get
                Return m_ReferenceIndex
            End Get
            Set(ByVal value As Int32)
                ' The setter never assigns m_ReferenceIndex itself. It passes the old value, the
                ' new value and the property name to OnPropertyChanging, and the change handling
                ' runs only if that call reports the change as accepted. The other rule properties
                ' below follow the same pattern.
                OnPropertyChanging(m_ReferenceIndex, value, "ReferenceIndex")
            End Set
        End Property

        <Link(NameOf(Name))>
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                ' A change here rewrites the "Name" sub-item and raises PropertyChanged, but only
                ' while the item belongs to a control.
                OnPropertyChanging(Name, value, NameOf(Name))
            End Set
        End Property

        <Link(GetType(StaticMonthMenu))>
        Public Property Month() As StaticMonthMenu
            Get
                Return m_Month
            End Get
            Set(ByVal value As StaticMonthMenu)
                OnPropertyChanging(Month, value, NameOf(Month))
            End Set
        End Property

        <Link(NameOf(DateRangeYearEnd))>
        Public Property DateRangeYearEnd() As StaticYearMenu
            Get
                Return m_DateRangeYearEnd
            End Get
            Set(ByVal value As StaticYearMenu)
                OnPropertyChanging(DateRangeYearEnd, value, NameOf(DateRangeYearEnd))
            End Set
        End Property

        <Link(NameOf(DateRangeMonthEnd))>
        Public Property DateRangeMonthEnd() As StaticMonthMenu
            Get
                Return m_DateRangeMonthEnd
            End Get
            Set(ByVal value As StaticMonthMenu)
                OnPropertyChanging(DateRangeMonthEnd, value, NameOf(DateRangeMonthEnd))
            End Set
        End Property

        <Link(NameOf(DateRangeYearStart))>
        Public Property DateRangeYearStart() As StaticYearMenu
            Get
                Return m_DateRangeYearStart
            End Get
            Set(ByVal value As StaticYearMenu)
                OnPropertyChanging(DateRangeYearStart, value, NameOf(DateRangeYearStart))
            End Set
        End Property

        <Link(NameOf(DateRangeMonthStart))>
        Public Property DateRangeMonthStart() As StaticMonthMenu
            Get
                Return m_DateRangeMonthStart
            End Get
            Set(ByVal value As StaticMonthMenu)
                OnPropertyChanging(DateRangeMonthStart, value, NameOf(DateRangeMonthStart))
            End Set
        End Property

        <Link(GetType(StaticYearMenu))>
        Public Property Year() As StaticYearMenu
            Get
                Return m_Year
            End Get
            Set(ByVal value As StaticYearMenu)
                OnPropertyChanging(Year, value, NameOf(Year))
            End Set
        End Property

        <Link(MonthViewMenu.Week)>
        Public Property Week() As StaticWeekMenu
            Get
                Return m_Week
            End Get
            Set(ByVal value As StaticWeekMenu)
                OnPropertyChanging(Week, value, NameOf(Week))
            End Set
        End Property

        <Link(MonthViewMenu.WeekDay)>
        Public Property WeekDay() As StaticWeekDayMenu
            Get
                Return m_WeekDay
            End Get
            Set(ByVal value As StaticWeekDayMenu)
                OnPropertyChanging(WeekDay, value, NameOf(WeekDay))
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list rather than a copy. Adding or removing through it fires
        ''' AppointmentsChanged.
        ''' </summary>
        ReadOnly Property Appointments As PowerList(Of DCAppointment)
            Get
                Return m_Appointments
            End Get
        End Property

        <Link(MonthViewMenu.DayOfMonth)>
        Public Property Day() As StaticDayMenu
            Get
                Return m_Day
            End Get
            Set(ByVal value As StaticDayMenu)
                OnPropertyChanging(Day, value, NameOf(Day))
            End Set
        End Property

        <Link(NameOf(DateRangeDayStart))>
        Public Property DateRangeDayStart() As StaticDayMenu
            Get
                Return m_DateRangeDayStart
            End Get
            Set(ByVal value As StaticDayMenu)
                OnPropertyChanging(DateRangeDayStart, value, NameOf(DateRangeDayStart))
            End Set
        End Property

        <Link(NameOf(DateRangeDayEnd))>
        Public Property DateRangeDayEnd() As StaticDayMenu
            Get
                Return m_DateRangeDayEnd
            End Get
            Set(ByVal value As StaticDayMenu)
                OnPropertyChanging(DateRangeDayEnd, value, NameOf(DateRangeDayEnd))
            End Set
        End Property

        ''' <summary>
        ''' A change here rewrites the "Type" sub-item and the description, and raises
        ''' PropertyChanged, but only while the item is attached to a control.
        ''' </summary>
        <Link(GetType(Model.Enums.RecurringType))>
        Public Property DataType() As Model.Enums.RecurringType
            Get
                Return m_DataType
            End Get
            Set(ByVal value As Model.Enums.RecurringType)
                OnPropertyChanging(DataType, value, NameOf(DataType))
            End Set
        End Property

        <Link(NameOf(Priority))>
        Public Property Priority() As Int32
            Get
                Return m_Priority
            End Get
            Set(ByVal value As Int32)
                OnPropertyChanging(Priority, value, NameOf(Priority))
            End Set
        End Property
#End Region

#Region "Properties: added for Item"
        ''' <summary>
        ''' Assigned once in the constructor from the shared counter.
        ''' </summary>
        Property ID() As Integer
            Get
                Return m_ID
            End Get
            Protected Set(value As Integer)
                m_ID = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the shared counter. Setting it to n makes the next constructed item
        ''' take ID n + 1.
        ''' </summary>
        Friend Property Count() As Integer
            Get
                Return m_Count
            End Get
            Set(ByVal value As Integer)
                m_Count = value
            End Set
        End Property
#End Region

#End Region

#Region "Methods: Creation & Changing"
        ''' <summary>
        ''' Base constructor receives the row's main value and its sub-item values.
        ''' </summary>
        Public Sub New(app As SchedulerApplication, value As Object, ParamArray subValues As Object())
            MyBase.New(value, subValues)
            ' Goes through the routed setter, so OnPrpertyChanged already runs during
            ' construction. SetDescription does nothing while Control is Nothing.
            Application = app
            ' Increment comes before the ID is read, so the first item gets ID 1.
            Count += 1
            ID = Count
        End Sub

        ''' <summary>
        ''' Turns an accepted change into row updates and notifications, chosen by property name.
        ''' The args carry the new value and the previous reference. The date and Case Else branches
        ''' raise the event even when the item is detached, because SetDescription checks for a
        ''' control on its own.
        ''' </summary>
        Protected Overridable Sub OnPrpertyChanged(reference As Object, value As Object, propertyname As String)
            Select Case propertyname
                Case NameOf(Name)
                    ' A detached item has no sub-items to write, so both the write and the event
                    ' are skipped.
                    If Not Me.Control Is Nothing Then
                        Me.SubItems(NameOf(Name)).Value = Name
                        RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, "ListViewItem"))
                    End If
                ' Priority is not shown in the row, so nothing is redrawn and no event is raised.
                Case NameOf(Priority)
                    'No need for table changing here
                Case NameOf(Day), NameOf(Month), NameOf(Year), NameOf(DateRangeDayStart), NameOf(DateRangeDayEnd), NameOf(DateRangeMonthStart), NameOf(DateRangeMonthEnd), NameOf(DateRangeYearStart), NameOf(DateRangeYearEnd)
                    ' Any date or range part changes the text that ToString produces, so the
                    ' "Description" sub-item is rebuilt.
                    SetDescription()
                    RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, "ListViewItem"))
                Case NameOf(DataType)
                    If Not Me.Control Is Nothing Then
                        ' The "Type" sub-item shows the display name of the enum member, not its
                        ' identifier.
                        Me.SubItems(NameOf(Type)).Value = (Tool.[Enum].GetEnumDisplayName(DataType))
                        SetDescription()
                        RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, "ListViewItem"))
                    End If
                Case Else
                    SetDescription()
                    RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, "ListViewItem"))
            End Select
        End Sub


        ''' <summary>
        ''' The single gate for rule property changes. Tool.RunTime decides whether the change
        ''' counts, and only a True result leads to OnPrpertyChanged. The Boolean return tells the
        ''' caller whether that happened.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String) As Boolean
            If Tool.RunTime.OnPropertyChanging(Of SpecialDayEventItem)(Me, reference, value, name) Then
                OnPrpertyChanged(reference, value, name)
                Return True
            End If
            Return False
        End Function
#End Region

#Region "Method: Date Comparision"
        Public Function IsMonthSelected(monthNumber As Int32) As Boolean
            Return Tool.Date.IsMonthSelected(monthNumber, Month)
        End Function

        ''' <summary>
        ''' A year menu value is an offset from 1900. For example, 2024 matches only a Year whose
        ''' integer value is 124; Any matches every year.
        ''' </summary>
        Public Function IsYearSelected(yearNumber As Int32) As Boolean
            If Not Year.Equals(StaticYearMenu.Any) Then
                Return CInt(Year).Equals(yearNumber - 1900)
            End If
            Return True
        End Function

        ''' <summary>
        ''' LastDay matches only the month's final day: in a 29-day February that is day 29. OddDays
        ''' and EvenDays test parity. Any other member is compared by its integer value with the day
        ''' number.
        ''' </summary>
        Public Function IsOrdinalDaySelected(dayNumber As Int32, daysInMonth As Int32) As Boolean
            Select Case Day
                Case StaticDayMenu.LastDay
                    Return dayNumber.Equals(daysInMonth)
                Case StaticDayMenu.OddDays
                    Return dayNumber Mod 2 = 1
                Case StaticDayMenu.EvenDays
                    Return dayNumber Mod 2 = 0
                Case StaticDayMenu.Any
                    Return True
                Case Else
                    Return CInt(Day).Equals(dayNumber)
            End Select
        End Function

        ''' <summary>
        ''' Each week is treated as a block of seven days starting at startDay. Week 3 gives 1 + 2 ×
        ''' 7 = 15, so days 15 to 21 match. LastWeek in a 31-day month starts at 31 − 6 = 25,
        ''' covering 25 to 31.
        ''' </summary>
        Public Function IsWeekSelected(dayNumber As Int32, month As Month) As Boolean
            Dim startDay As Int32 = 0
            Select Case Week
                Case StaticWeekMenu.LastWeek
                    startDay = month.DaysInMonth - 6
                Case StaticWeekMenu.Any
                    Return True
                Case Else
                    startDay = 1 + (CInt(Week) - 1) * 7
            End Select

            ' Week 5 gives the range 29 to 35, of which only the days that exist in the month can
            ' match.
            Return Enumerable.Range(startDay, 7).Contains(dayNumber)
        End Function


        ''' <summary>
        ''' Compares the week-day number with the integer value of the WeekDay member.
        ''' </summary>
        Public Function IsWeekDaySelected(weekDayNumber As Int32) As Boolean
            Return WeekDay.Equals(StaticWeekDayMenu.Any) OrElse weekDayNumber.Equals(CInt(WeekDay))
        End Function

        ''' <summary>
        ''' Chooses the test by rule kind. Date ranges defer to Tool.Date, using the application's
        ''' rule for Any parts. Reference rules never match here. Every other kind must pass all
        ''' five ordinal checks, and AndAlso stops at the first check that fails.
        ''' </summary>
        Public Function IsDaySelected(value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Select Case DataType
                Case Model.Enums.RecurringType.DateRange
                    Return Tool.Date.IsDaySelected(value, DateRangeDayStart, DateRangeMonthStart, DateRangeYearStart, DateRangeDayEnd, DateRangeMonthEnd, DateRangeYearEnd, Application.DateRangeAnyRuleOnAction)
                Case Model.Enums.RecurringType.Reference
                    Return False
                Case Else
                    Return IsOrdinalDaySelected(value.DayNumber, value.Month.DaysInMonth) AndAlso IsWeekDaySelected(CInt(value.DayOfWeek.DayOfTheWeek)) AndAlso IsWeekSelected(value.DayNumber, value.Month) AndAlso IsMonthSelected(value.Month.MonthNumber) AndAlso IsYearSelected(value.Month.Year.YearNumber)
            End Select
        End Function

        Private Function IsDayInRangeYear(value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Return DateRangeYearStart = StaticYearMenu.Any OrElse _
            DateInfo.ToYear(DateRangeYearStart) <= value.Month.Year.YearNumber AndAlso _
            DateInfo.ToYear(DateRangeYearEnd) + 1900 >= value.Month.Year.YearNumber
        End Function

        Private Function IsDayInRangeMonth(value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Return DateRangeMonthStart = StaticMonthMenu.Any OrElse _
            CInt(DateRangeMonthStart) <= value.Month.MonthNumber AndAlso _
            CInt(DateRangeMonthEnd) >= value.Month.MonthNumber
        End Function

        Private Function IsDayInRangeDay(value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Return DateRangeDayStart = StaticDayMenu.Any OrElse _
            CInt(DateRangeDayStart) <= value.DayNumber AndAlso _
            CInt(DateRangeDayEnd) >= value.DayNumber
        End Function
#End Region

#Region "Method: To And From data Base"
        ''' <summary>
        ''' Returns only the rule kind's identifier. The text shown in the row comes from ToString
        ''' through SetDescription.
        ''' </summary>
        Public Function Description() As String
            Return [String].Format("{0}", New String() {DataType.ToString})
        End Function

        ''' <summary>
        ''' Writes ToString into the "Description" sub-item. Nothing is written while the item has
        ''' no control.
        ''' </summary>
        Public Sub SetDescription()
            If Not Me.Control Is Nothing Then
                Me.SubItems(NameOf(Description)).Value = ToString
            End If
        End Sub

        ''' <summary>
        ''' Formats the rule in the way its kind is read. Case Else covers Reference and any other
        ''' kind and shows ReferenceIndex one-based: index 2 prints "Reference To Calendar 3".
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case DataType
                Case Model.Enums.RecurringType.DateRange
                    Return String.Format("Date Range: From {0} To {1}", DateInfo.ToString(DateRangeDayStart, DateRangeMonthStart, DateRangeYearStart), DateInfo.ToString(DateRangeDayEnd, DateRangeMonthEnd, DateRangeYearEnd))
                Case Model.Enums.RecurringType.Date
                    Return String.Format("{0}; Week Day: {1}", DateInfo.ToString(Day, Month, Year), GetDisplayName(WeekDay))
                Case Model.Enums.RecurringType.WeekAndDay
                    Return String.Format("Month: {0}; Week: {1}; Week Day: {2}", GetDisplayName(Month), GetDisplayName(Week), GetDisplayName(WeekDay))
                Case Else
                    Return String.Format("Reference To Calendar {0}", (ReferenceIndex + 1).ToString)
            End Select
        End Function

        ''' <summary>
        ''' Reads the DisplayName property of the ToolAttribute on the given enum member.
        ''' </summary>
        Private Function GetDisplayName(index As [Enum]) As String
            Return Tool.[Enum].GetEnumAttributeProperty(Of ToolAttribute)(index, NameOf(ToolAttribute.DisplayName))
        End Function

        ''' <summary>
        ''' Each of the six assignments goes through its routed setter. A call can therefore raise
        ''' PropertyChanged up to six times and rebuild the description each time, leaving the range
        ''' briefly half-updated between assignments.
        ''' </summary>
        Public Sub SetDateRangeByDate(valueStart As DateTime, valueEnd As DateTime)
            DateRangeDayStart = DateInfo.ToDayEnum(valueStart.Day)
            DateRangeMonthStart = DateInfo.ToMonthEnum(valueStart.Month)
            DateRangeYearStart = DateInfo.ToYearEnum(valueStart.Year)
            DateRangeDayEnd = DateInfo.ToDayEnum(valueEnd.Day)
            DateRangeMonthEnd = DateInfo.ToMonthEnum(valueEnd.Month)
            DateRangeYearEnd = DateInfo.ToYearEnum(valueEnd.Year)
        End Sub

        ''' <summary>
        ''' Same conversion as SetDateRangeByDate, but it reads the start and end from a DateRange
        ''' object.
        ''' </summary>
        Public Sub SetDateRange(value As Model.Data.DateRange)
            DateRangeDayStart = DateInfo.ToDayEnum(value.StartDate.Day)
            DateRangeMonthStart = DateInfo.ToMonthEnum(value.StartDate.Month)
            DateRangeYearStart = DateInfo.ToYearEnum(value.StartDate.Year)
            DateRangeDayEnd = DateInfo.ToDayEnum(value.EndDate.Day)
            DateRangeMonthEnd = DateInfo.ToMonthEnum(value.EndDate.Month)
            DateRangeYearEnd = DateInfo.ToYearEnum(value.EndDate.Year)
        End Sub

        ''' <summary>
        ''' Only the day bounds are fixed; month and year are set to Any. For example, (10, 20)
        ''' describes days 10 to 20 of whatever month and year.
        ''' </summary>
        Public Sub SetDateRangeOfMonth(startDay As Int32, endDay As Int32)
            DateRangeDayStart = DateInfo.ToDayEnum(startDay)
            DateRangeMonthStart = StaticMonthMenu.Any
            DateRangeYearStart = StaticYearMenu.Any
            DateRangeDayEnd = DateInfo.ToDayEnum(endDay)
            DateRangeMonthEnd = StaticMonthMenu.Any
            DateRangeYearEnd = StaticYearMenu.Any
        End Sub

        ''' <summary>
        ''' Compares only the properties that define this item's kind of rule, chosen from this
        ''' item's DataType. DataType is always first in the list, so items of different kinds fail
        ''' on the first comparison.
        ''' </summary>
        Public Function IsSameItem(value As SpecialDayEventItem) As Boolean
            Dim list As String()
            Dim type As Type
            Select Case DataType
                Case Model.Enums.RecurringType.Date
                    list = {NameOf(DataType), NameOf(Day), NameOf(Month), NameOf(Year), NameOf(WeekDay)}
                Case Model.Enums.RecurringType.DateRange
                    list = {NameOf(DataType), NameOf(DateRangeDayStart), NameOf(DateRangeDayEnd), NameOf(DateRangeMonthStart), NameOf(DateRangeMonthEnd), NameOf(DateRangeYearStart), NameOf(DateRangeYearEnd)}
                Case Model.Enums.RecurringType.WeekAndDay
                    list = {NameOf(DataType), NameOf(Week), NameOf(Month), NameOf(WeekDay)}
                Case Else
                    list = {NameOf(DataType), NameOf(ReferenceIndex)}
            End Select

            type = GetType(SpecialDayEventItem)
            For Each item As String In list
                Dim propertyInfo As System.Reflection.PropertyInfo = type.GetProperty(item)
                ' Despite its name, selfValue is read from the argument item, while objval is read
                ' from this item. Both are fetched by name through public instance getters.
                Dim selfValue As Object = type.InvokeMember(item, System.Reflection.BindingFlags.GetProperty Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public, Nothing, value, Nothing)
                Dim objval As Object = type.InvokeMember(item, System.Reflection.BindingFlags.GetProperty Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public, Nothing, Me, Nothing)
                ' The values are boxed, so Equals compares enum members and integers by value
                ' rather than by reference.
                If Not selfValue.Equals(objval) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Builds a new item, which takes the next ID from the shared counter. Only Name, DataType,
        ''' the properties of the current kind and clones of the appointments are carried over;
        ''' every other property keeps its default.
        ''' </summary>
        Public Function Copy() As SpecialDayEventItem
            ' The initial sub-item values mirror the row layout, with the type text, an empty
            ' description and the name.
            Dim value As New SpecialDayEventItem(Application, "1", New Object() {DataType.ToString, "", Name})
            value.DataType = DataType
            value.Name = Name
            Select Case DataType
                Case Model.Enums.RecurringType.Date
                    value.Day = Day
                    value.Month = Month
                    value.Year = Year
                    value.WeekDay = WeekDay
                Case Model.Enums.RecurringType.DateRange
                    value.DateRangeYearStart = DateRangeYearStart
                    value.DateRangeYearEnd = DateRangeYearEnd
                    value.DateRangeMonthStart = DateRangeMonthStart
                    value.DateRangeMonthEnd = DateRangeMonthEnd
                    value.DateRangeDayStart = DateRangeDayStart
                    value.DateRangeDayEnd = DateRangeDayEnd
                Case Model.Enums.RecurringType.WeekAndDay
                    value.Week = Week
                    value.Month = Month
                    value.WeekDay = WeekDay
                Case Model.Enums.RecurringType.Reference
                    value.ReferenceIndex = ReferenceIndex
            End Select
            ' Each cloned appointment added to the copy fires the copy's Inserted handler, which
            ' raises the copy's PropertyChanged.
            For Each item As DCAppointment In Appointments()
                value.Appointments.Add(CType(item.Clone(), DCAppointment))
            Next
            Return value
        End Function

#End Region

#Region "Methods: Layout, Status"
        ''' <summary>
        ''' Builds the status as a flag set. It starts from NoError, or from the appointment status
        ''' when checkEvent is True. A rule that matches today gets DateActivate; otherwise a flag
        ''' for the rule's kind is added. The result is always stored, and the row is repainted only
        ''' when online is True.
        ''' </summary>
        Public Sub SetDateStatus(online As Boolean, checkEvent As Boolean)
            Dim stat As Model.Enums.ItemStats = Model.Enums.ItemStats.NoError
            If checkEvent Then
                stat = GetAppointmentsStatus()
            End If

            ' Today's Day object comes from the week view's calendar info, so the same
            ' IsDaySelected logic used for the calendar decides the active state.
            If IsDaySelected(Application.ScheduleManager.WeekViewManager.DayView.CalendarInfo.GetDay(Now, True)) Then
                stat = stat Or Model.Enums.ItemStats.DateActivate
            Else
                Select Case DataType
                    Case Model.Enums.RecurringType.Date
                        stat = stat Or GetDateTypeStatus(DateTime.Now)
                    Case Model.Enums.RecurringType.DateRange
                        ' An invalid range is reported before expiry is checked, so a range can be
                        ' flagged invalid or expired, but never both.
                        If Not Tool.Date.IsDateRangeValid(DateRangeDayStart, DateRangeMonthStart, DateRangeYearStart, DateRangeDayEnd, DateRangeMonthEnd, DateRangeYearEnd, Application.DateRangeAnyRuleOnAction) Then
                            stat = stat Or Model.Enums.ItemStats.DateInvalid
                        Else
                            ' Expiry is judged from the range's end parts only, with the week day
                            ' set to Any.
                            If Tool.Date.GetDateStat(DateRangeDayEnd, DateRangeMonthEnd, DateRangeYearEnd, DateTime.Now, StaticWeekDayMenu.Any) = Model.Enums.ItemStats.DateExpired Then
                                stat = stat Or Model.Enums.ItemStats.DateExpired
                            Else
                                stat = stat Or Model.Enums.ItemStats.DateInactivate
                            End If
                        End If
                    Case Model.Enums.RecurringType.WeekAndDay
                        stat = stat Or Model.Enums.ItemStats.DateInactivate
                    Case Model.Enums.RecurringType.Reference
                        ' Reference rules take their date status from the referenced calendar on
                        ' the platform.
                        stat = stat Or SchedulerApplication.Instance.PlatForm.GetCalendarDateStatus(ReferenceIndex)
                End Select
            End If
            DateStatus = stat
            If online Then
                OnlineUpdate(stat)
            End If
        End Sub

        ''' <summary>
        ''' An empty appointment list adds SpecialDayNoEvent. The flags reported by the events
        ''' manager for the list are always merged in.
        ''' </summary>
        Private Function GetAppointmentsStatus() As Model.Enums.ItemStats
            Dim stat As Model.Enums.ItemStats = Model.Enums.ItemStats.NoError
            If Appointments.Count = 0 Then
                stat = Model.Enums.ItemStats.SpecialDayNoEvent
            End If
            Return stat Or Application.ScheduleManager.TableEventEditorManager.EventsManager.GetExternalItemsStatus(Appointments)
        End Function

        ''' <summary>
        ''' Paints the row and writes the "Stat" sub-item from a status flag set. SpecialDayNoEvent
        ''' is removed before the error test and the exact-value Select, and is shown instead as a
        ''' warning on rows that are otherwise fine.
        ''' </summary>
        Private Sub OnlineUpdate(value As Model.Enums.ItemStats)
            Dim noData As Boolean = ((value And Model.Enums.ItemStats.SpecialDayNoEvent) > 0)
            value = value And Not Model.Enums.ItemStats.SpecialDayNoEvent
            ' The application decides whether the remaining flags count as an error. On error, the
            ' row turns pink and the message lists the header and the error text.
            Dim hasError As Boolean = Application.IsOnError(value)
            Dim massage As String = String.Empty
            If hasError Then
                SetItemImageAndColor(Application.InvalidListViewImage, System.Drawing.Color.Pink)
                massage = [String].Format("{0} with error(s): {1}", GetStatusHeader(value), Application.GetErrorMassageFromStatusIndex(value))
            Else
                massage = Tool.[Enum].GetEnumDisplayName(value)
                ' Matches the whole value, so only a status equal to DateInvalid or DateExpired
                ' picks those colours; any other value falls through to the no-data or valid
                ' styling.
                Select Case value
                    Case Model.Enums.ItemStats.DateInvalid
                        SetItemImageAndColor(Application.InvalidListViewImage, System.Drawing.Color.Pink)
                    Case Model.Enums.ItemStats.DateExpired
                        SetItemImageAndColor(Application.WarningListViewImage, System.Drawing.Color.LightYellow)
                    Case Else
                        If noData Then
                            SetItemImageAndColor(Application.WarningListViewImage, System.Drawing.Color.LightYellow)
                            massage &= " (warning: no time period defined)"
                        Else
                            SetItemImageAndColor(Application.ValidListViewImage, Tool.Color.ValidItemBackColor())
                        End If
                End Select
            End If
            Me.SubItems("Stat").Value = massage
        End Sub

        Private Function GetStatusHeader(value As Model.Enums.ItemStats) As String
            ' Checks flags in a fixed order (activate, expired, inactivate, invalid) and returns
            ' the first one present. If none is set, the header is empty.
            For Each item As Model.Enums.ItemStats In {Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate, Model.Enums.ItemStats.DateInvalid}
                If (value And item) > 0 Then
                    Return Tool.[Enum].GetEnumDisplayName(item)
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Assigns the image and back colour only when they differ from the current ones. The image
        ''' is compared by reference.
        ''' </summary>
        Private Sub SetItemImageAndColor(value As Bitmap, color As Color)
            If Not Appearance.Image Is value Then
                Appearance.Image = value
            End If
            If Not Appearance.BackColor = color Then
                Appearance.BackColor = color
            End If
        End Sub

        ''' <summary>
        ''' Passes the Date rule's day, month, year and week day with the given date to Tool.Date to
        ''' get its status.
        ''' </summary>
        Private Function GetDateTypeStatus(dayItem As Date) As Model.Enums.ItemStats
            Return Tool.Date.GetDateStat(Day, Month, Year, dayItem, WeekDay)
        End Function
#End Region

        ''' <summary>
        ''' Both insertions and removals raise PropertyChanged with empty value and reference, which
        ''' is how listeners learn that the appointment set changed.
        ''' </summary>
        Private Sub AppointmentsChanged(sender As Object, e As PowerListEventArgs(Of DCAppointment)) Handles m_Appointments.Inserted, m_Appointments.Removed
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, "", "", "ListViewItem"))
        End Sub
    End Class
End Namespace
