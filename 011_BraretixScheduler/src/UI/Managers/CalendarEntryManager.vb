' Drives an entry editor panel that builds and shows SpecialDayEventItem records for recurring
' calendar days. It fills the panel's combo boxes, shows or hides sub-panels for the chosen
' recurring type, and copies values between the controls and the current item through a
' LinkerCollection. Setting CalendarEntryProperties raises PropertyChanged, and the class's own
' handler for that event runs Initialization, so the combos, DayGraphicLinkers and event handlers
' exist before the constructor's branch runs. Each item builder calls Initialize to clear
' ResultValue and reset the combos to "Any", sets the controls, then calls GetItem, which creates
' a fresh item and copies the control values into it. The Manual flag is raised around bulk
' changes so that selection-change handlers do not rewrite fields or the item while the code
' itself moves the controls.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Controls
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Utils
Imports Infragistics.Win.UltraWinSchedule
Imports NLog

Namespace UI.Managers
    ''' <summary>
    ''' Manages one CalendarEntryProperties panel: it owns that panel's linkers and handlers and
    ''' forwards item and date changes through its own PropertyChanged event.
    ''' </summary>
    Public Class CalendarEntryManager : Implements IDisposable, IControlManager

#Region " Public Events "

        ''' <summary>
        ''' Raised for this manager's own property changes, and also re-raised with the original
        ''' args for some linker and item notifications. The class handles this event itself in
        ''' CalendarEntryPropertyChanged.
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)

#End Region

#Region " Private Fields "

        ''' <summary>
        ''' The editor panel whose combos and text box all the ComboBox and TextBox properties below
        ''' delegate to.
        ''' </summary>
        Private m_CalendarEntryProperties As CalendarEntryProperties
        ''' <summary>
        ''' After Initialization this holds the same combo as ComboBoxRecurringType, so changes to
        ''' either one are changes to the other.
        ''' </summary>
        Private m_ComboBoxType As ComboBox
        ''' <summary>
        ''' Linker for the single-date section (date editor plus day, month and year combos),
        ''' created in InitializeLinkers.
        ''' </summary>
        Private m_DateDayGraphicLinker As DayGraphicLinker
        Private m_DateTimeDateRangeStart As DayGraphicLinker
        Private m_DateTimeDateRangeEnd As DayGraphicLinker
        Private m_Disposed As Boolean = False
        ''' <summary>
        ''' When True, the type and calendar selection handlers and the default selections in
        ''' FillFields are skipped, so programmatic control changes do not cascade.
        ''' </summary>
        Private m_Manual As Boolean = False
        Private m_Application As SchedulerApplication
        ''' <summary>
        ''' Created lazily by the Linkers getter and filled by InitializeLinkers.
        ''' </summary>
        Private m_Linker As LinkerCollection
        ''' <summary>
        ''' The item currently being built or shown. Setting it moves the forwarding handler from
        ''' the old item to the new one.
        ''' </summary>
        Private m_ResultValue As SpecialDayEventItem
        Private m_Focused As Boolean
        Private m_ScheduleEffectivePeriodManager As ScheduleEffectivePeriodManager
        Private m_ControlType As ControlType
        Private m_IsEffectiveDateRangeManager As Boolean
        Private m_DataInPage As DataInPage
        ''' <summary>
        ''' True only while ShowItem runs. It lets ComboBoxTypeSelectedIndexChanged refresh panel
        ''' visibility even though Manual is set.
        ''' </summary>
        Private m_ShowItemOn As Boolean = False

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' NLog logger for the UI logger name.
        ''' </summary>
        Protected Property Logger() As Logger = LogManager.GetLogger(LoggerNameProvider.UI)

        Public Property ShowItemOn As Boolean
            Get
                Return Me.m_ShowItemOn
            End Get
            Set(value As Boolean)
                Me.m_ShowItemOn = value
            End Set
        End Property

        Public Property DataInPage() As DataInPage Implements IControlManager.DataInPage
            Get
                Return m_DataInPage
            End Get
            Set(ByVal value As DataInPage)
                m_DataInPage = value
            End Set
        End Property

        ''' <summary>
        ''' Chosen at construction; True makes the panel a schedule effective-period editor rather
        ''' than a plain entry editor.
        ''' </summary>
        Public Property IsEffectiveDateRangeManager As Boolean
            Get
                Return m_IsEffectiveDateRangeManager
            End Get
            Protected Set(ByVal NewValue As Boolean)
                ' No setter in this class writes its backing field directly. Each passes the
                ' current field, the new value and the property name to OnPropertyChanging, and
                ' PropertyChanged is raised only if that call reports a change.
                OnPropertyChanging(m_IsEffectiveDateRangeManager, NewValue, "IsEffectiveDateRangeManager")
            End Set
        End Property

        ''' <summary>
        ''' Kept in step with the application's ControlType by ApplicationEntryPropertyChanged. A
        ''' change rebuilds the type list through CalendarEntryPropertyChanged.
        ''' </summary>
        Public Property ControlType() As ControlType
            Get
                Return m_ControlType
            End Get
            Set(ByVal value As ControlType)
                OnPropertyChanging(m_ControlType, value, "ControlType")
            End Set
        End Property

        Public Property Focused() As Boolean Implements IControlManager.Focused
            Get
                Return m_Focused
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_Focused, value, "Focused")
            End Set
        End Property

        ''' <summary>
        ''' Created on first access with the current Application, so Application must be set before
        ''' anything reads Linkers.
        ''' </summary>
        Public ReadOnly Property Linkers() As LinkerCollection
            Get
                If (m_Linker Is Nothing) Then
                    m_Linker = New LinkerCollection(Me.Application)
                End If
                Return m_Linker
            End Get
        End Property

        Public Property Application() As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal NewValue As SchedulerApplication)
                OnPropertyChanging(m_Application, NewValue, "Application")
            End Set
        End Property

        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal NewValue As Boolean)
                OnPropertyChanging(m_Disposed, NewValue, "Disposed")
            End Set
        End Property

        Public Property ScheduleEffectivePeriodManager() As ScheduleEffectivePeriodManager
            Get
                Return m_ScheduleEffectivePeriodManager
            End Get
            Set(ByVal value As ScheduleEffectivePeriodManager)
                OnPropertyChanging(m_ScheduleEffectivePeriodManager, value, "ScheduleEffectivePeriodManager")
            End Set
        End Property

        Public Property DateDayGraphicLinker() As DayGraphicLinker
            Get
                Return m_DateDayGraphicLinker
            End Get
            Set(ByVal NewValue As DayGraphicLinker)
                OnPropertyChanging(m_DateDayGraphicLinker, NewValue, "DateDayGraphicLinker")
            End Set
        End Property

        Public Property CalendarEntryProperties() As CalendarEntryProperties
            Get
                Return m_CalendarEntryProperties
            End Get
            Protected Set(ByVal NewValue As CalendarEntryProperties)
                OnPropertyChanging(m_CalendarEntryProperties, NewValue, "CalendarEntryProperties")
            End Set
        End Property

        Public Property ComboBoxType() As ComboBox
            Get
                Return m_ComboBoxType
            End Get
            Protected Set(ByVal NewValue As ComboBox)
                OnPropertyChanging(m_ComboBoxType, NewValue, "ComboBoxType")
            End Set
        End Property

        ''' <summary>
        ''' See m_Manual; setting this property also raises PropertyChanged with the name "Manual".
        ''' </summary>
        Public Property Manual() As Boolean
            Get
                Return m_Manual
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_Manual, value, "Manual")
            End Set
        End Property

        ''' <summary>
        ''' Each Link attribute pairs a control-facing property with a property of
        ''' SpecialDayEventItem. InitializeLinkers collects these attributes from this manager and
        ''' from the two range linkers.
        ''' </summary>
        <Link("ResultValue")>
        Public Property ResultValue() As SpecialDayEventItem
            Get
                Return m_ResultValue
            End Get
            Set(ByVal NewValue As SpecialDayEventItem)
                OnPropertyChanging(m_ResultValue, NewValue, "ResultValue")
            End Set
        End Property

        ''' <summary>
        ''' The "Start" and "End" link names match the prefixes InitializeLinkers passes for the
        ''' start and end range linkers.
        ''' </summary>
        <Link("Start")>
        Public Property DateTimeDateRangeStart() As DayGraphicLinker
            Get
                Return m_DateTimeDateRangeStart
            End Get
            Set(ByVal NewValue As DayGraphicLinker)
                OnPropertyChanging(m_DateTimeDateRangeStart, NewValue, "DateTimeDateRangeStart")
            End Set
        End Property

        <Link("End")>
        Public Property DateTimeDateRangeEnd() As DayGraphicLinker
            Get
                Return m_DateTimeDateRangeEnd
            End Get
            Set(ByVal NewValue As DayGraphicLinker)
                OnPropertyChanging(m_DateTimeDateRangeEnd, NewValue, "DateTimeDateRangeEnd")
            End Set
        End Property

        ''' <summary>
        ''' The combo properties below return controls owned by CalendarEntryProperties and only add
        ''' Link metadata. They fail if CalendarEntryProperties is Nothing.
        ''' </summary>
        <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", GetType(StaticYearMenu))>
        Public ReadOnly Property ComboBoxYear() As ComboBox
            Get
                Return CalendarEntryProperties.ComboBoxYear
            End Get
        End Property

        <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", GetType(StaticMonthMenu))>
        Public ReadOnly Property ComboBoxMonth() As ComboBox
            Get
                Return CalendarEntryProperties.ComboBoxMonth
            End Get
        End Property

        <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", MonthViewMenu.DayOfMonth)>
        Public ReadOnly Property ComboBoxDay() As ComboBox
            Get
                Return CalendarEntryProperties.ComboBoxDay
            End Get
        End Property

        ''' <summary>
        ''' The calendar combo links through "ReferenceIndex" instead of an enum type, matching how
        ''' ShowItem and ComboBoxCalendarSelectedIndexChanged use the item's ReferenceIndex.
        ''' </summary>
        <Link(GetType(Model.Data.Calendar), "SelectedItem", "Items", "Index", "ReferenceIndex")>
        Public ReadOnly Property ComboBoxCalendar() As ComboBox
            Get
                Return CalendarEntryProperties.ComboBoxCalendar
            End Get
        End Property

        <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", MonthViewMenu.Week)>
        Public ReadOnly Property ComboBoxWeek() As ComboBox
            Get
                Return CalendarEntryProperties.ComboBoxWeek
            End Get
        End Property

        <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", MonthViewMenu.WeekDay)>
        Public ReadOnly Property ComboBoxWeekDay() As ComboBox
            Get
                Return CalendarEntryProperties.ComboBoxWeekDay
            End Get
        End Property

        <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", GetType(RecurringType))>
        Public ReadOnly Property ComboBoxRecurringType() As ComboBox
            Get
                Return CalendarEntryProperties.ComboBoxRecurringType
            End Get
        End Property

        ''' <summary>
        ''' Reads CalendarEntryProperties.ComboPriority; the panel member has a different name from
        ''' this property.
        ''' </summary>
        <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", GetType(Integer))>
        Public ReadOnly Property ComboBoxPriority() As ComboBox
            Get
                Return CalendarEntryProperties.ComboPriority
            End Get
        End Property

        <Link("Name")>
        Public ReadOnly Property TextBoxName() As TextBox
            Get
                Return CalendarEntryProperties.TextBoxName
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Builds the manager for an existing properties panel; the order of the assignments below
        ''' matters.
        ''' </summary>
        Public Sub New(ByVal owner As SchedulerApplication, ByVal value As CalendarEntryProperties, ByVal isEffectiveDateRangeManager As Boolean)

            ' Application must come first. Assigning CalendarEntryProperties next triggers
            ' Initialization, whose AddHandlers and Linkers both read Application.
            Application = owner
            ' Raises PropertyChanged with "CalendarEntryProperties", which runs Initialization and
            ' creates DateTimeDateRangeStart and DateTimeDateRangeEnd used just below.
            Me.CalendarEntryProperties = value
            Me.IsEffectiveDateRangeManager = isEffectiveDateRangeManager

            ' Effective-period mode hides the name and priority and adds a
            ' ScheduleEffectivePeriodManager over the two range linkers. Otherwise only the
            ' default-value area is shown.
            If Me.IsEffectiveDateRangeManager Then
                Me.InitializeEffectiveDateRangeProperties(Me.DateTimeDateRangeStart, Me.DateTimeDateRangeEnd)
            Else
                Me.InitializeDefaultValues(Me.DateTimeDateRangeStart, Me.DateTimeDateRangeEnd)
            End If
        End Sub

#End Region

#Region " Public Functions "

#Region " Private functions "

        ''' <summary>
        ''' Every subscription here has a matching removal in RemoveHandlers. Adding one without the
        ''' other leaves this manager reachable from the Application events after Dispose.
        ''' </summary>
        Private Sub AddHandlers()
            AddHandler Application.PropertyChanged, AddressOf Me.ApplicationEntryPropertyChanged
            AddHandler Me.ComboBoxCalendar.SelectedIndexChanged, AddressOf ComboBoxCalendarSelectedIndexChanged
            AddHandler ComboBoxType.SelectedIndexChanged, AddressOf ComboBoxTypeSelectedIndexChanged
            AddHandler DateDayGraphicLinker.PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
            AddHandler DateTimeDateRangeStart.PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
            AddHandler Me.DateTimeDateRangeEnd.PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
            AddHandler Application.EditingRequest, AddressOf ApplicationEditingRequest
        End Sub

        ''' <summary>
        ''' The handler on ResultValue is added in CalendarEntryPropertyChanged, not in AddHandlers,
        ''' so it is removed separately here if an item is still attached.
        ''' </summary>
        Private Sub RemoveHandlers()
            RemoveHandler Application.PropertyChanged, AddressOf Me.ApplicationEntryPropertyChanged
            RemoveHandler Me.ComboBoxCalendar.SelectedIndexChanged, AddressOf ComboBoxCalendarSelectedIndexChanged
            RemoveHandler ComboBoxType.SelectedIndexChanged, AddressOf ComboBoxTypeSelectedIndexChanged
            RemoveHandler DateDayGraphicLinker.PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
            RemoveHandler DateTimeDateRangeStart.PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
            RemoveHandler Me.DateTimeDateRangeEnd.PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
            RemoveHandler Application.EditingRequest, AddressOf ApplicationEditingRequest
            If (Not Me.ResultValue Is Nothing) Then
                RemoveHandler Me.ResultValue.PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the recurring-type combo from the DisplayName attributes of RecurringType,
        ''' keeping the current selection when it is still offered.
        ''' </summary>
        Protected Sub FillType()
            Dim attributes As List(Of DisplayNameAttribute) =
                    GetAttributes(Of DisplayNameAttribute, RecurringType)()

            Dim item As EnumEditorItem

            ' Rebuilds only when the item count differs from the expected count. For example, with
            ' five attributes a ScheduleType manager expects five items and any other control type
            ' expects four, so an already filled combo is left alone.
            If GetTypeCount(attributes.Count) <> ComboBoxType.Items.Count Then
                ' The selected item is saved before Clear so that the matching new item can be
                ' selected again afterwards.
                item = ComboBoxType.SelectedItem
                ComboBoxType.Items.Clear()

                For Each att As DisplayNameAttribute In attributes

                    Dim type As EnumEditorItem
                    type = New EnumEditorItem(Convert.ToInt32(att.NumericValue), att.Name, att.NumericValue, att.DisplayName)

                    ' Calendar-type managers leave out the "Reference" type; every other control
                    ' type lists all attributes.
                    If Me.ControlType <> UI.Enums.ControlType.CalendarType OrElse (Not att.DisplayName.Equals("Reference")) Then

                        ' The saved item is swapped for the new instance with the same
                        ' DisplayName, because the old instance is no longer in Items and the
                        ' Contains check below would fail for it.
                        If Not item Is Nothing AndAlso item.DisplayName = type.DisplayName Then
                            item = type
                        End If

                        ComboBoxType.Items.Add(type)
                    End If
                Next

                If Not item Is Nothing AndAlso ComboBoxType.Items.Contains(item) Then
                    ComboBoxType.SelectedItem = item
                End If
            End If
        End Sub

        ''' <summary>
        ''' Gives the number of type items expected in the combo: the attribute count for
        ''' ScheduleType, one less for any other control type.
        ''' </summary>
        Private Function GetTypeCount(ByVal TotalCount As Integer) As Integer
            Return TotalCount - IIf(Me.ControlType = ControlType.ScheduleType, 0, 1)
        End Function

        ''' <summary>
        ''' Copies the calendar entries from the application's current-control combo into the
        ''' calendar combo and selects the first one.
        ''' </summary>
        Protected Sub FillCalendar()

            ' The caller's Manual state is saved and restored, because FillCalendar runs both from
            ' handlers that already set Manual and from ones that do not.
            Dim LastManualStatus As Boolean = Me.Manual

            ' Manual stays True while the first calendar is selected, so
            ' ComboBoxCalendarSelectedIndexChanged does not write a ReferenceIndex into the
            ' current item.
            Me.Manual = True

            ComboBoxCalendar.Items.Clear()

            ' Only items whose Type is CalendarType are copied; other entries of the application
            ' combo are skipped. If none match, nothing is selected.
            For Each item As ComboBoxItem In Application.ComboBoxCurrentControl.Items

                If item.Type = UI.Enums.ControlType.CalendarType Then
                    ComboBoxCalendar.Items.Add(item)
                End If

            Next

            If ComboBoxCalendar.Items.Count > 0 Then
                ComboBoxCalendar.SelectedItem = ComboBoxCalendar.Items(0)
            End If

            Me.Manual = LastManualStatus

        End Sub

        ''' <summary>
        ''' Fills priorities 1 through 16, each item using the number as index, name, numeric value
        ''' and display text, and selects 16 as the default.
        ''' </summary>
        Protected Sub FillPriority()
            Dim iter As Integer = 1

            ComboBoxPriority.Items.Clear()

            While iter <= 16
                Dim type As EnumEditorItem
                type = New EnumEditorItem(iter, iter.ToString, iter, iter.ToString)
                ComboBoxPriority.Items.Add(type)
                iter = iter + 1
            End While

            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxPriority, 16)
        End Sub

        ''' <summary>
        ''' The week and weekday combos are filled from their static menu enums by the Tool helper;
        ''' 255 is passed through unchanged.
        ''' </summary>
        Protected Sub FillWeek()
            Tool.[Enum].FillComboWithEnum(Of UI.Enums.StaticWeekMenu)(CalendarEntryProperties.ComboBoxWeek, 255)
        End Sub

        Private Sub FillWeekDay()
            Tool.[Enum].FillComboWithEnum(Of UI.Enums.StaticWeekDayMenu)(CalendarEntryProperties.ComboBoxWeekDay, 255)
        End Sub

        ''' <summary>
        ''' Configures the panel as a schedule effective-period editor: the name and priority are
        ''' hidden and the range editors get period titles.
        ''' </summary>
        Public Sub InitializeEffectiveDateRangeProperties(ByVal dateRangeStart As DayGraphicLinker, ByVal dateRangeEnd As DayGraphicLinker)
            CalendarEntryProperties.NameVisible = False
            CalendarEntryProperties.DefaultValueVisible = True
            CalendarEntryProperties.PriorityVisible = False

            ' The period manager shares the two range linkers created by InitializeLinkers, so
            ' this must run after Initialization.
            Me.ScheduleEffectivePeriodManager = New ScheduleEffectivePeriodManager _
            (Application, dateRangeStart, dateRangeEnd)

            CalendarEntryProperties.StartRange.Title = "Start Period"
            CalendarEntryProperties.EndRange.Title = "End Period"
            CalendarEntryProperties.FlowDirection = FlowDirection.LeftToRight
            CalendarEntryProperties.Padding = New Padding(0)
        End Sub

        ''' <summary>
        ''' In the plain entry mode only the default-value area is switched on; the range linkers
        ''' are left as InitializeLinkers made them.
        ''' </summary>
        Public Sub InitializeDefaultValues(ByVal dateRangeStart As DayGraphicLinker, ByVal dateRangeEnd As DayGraphicLinker)
            CalendarEntryProperties.DefaultValueVisible = True
        End Sub

        ''' <summary>
        ''' Runs once the properties panel is assigned. It fills the combos, creates the linkers and
        ''' attaches the handlers while Manual blocks the selection handlers.
        ''' </summary>
        Private Sub Initialization()

            Me.Manual = True
            ' The type combo and the recurring-type combo are one control from here on.
            ComboBoxType = CalendarEntryProperties.ComboBoxRecurringType
            FillPriority()
            FillWeekDay()
            FillWeek()
            ' FillType depends on ControlType; a later ControlType change calls it again through
            ' CalendarEntryPropertyChanged.
            FillType()
            ' The linkers must exist before AddHandlers, which subscribes to their PropertyChanged
            ' events.
            InitializeLinkers()
            AddHandlers()
            ' Manual is cleared before the default type is chosen, so the resulting selection
            ' change runs FillFields in full, including its default selections.
            Me.Manual = False

            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxType, CalendarEntryProperties.RecurringType)

            ' The type selector header is only shown when the panel allows the type to be changed.
            CalendarEntryProperties.PanelHead.Visible = CalendarEntryProperties.TypeChangeable
        End Sub

        ''' <summary>
        ''' Returns a new default item: recurring type with numeric value 0, the name "New Item",
        ''' and the day combo set to numeric value 1.
        ''' </summary>
        Public Function CreateNewItem() As SpecialDayEventItem
            ' Initialize sets ResultValue to Nothing, so the GetItem call below creates a new item
            ' instead of overwriting the previous one.
            Initialize()

            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, 0)

            TextBoxName.Text = "New Item"
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxDay, 1)
            ' The description "New Item" is used only because GetItem finds no current item and
            ' creates one.
            ResultValue = GetItem("New Item")
            Return ResultValue
        End Function

        ''' <summary>
        ''' Builds one item per day, week or range found by the analyser for the chosen month-view
        ''' menu entry. A menu value with no case here gives an empty list.
        ''' </summary>
        Public Function CreateItemsByMonthViewMenu(ByVal item As MonthViewMenu, ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)

            Dim rValue As New List(Of SpecialDayEventItem)

            Initialize()

            ' Each helper calls Initialize before every item, which clears this name again. The
            ' name therefore only lasts when the helper's collection is empty.
            TextBoxName.Text = item.ToString


            Select Case item
                Case MonthViewMenu.ThisDay
                    rValue = GetThisDayItems(value)

                Case MonthViewMenu.DayOfMonth
                    rValue = GetDayOfMonthItems(value)

                Case MonthViewMenu.ThisWeek
                    rValue = GetThisWeekItems(value)

                Case MonthViewMenu.Week
                    rValue = GetWeekItems(value)

                Case MonthViewMenu.ThisDateRange
                    rValue = GetDateRangeItems(value)

                Case MonthViewMenu.WeekDay
                    rValue = GetWeekDayItems(value)

                Case MonthViewMenu.WeekDayOfMonth
                    rValue = GetWeekDayOfMonthItems(value)

                Case MonthViewMenu.WeekOfMonth
                    rValue = GetWeekOfMonthItems(value)

            End Select

            Return rValue
        End Function

        ''' <summary>
        ''' One Date-type item per selected day, named from the date in the application's date
        ''' format.
        ''' </summary>
        Private Function GetThisDayItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)

            Dim rValue As New List(Of SpecialDayEventItem)
            ' The recurring type is set once before the loop; each Initialize inside the loop
            ' resets the combos named "Any" and does not set this one back.
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, 0)

            For Each item As Infragistics.Win.UltraWinSchedule.Day In value.TheseDays
                ' Clears ResultValue so each pass creates and returns a separate item.
                Initialize()
                TextBoxName.Text = MonthViewMenu.ThisDay.ToString & item.Date.ToString(Application.DateFormat)
                ' Setting the previous day first makes the next assignment differ from the
                ' picker's current value, so the date change is always raised, even when the
                ' picker already showed this date.
                DateDayGraphicLinker.DateTimePicker.Value = item.Date.AddDays(-1)
                DateDayGraphicLinker.DateTimePicker.Value = item.Date
                ' GetItem copies the picker-driven control values into the new item through the
                ' linkers.
                rValue.Add(GetItem(String.Format("Day: {0}", item.Date.ToString(Application.DateFormat))))
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' One item per distinct day of the month found by the analyser, with the day combo set to
        ''' that day number.
        ''' </summary>
        Private Function GetDayOfMonthItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)
            Dim rValue As New List(Of SpecialDayEventItem)
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, 0)

            For Each dayOfMonth As Integer In value.DaysOfMonth
                Initialize()
                TextBoxName.Text = MonthViewMenu.DayOfMonth.ToString & dayOfMonth
                Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxDay, dayOfMonth)
                ' The description uses the ordinal helper for the day number, e.g. the form
                ' "{ordinal} Day Of Month" for day 3.
                rValue.Add(GetItem(String.Format("{0} Day Of Month", GetOrdinalNumber(dayOfMonth))))
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' One item per weekday found by the analyser; the weekday combo is selected by the enum's
        ''' integer value.
        ''' </summary>
        Private Function GetWeekDayItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)
            Dim rValue As New List(Of SpecialDayEventItem)
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, 0)

            For Each weekDay As DayOfWeekEnum In value.WeekDays
                Initialize()
                TextBoxName.Text = String.Concat(MonthViewMenu.WeekDay.ToString, weekDay.ToString)
                Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxWeekDay, CInt(weekDay))
                rValue.Add(GetItem(String.Format("{0}", weekDay.ToString())))
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' One item per weekday and month pair. For example, a WeekDaysInMonth entry for one month
        ''' listing Monday and Friday gives two items, one for each day in that month.
        ''' </summary>
        Private Function GetWeekDayOfMonthItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)
            Dim rValue As New List(Of SpecialDayEventItem)

            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, 0)

            For Each monthIndex As Integer In value.WeekDaysInMonth.Keys
                Dim list As List(Of DayOfWeekEnum) = value.WeekDaysInMonth(monthIndex)
                ' The dictionary key is a position in StaticMonthMenu, turned into the enum member
                ' here and then selected in the month combo by its integer value.
                Dim innerMonth As StaticMonthMenu = Tool.[Enum].GetEnumByIndex(Of StaticMonthMenu)(monthIndex)

                For Each weekDay As DayOfWeekEnum In list
                    Initialize()
                    TextBoxName.Text = String.Concat(MonthViewMenu.WeekDay.ToString, weekDay.ToString)
                    Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxWeekDay, CInt(weekDay))
                    Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxMonth, CInt(innerMonth))
                    rValue.Add(GetItem(String.Format("{0} in {1}", weekDay.ToString(), innerMonth.ToString())))
                Next
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' One WeekAndDay item per week found by the analyser, with the week combo selected by the
        ''' enum's integer value.
        ''' </summary>
        Private Function GetWeekItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)

            Dim rValue As New List(Of SpecialDayEventItem)
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, CInt(RecurringType.WeekAndDay))

            For Each item As StaticWeekMenu In value.Weeks
                Initialize()
                TextBoxName.Text = RecurringType.WeekAndDay.ToString & item.ToString
                Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxWeek, CInt(item))
                ' The ordinal in the description comes from the week member's ToolAttribute
                ' NumericValue, not from the enum's integer value.
                Dim Enum_Week_Attr As Attributes.ToolAttribute = GetEnumMemberAttribute(Of Attributes.ToolAttribute)(item)
                rValue.Add(GetItem(String.Format("{0} Week", GetOrdinalNumber(CInt(Enum_Week_Attr.NumericValue)))))
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' Like GetWeekItems, but grouped by month: one item per week and month pair, with both
        ''' combos set.
        ''' </summary>
        Private Function GetWeekOfMonthItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)

            Dim rValue As New List(Of SpecialDayEventItem)
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, CInt(RecurringType.WeekAndDay))

            For Each monthIndex As Integer In value.WeeksInMonth.Keys
                Dim list As List(Of StaticWeekMenu) = value.WeeksInMonth(monthIndex)
                Dim innerMonth As StaticMonthMenu = Tool.[Enum].GetEnumByIndex(Of StaticMonthMenu)(monthIndex)

                For Each item As StaticWeekMenu In list
                    Initialize()
                    TextBoxName.Text = RecurringType.WeekAndDay.ToString & item.ToString
                    Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxWeek, CInt(item))
                    Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxMonth, CInt(innerMonth))
                    Dim Enum_Week_Attr As Attributes.ToolAttribute = GetEnumMemberAttribute(Of Attributes.ToolAttribute)(item)
                    rValue.Add(GetItem(String.Format("{0} Week in {1}", GetOrdinalNumber(CInt(Enum_Week_Attr.NumericValue)), innerMonth.ToString)))
                Next
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' One DateRange item per connected-day span in TheseWeeks. SetDateRange fills the range
        ''' editors and the name before GetItem reads them.
        ''' </summary>
        Private Function GetThisWeekItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)
            Dim rValue As New List(Of SpecialDayEventItem)
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, CInt(RecurringType.DateRange))

            For Each item As ConnectedDays In value.TheseWeeks.Values
                Initialize()
                SetDateRange(item)
                rValue.Add(GetItem(String.Format("Date Range: {0}", item.ToString())))
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' One DateRange item per connected-day span. Here the range is written straight onto the
        ''' item rather than read from the controls.
        ''' </summary>
        Private Function GetDateRangeItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)

            Dim rValue As New List(Of SpecialDayEventItem)
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, CInt(RecurringType.DateRange))

            For Each item As ConnectedDays In value.DateRanges
                Initialize()
                TextBoxName.Text = RecurringType.DateRange.ToString & item.ToString

                ' The item is created before the range linkers are moved, so the controls it
                ' copies still hold the values left by Initialize.
                Dim dayItem As SpecialDayEventItem = GetItem(String.Format("Date Range: {0}", item.ToString))
                ' The item's range comes from this explicit call; the two SetDate calls after it
                ' only update the displayed range editors.
                dayItem.SetDateRangeByDate(item.StartDate, item.EndDate)

                DateTimeDateRangeStart.SetDate(item.StartDate)
                DateTimeDateRangeEnd.SetDate(item.EndDate)

                rValue.Add(dayItem)
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' One DateRange item per day-of-month interval, recurring each month. Each MultipleItems
        ''' value is indexed by Interval.Start and Interval.End.
        ''' </summary>
        Private Function GetDateRangeOfMonthItems(ByVal value As DayCollectionAnalyser) As List(Of SpecialDayEventItem)

            Dim rValue As New List(Of SpecialDayEventItem)
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, CInt(RecurringType.DateRange))

            For Each item As Tool.Generic.MultipleItems(Of Interval, Integer) In value.DateRangesOfMonth
                Initialize()

                ' For example, start 5 and end 10 give "DateRange of Month [5, 10]", which is also
                ' passed to GetItem as the description.
                TextBoxName.Text = String.Format( _
                "{0} {1} [{2}, {3}]", RecurringType.DateRange.ToString, "of Month", item(Interval.Start), _
                item(Interval.End))

                Dim dayItem As SpecialDayEventItem = GetItem(TextBoxName.Text)
                dayItem.SetDateRangeOfMonth(item(Interval.Start), item(Interval.End))

                DateTimeDateRangeStart.SetDateOfMonth(item(Interval.Start))
                DateTimeDateRangeEnd.SetDateOfMonth(item(Interval.End))

                rValue.Add(dayItem)
            Next

            Return rValue
        End Function

        ''' <summary>
        ''' Returns the current item, creating it first if needed, after copying every linked
        ''' control value into it. The description and type name are used only when a new item is
        ''' created.
        ''' </summary>
        Public Overridable Function GetItem(ByVal description As String) As SpecialDayEventItem
            If ResultValue Is Nothing Then
                ' The type name is the selected type's DisplayName, or the combo text when there
                ' is no selection or the DisplayName is empty.
                ResultValue = New SpecialDayEventItem(Application, "", GetDisplayName(ComboBoxRecurringType.SelectedItem, ComboBoxRecurringType.Text), description, TextBoxName.Text)
            End If

            ' Runs for both new and existing items, so calling GetItem on a shown item overwrites
            ' its fields from the controls.
            SetValueFromControls()
            Return ResultValue
        End Function

        Private Function GetDisplayName(ByVal item As EnumEditorItem, ByVal defaultName As String) As String
            If Not item Is Nothing AndAlso Not String.IsNullOrEmpty(item.DisplayName) Then
                Return item.DisplayName
            Else
                Return defaultName
            End If
        End Function

        ''' <summary>
        ''' Linkers.Manual is raised while values flow from controls to the item and lowered
        ''' afterwards.
        ''' </summary>
        Private Sub SetValueFromControls()
            Me.Linkers.Manual = True
            Me.Linkers.SetValuesFromControls()
            Me.Linkers.Manual = False
        End Sub

        ''' <summary>
        ''' Loads an existing item into the controls without letting the selection handlers rewrite
        ''' it. ShowItemOn still lets the type handler fix panel visibility.
        ''' </summary>
        Public Overridable Sub ShowItem(ByVal item As SpecialDayEventItem)
            Me.Linkers.Manual = True
            Me.Manual = True
            Me.ShowItemOn = True
            ' Setting ResultValue moves the forwarding handler to this item and may fill the
            ' calendar combo first.
            ResultValue = item

            ' Reference items are shown by selecting their calendar. Every other type pushes each
            ' linked property into its control.
            If item.DataType = RecurringType.Reference Then

                ' The key's position in Calendars.Keys is used directly as the calendar combo
                ' index, so the combo must list the calendars in that same order. If no key
                ' matches, the controls are left unchanged.
                For i = 0 To Application.PlatForm.DataManager.Calendars.Keys.Count - 1

                    If item.ReferenceIndex = Application.PlatForm.DataManager.Calendars.Keys(i) Then
                        Tool.[Enum].SetDefaultItemByName(ComboBoxType, RecurringType.Reference.ToString())
                        CalendarEntryProperties.ComboBoxCalendar.SelectedIndex = i
                        TextBoxName.Text = item.Name

                        Exit For
                    End If

                Next
            Else
                ' Each linker is tried on its own, so an exception from one property does not stop
                ' the remaining controls from being filled.
                For Each link As Linker In Linkers
                    Try
                        link.SetControlValue()
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' The flags are cleared only after every control is set, so the handlers never see a
            ' half-loaded item.
            Me.Linkers.Manual = False
            Me.Manual = False
            Me.ShowItemOn = False
        End Sub

        ''' <summary>
        ''' Builds a Date-type item for one static day menu entry. value.Item must hold a value
        ''' convertible to Integer that is a StaticDayMenu member.
        ''' </summary>
        Public Function StaticDays(ByVal value As Attributes.ToolAttribute) As SpecialDayEventItem
            Dim innerDay As StaticDayMenu = CInt(CObj(value.Item))
            Initialize()
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, 0)
            TextBoxName.Text = MonthViewMenu.DayOfMonth.ToString & innerDay.ToString
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxDay, CInt(innerDay))
            Return GetItem(String.Format("{0}", innerDay.ToString))
        End Function

        ''' <summary>
        ''' Same as StaticDays, but selects a weekday in the weekday combo.
        ''' </summary>
        Public Function StaticWeekDays(ByVal value As Attributes.ToolAttribute) As SpecialDayEventItem
            Dim innerDay As StaticWeekDayMenu = CInt(CObj(value.Item))
            Initialize()
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, 0)
            TextBoxName.Text = MonthViewMenu.WeekDay.ToString & innerDay.ToString
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxWeekDay, CInt(innerDay))
            Return GetItem(String.Format("{0}", innerDay.ToString))
        End Function

        ''' <summary>
        ''' Same pattern for a static week entry, with the WeekAndDay recurring type.
        ''' </summary>
        Public Function StaticWeeks(ByVal value As Attributes.ToolAttribute) As SpecialDayEventItem
            Dim innerWeek As StaticWeekMenu = CInt(CObj(value.Item))
            Initialize()
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxRecurringType, CInt(RecurringType.WeekAndDay))
            TextBoxName.Text = MonthViewMenu.Week.ToString & innerWeek.ToString
            Tool.[Enum].SetDefaultItemByNumericValue(ComboBoxWeek, CInt(innerWeek))
            Return GetItem(String.Format("{0}", innerWeek.ToString))
        End Function

#End Region

        ''' <summary>
        ''' Returns True for every state; no check is made.
        ''' </summary>
        Private Function IsDataValid() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Turns a combo selection into the enum member at the item's Index. A Nothing or
        ''' non-EnumEditorItem selection gives the default value of T.
        ''' </summary>
        Protected Overridable Function GetEnumItemBySelectedObject(Of T)(value As Object) As T
            If value Is Nothing OrElse Not TypeOf value Is EnumEditorItem Then
                Return Nothing
            End If
            Return Tool.Enum.GetEnumByIndex(Of T)(DirectCast(value, EnumEditorItem).Index)
        End Function

        ''' <summary>
        ''' Gives the selected item's NumericValue, or 0 when there is no selection or the selection
        ''' is not an EnumEditorItem, since any exception is caught.
        ''' </summary>
        Private Function GetIntegerNumber(ByVal value As ComboBox) As Integer
            Try
                Return CType(value.SelectedItem, EnumEditorItem).NumericValue
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Refreshes the panel layout for the new type on user changes, and also during ShowItem
        ''' even though Manual is set then.
        ''' </summary>
        Private Sub ComboBoxTypeSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            If (Not Me.Manual OrElse Me.ShowItemOn) Then
                FillFields(ComboBoxType.SelectedItem)
            End If
        End Sub

        ''' <summary>
        ''' Writes the chosen calendar key into the current item only when the user changes it on a
        ''' Reference item; changes made under Manual are ignored.
        ''' </summary>
        Private Sub ComboBoxCalendarSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            If (Not Me.Manual AndAlso Not Me.ComboBoxCalendar.SelectedItem Is Nothing _
                AndAlso Not Me.ResultValue Is Nothing AndAlso Me.ResultValue.DataType = RecurringType.Reference) Then
                Me.ResultValue.ReferenceIndex = CType(Me.ComboBoxCalendar.SelectedItem, ComboBoxItem).Key
            End If
        End Sub

#Region " Change Enterprise regarding to the type "

        ''' <summary>
        ''' Shows the sub-panels that apply to the chosen recurring type, resets the combos to
        ''' "Any", and for user changes picks a default value. For example, DateRange shows only the
        ''' range and spacer panels and hides the single-date panel.
        ''' </summary>
        Private Sub FillFields(ByVal item As EnumEditorItem)
            ' item must not be Nothing, since GetEnumByItem reads its DisplayName.
            Dim value As RecurringType = GetEnumByItem(item)
            CalendarEntryProperties.PanelWeekDay.Visible = IsWeekDayVisible(value)
            CalendarEntryProperties.PanelDay.Visible = IsDayVisible(value)
            CalendarEntryProperties.PanelWeek.Visible = IsWeekVisible(value)
            CalendarEntryProperties.PanelMonth.Visible = IsMonthVisible(value)
            CalendarEntryProperties.PanelYear.Visible = IsYearVisible(value)
            CalendarEntryProperties.PanelReference.Visible = (value = RecurringType.Reference)

            CalendarEntryProperties.PanelDateRange.Visible = IsRangeVisible(value)

            CalendarEntryProperties.PanelDateTimePicker.Visible = IsDateTimePickerVisible(value)

            ' The single-date panel and the range panel are shown exclusively: exactly one of the
            ' two is visible for any type.
            CalendarEntryProperties.PanelDate.Visible = Not IsRangeVisible(value)

            CType(CalendarEntryProperties.GroupBoxDate, Control).Visible = Not value = RecurringType.Reference

            ' The spacer follows the range panel's visibility, which has just been set above.
            CalendarEntryProperties.PanelSpace.Visible = CalendarEntryProperties.PanelDateRange.Visible

            ' The combos are reset on every type change, so values chosen under the previous type
            ' do not carry over.
            ResetComboBoxToAny(CalendarEntryProperties.Controls)

            ' Default selections are skipped under Manual, so loading or rebuilding does not
            ' overwrite the shown values.
            If Not Me.Manual Then

                Select Case value
                    Case RecurringType.Date
                        ' Selects position 1 in the day combo, which follows the reset to "Any".
                        CalendarEntryProperties.ComboBoxDay.SelectedIndex = 1

                    Case RecurringType.Reference
                        ' Keeps the current calendar position, or uses 0 when none is selected.
                        Dim index As Integer = IIf(CalendarEntryProperties.ComboBoxCalendar.SelectedIndex >= 0, CalendarEntryProperties.ComboBoxCalendar.SelectedIndex, 0)

                        If CalendarEntryProperties.ComboBoxCalendar.Items.Count > 0 Then
                            ' Clearing the selection before setting it again makes the index
                            ' always change, so ComboBoxCalendarSelectedIndexChanged runs and
                            ' stores the ReferenceIndex even when the same calendar stays
                            ' selected.
                            CalendarEntryProperties.ComboBoxCalendar.SelectedIndex = -1
                            CalendarEntryProperties.ComboBoxCalendar.SelectedIndex = index
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' The visibility rules below are pure maps from RecurringType; FillFields combines them.
        ''' </summary>
        Private Function IsWeekDayVisible(ByVal item As RecurringType) As Boolean
            Select Case item
                Case RecurringType.Date, RecurringType.WeekAndDay
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The day panel is hidden for DateRange, WeekAndDay and Reference and shown for every
        ''' other type.
        ''' </summary>
        Private Function IsDayVisible(ByVal item As RecurringType) As Boolean
            Select Case item
                Case RecurringType.DateRange, RecurringType.WeekAndDay, RecurringType.Reference
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Only Date shows the year panel.
        ''' </summary>
        Private Function IsYearVisible(ByVal item As RecurringType) As Boolean
            Select Case item
                Case RecurringType.Date
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The month panel is hidden for Reference and DateRange.
        ''' </summary>
        Private Function IsMonthVisible(ByVal item As RecurringType) As Boolean
            Select Case item
                Case RecurringType.Reference, RecurringType.DateRange
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Only DateRange shows the range panel; FillFields uses the inverse for the single-date
        ''' panel.
        ''' </summary>
        Private Function IsRangeVisible(ByVal item As RecurringType) As Boolean
            Select Case item
                Case RecurringType.DateRange
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The week panel is hidden for Date, DateRange and Reference.
        ''' </summary>
        Private Function IsWeekVisible(ByVal item As RecurringType) As Boolean
            Select Case item
                Case RecurringType.Date, RecurringType.DateRange, RecurringType.Reference
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' The date picker panel is hidden for Reference, WeekAndDay and DateRange.
        ''' </summary>
        Private Function IsDateTimePickerVisible(ByVal item As RecurringType) As Boolean
            Select Case item
                Case RecurringType.Reference, RecurringType.WeekAndDay, RecurringType.DateRange
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Finds the RecurringType whose DisplayName attribute equals the item's DisplayName. If
        ''' none matches, the result is Date.
        ''' </summary>
        Private Function GetEnumByItem(ByVal item As EnumEditorItem) As RecurringType
            For Each enumValue In System.Enum.GetValues(GetType(RecurringType))

                If GetEnumMemberAttribute(Of DisplayNameAttribute)(CType(enumValue, RecurringType)).DisplayName.Equals(item.DisplayName) Then
                    Return CType(enumValue, RecurringType)
                End If

            Next

            Return RecurringType.Date
        End Function

        ''' <summary>
        ''' Selects the first item whose NumericValue equals the given number; with no match the
        ''' selection is left as it was.
        ''' </summary>
        Private Sub SelectComboBoxItem(ByVal ComboBox As ComboBox, ByVal index As Integer)
            For Each Tmp_ComboBoxItem As EnumEditorItem In ComboBox.Items

                If Tmp_ComboBoxItem.NumericValue.Equals(index) Then
                    ComboBox.SelectedItem = Tmp_ComboBoxItem
                    Return
                End If

            Next
        End Sub

        ''' <summary>
        ''' Builds a Date from the year, month and day combos' numeric values. It throws if any
        ''' combo has no selection or the values form no real date, such as day 31 in month 4.
        ''' </summary>
        Private Function GetSelectedDate() As Date
            Return New Date _
            (GetItemNumericValue(CalendarEntryProperties.ComboBoxYear), GetItemNumericValue(CalendarEntryProperties.ComboBoxMonth), _
             GetItemNumericValue(CalendarEntryProperties.ComboBoxDay))
        End Function

        ''' <summary>
        ''' Casts the selection without a check, so a missing or different item type throws.
        ''' </summary>
        Private Function GetItemNumericValue(ByVal combo As ComboBox) As Integer
            Return CType(combo.SelectedItem, EnumEditorItem).NumericValue
        End Function

#End Region

#End Region

#Region " IDisposable Support "

        ''' <summary>
        ''' Detaches handlers before disposing the panel, combos, linkers and period manager, so no
        ''' event reaches a disposed control.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.Disposed Then
                If disposing Then
                    ' RemoveHandlers reads the combos and linkers, so it must run before any of
                    ' them is disposed.
                    RemoveHandlers()
                    Tool.RunTime.Dispose(CalendarEntryProperties)
                    Tool.RunTime.Dispose(ComboBoxCalendar)
                    Tool.RunTime.Dispose(ComboBoxDay)
                    Tool.RunTime.Dispose(ComboBoxMonth)
                    Tool.RunTime.Dispose(ComboBoxPriority)
                    Tool.RunTime.Dispose(ComboBoxRecurringType)
                    Tool.RunTime.Dispose(ComboBoxType)
                    Tool.RunTime.Dispose(ComboBoxWeek)
                    Tool.RunTime.Dispose(ComboBoxWeekDay)
                    Tool.RunTime.Dispose(ComboBoxYear)
                    Tool.RunTime.Dispose(DateDayGraphicLinker)
                    Tool.RunTime.Dispose(DateTimeDateRangeEnd)
                    Tool.RunTime.Dispose(DateTimeDateRangeStart)
                    Tool.RunTime.Dispose(ScheduleEffectivePeriodManager)
                    Tool.RunTime.Dispose(TextBoxName)
                End If
            End If

            ' Disposed is set on every call. Through OnPropertyChanging it also raises
            ' PropertyChanged with "Disposed".
            Me.Disposed = True
        End Sub

        ''' <summary>
        ''' Standard dispose pattern: the work is in Dispose(Boolean), and finalization is
        ''' suppressed afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " Public Functions "

        ''' <summary>
        ''' Puts the span's dates into the range editors and names the entry from both dates in the
        ''' application's date format, e.g. "DateRange [start, end]".
        ''' </summary>
        Public Sub SetDateRange(ByVal value As ConnectedDays)
            Me.CalendarEntryProperties.StartRange.DateTimeEditor.Value = value.StartDate
            Me.CalendarEntryProperties.EndRange.DateTimeEditor.Value = value.EndDate
            Me.CalendarEntryProperties.TextBoxName.Text = String.Format("{0} [{1}, {2}]", RecurringType.DateRange.ToString(), value.StartDate.ToString(Me.Application.DateFormat), value.EndDate.ToString(Me.Application.DateFormat))
        End Sub

        ''' <summary>
        ''' Sets the range linkers to the given day numbers with month and year "Any", so the range
        ''' repeats each month. The day numbers are cast straight to StaticDayMenu.
        ''' </summary>
        Public Sub SetDateRangeOfMonth(ByVal startDay As Integer, ByVal endDay As Integer)
            Me.DateTimeDateRangeStart.Day = CType(startDay, StaticDayMenu)
            Me.DateTimeDateRangeStart.Month = StaticMonthMenu.Any
            Me.DateTimeDateRangeStart.Year = StaticYearMenu.Any
            Me.DateTimeDateRangeEnd.Day = CType(endDay, StaticDayMenu)
            Me.DateTimeDateRangeEnd.Month = StaticMonthMenu.Any
            Me.DateTimeDateRangeEnd.Year = StaticYearMenu.Any

            ' For example, days 1 and 15 give "DateRange of Month [1, 15]".
            Me.CalendarEntryProperties.TextBoxName.Text = String.Format("{0} [{1}, {2}]", RecurringType.DateRange.ToString() & " of Month", startDay, endDay)
        End Sub

        ''' <summary>
        ''' Resets the editor for a new item; every item builder calls this before setting controls.
        ''' </summary>
        Public Sub Initialize()
            ' With ResultValue cleared, the next GetItem creates a new item instead of changing
            ' the last one.
            ResultValue = Nothing
            CalendarEntryProperties.TextBoxName.Text = String.Empty
            ResetComboBoxToAny(CalendarEntryProperties.Controls)
        End Sub

        ''' <summary>
        ''' Selects the item named "Any" in every ComboBox inside the panel, searching nested
        ''' containers. A combo's own child controls are not searched.
        ''' </summary>
        Private Sub ResetComboBoxToAny(ByVal items As Control.ControlCollection)
            For Each Obj As Control In items
                Dim combobox As ComboBox = TryCast(Obj, ComboBox)

                If Not combobox Is Nothing Then
                    Tool.[Enum].SetDefaultItemByName(combobox, "Any")
                Else
                    ResetComboBoxToAny(Obj.Controls)
                End If
            Next
        End Sub

#End Region

#Region " Private Functions "

#Region " Initialization function "

        ''' <summary>
        ''' Creates the three date linkers over the panel's editors, then collects the Link
        ''' attributes into the shared LinkerCollection.
        ''' </summary>
        Private Sub InitializeLinkers()
            ' The single-date linker gets False as its last argument and the two range linkers get
            ' True.
            Me.DateDayGraphicLinker = New DayGraphicLinker(Me, CalendarEntryProperties.DateTimeEditor, CalendarEntryProperties.ComboBoxDay, CalendarEntryProperties.ComboBoxMonth, CalendarEntryProperties.ComboBoxYear, False)
            Me.DateTimeDateRangeEnd = New DayGraphicLinker(Me, CalendarEntryProperties.EndRange.DateTimeEditor, CalendarEntryProperties.EndRange.ComboBoxDay, CalendarEntryProperties.EndRange.ComboBoxMonth, CalendarEntryProperties.EndRange.ComboBoxYear, True)
            Me.DateTimeDateRangeStart = New DayGraphicLinker(Me, CalendarEntryProperties.StartRange.DateTimeEditor, CalendarEntryProperties.StartRange.ComboBoxDay, CalendarEntryProperties.StartRange.ComboBoxMonth, CalendarEntryProperties.StartRange.ComboBoxYear, True)
            ' This manager's own Link properties bind to the item held in ResultValue, with no
            ' name prefix.
            Tool.Generic.InitializeLinkers(Me, GetType(SpecialDayEventItem), "ResultValue", Me.Linkers, String.Empty)
            ' The range linkers' properties bind to their CurrentItem under the "Start" and "End"
            ' prefixes, matching the Link names on DateTimeDateRangeStart and
            ' DateTimeDateRangeEnd.
            Tool.Generic.InitializeLinkers(Me.DateTimeDateRangeStart, GetType(SpecialDayEventItem), "CurrentItem", Me.Linkers, "Start")
            Tool.Generic.InitializeLinkers(Me.DateTimeDateRangeEnd, GetType(SpecialDayEventItem), "CurrentItem", Me.Linkers, "End")
        End Sub

#End Region

#End Region

#Region " Control owner "

        ''' <summary>
        ''' Reports whether the control lies anywhere within this manager's properties panel.
        ''' </summary>
        Public Function IsControlOwner(ByVal ctrl As Control) As Boolean Implements IControlManager.IsControlOwner
            Return Tool.RunTime.IsControlIncluded(ctrl, CalendarEntryProperties.Controls)
        End Function

#End Region

#Region " Property changing "

        ''' <summary>
        ''' Raises PropertyChanged, with the new value before the old one, only when the Tool helper
        ''' reports a change, and returns that result.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
            If Tool.RunTime.OnPropertyChanging(Of CalendarEntryManager)(Me, reference, value, name) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
                Return True
            Else
                Return False
            End If
        End Function

#End Region

#Region " Events "

#Region " CalendarEntryManager "

        ''' <summary>
        ''' Mirrors the application's ControlType into this manager; the resulting change event
        ''' rebuilds the type list.
        ''' </summary>
        Private Sub ApplicationEntryPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
            Select Case e.PropertyName
                Case "ControlType"
                    ControlType = e.NewPropertyValue
            End Select
        End Sub

        ''' <summary>
        ''' The manager handles its own PropertyChanged event, so reactions to its property setters
        ''' are routed through here. Forwarded linker events also pass through but match no case.
        ''' </summary>
        Private Sub CalendarEntryPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs) Handles Me.PropertyChanged
            Select Case e.PropertyName
                Case "Application"
                    'Do nothing
                Case "CalendarEntryProperties"
                    ' Everything that depends on the panel is built here, which is why the
                    ' constructor sets Application before CalendarEntryProperties.
                    Initialization()

                ' Only the current item forwards its changes: the handler moves from the old item
                ' to the new one.
                Case "ResultValue"
                    If Not e.OldPropertyValue Is Nothing Then
                        RemoveHandler DirectCast(e.OldPropertyValue, SpecialDayEventItem).PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
                    End If

                    If Not e.NewPropertyValue Is Nothing Then
                        AddHandler DirectCast(e.NewPropertyValue, SpecialDayEventItem).PropertyChanged, AddressOf DateDayGraphicLinkerPropertyChanged
                    End If

                    ' The calendar combo is filled lazily, the first time an item is assigned
                    ' while the combo is empty and calendars exist.
                    If ((Not e.NewPropertyValue Is Nothing) AndAlso ComboBoxCalendar.Items.Count = 0 AndAlso Application.PlatForm.DataManager.Calendars.Count > 0) Then
                        FillCalendar()
                    End If

                ' The type list changes only on panels whose type can be changed. Manual is raised
                ' so the rebuild does not run FillFields.
                Case "ControlType"
                    If Me.CalendarEntryProperties.TypeChangeable Then
                        Me.Manual = True
                        FillType()
                        Me.Manual = False
                    End If

            End Select
        End Sub

#End Region

#Region " Components "

        ''' <summary>
        ''' Re-raises date, list view item and appointment changes from the linkers and the current
        ''' item as this manager's own event, keeping the original args.
        ''' </summary>
        Private Sub DateDayGraphicLinkerPropertyChanged(sender As Object, e As PropertyChangedArgs)

            Select Case e.PropertyName
                Case "DateChanged", "ListViewItem", "Appointments"
                    RaiseEvent PropertyChanged(Me, e)
            End Select

        End Sub

#End Region

#End Region

#Region " Selected Object "

        ''' <summary>
        ''' The entry editor reports no selected items and no error status to the IControlManager
        ''' contract.
        ''' </summary>
        Public Function SelectedItemsCount() As Integer Implements IControlManager.SelectedItemsCount
            Return 0
        End Function

        Public Function GetItemsStatus() As Model.Enums.ItemStats Implements IControlManager.GetItemsStatus
            Return ItemStats.NoError
        End Function

        ''' <summary>
        ''' Applies application-wide edit commands to the name text box, but only when that box sent
        ''' the request and the manager has focus.
        ''' </summary>
        Protected Sub ApplicationEditingRequest(ByVal sender As Object, ByVal e As EditingRequestArgs)

            If e.Owner Is Me.TextBoxName AndAlso Me.Focused Then

                ' The command item's text is parsed into an EditMenu member; unhandled members do
                ' nothing.
                Select Case Tool.[Enum].GetEnumValueByString(Of EditMenu)(e.Command.Item.ToString())
                    Case EditMenu.Copy
                        ' Copy does nothing with an empty selection; otherwise it replaces the
                        ' clipboard contents with the selected text.
                        If Not String.IsNullOrEmpty(Me.TextBoxName.SelectedText) Then
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(Me.TextBoxName.SelectedText)
                        End If

                    Case EditMenu.Delete

                        ' With no selection, Delete removes the character after the caret, like
                        ' the Delete key. For example, "abc" with the caret at 1 becomes "ac"; at
                        ' the end of the text nothing is removed.
                        If String.IsNullOrEmpty(Me.TextBoxName.SelectedText) AndAlso Me.TextBoxName.SelectionStart < Me.TextBoxName.Text.Length Then
                            Me.TextBoxName.SelectionLength = 1
                        End If

                        Me.TextBoxName.SelectedText = ""

                    ' Paste replaces the current selection, or inserts at the caret, with the
                    ' clipboard text.
                    Case EditMenu.Paste
                        Me.TextBoxName.SelectedText = My.Computer.Clipboard.GetText()
                End Select

            End If

        End Sub

#End Region

    End Class

End Namespace
