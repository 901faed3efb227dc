Imports System.Reflection
Imports System.ComponentModel
Imports NLog
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Tool.Generic
Imports Braretix.Scheduler.Model.Enums

Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Managers
    ''' <summary>
    ''' Groups a selection of Day items into the collections behind the month-view and date-range
    ''' context menu captions. GroupsConstruction rebuilds them on each call, and the properties
    ''' return the live collections, so callers see the state of the last call.
    ''' </summary>
    Public Class DayCollectionAnalyser

#Region "PROPERTIES (Private)"

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.UI)

        Private m_Application As SchedulerApplication
        Private m_TheseDays As New List(Of Infragistics.Win.UltraWinSchedule.Day)
        Private m_TheseWeeks As New Dictionary(Of Integer, ConnectedDays)
        Private m_DateRanges As New List(Of ConnectedDays)
        Private m_DateRangeMonth As New List(Of MultipleItems(Of Interval, Integer))
        Private m_Weeks As New List(Of StaticWeekMenu)
        Private m_WeeksInMonth As New Dictionary(Of Integer, List(Of StaticWeekMenu))
        Private m_WeekDays As New List(Of DayOfWeekEnum)
        Private m_WeekDaysInMonth As New Dictionary(Of Integer, List(Of DayOfWeekEnum))
        Private m_DaysOfMonth As New List(Of Integer)
#End Region

#Region "PROPERTIES (Public)"
        Public Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal value As SchedulerApplication)
                m_Application = value
            End Set
        End Property

        ''' <summary>
        ''' Collection d'informations visant à décrire les différents éléments d'une collection de Day
        ''' En Entrée, on a une collection de Day. 
        ''' A partir de cette collection, on calcule les propriétés ci dessous afin de renseigner l'utilisateur avec les descriptions correspondantes
        ''' </summary>
        Public ReadOnly Property TheseDays As List(Of Infragistics.Win.UltraWinSchedule.Day)
            Get
                Return m_TheseDays
            End Get
        End Property

        ''' <summary>
        ''' Dictionnaire accessible par hypersearch, avec en clef l'indice de la semaine dans le mois, et en attribut la plage de numéro de semaine
        ''' </summary>
        Public ReadOnly Property TheseWeeks As Dictionary(Of Integer, ConnectedDays)
            Get
                Return m_TheseWeeks
            End Get
        End Property

        ''' <summary>
        ''' Liste des plages de dates (plus petite/plus grande date de la plage de dates). S'il n'y a pas 2 dates qui se suivent,
        ''' la collection est vide.
        ''' </summary>
        ''' <returns>List of ConnectedDays</returns>
        Public ReadOnly Property DateRanges As List(Of ConnectedDays)
            Get
                Return m_DateRanges
            End Get
        End Property

        ''' <summary>
        ''' Liste des semaines (off, on, etc..)
        ''' </summary>
        Public ReadOnly Property Weeks As List(Of StaticWeekMenu)
            Get
                Return m_Weeks
            End Get
        End Property

        ''' <summary>
        ''' Dictionnaire accessible par hypersearch avec par clef le numéro du mois concerné, et en attribut la liste des semaines recensées (off, on, etc...)
        ''' Par exemple, dans le mois Octobre, les semaines déclarées sont First Week, Second Week, etc... (indépendamment au numéro de semaine dans l'année!)
        ''' </summary>
        Public ReadOnly Property WeeksInMonth As Dictionary(Of Integer, List(Of StaticWeekMenu))
            Get
                Return m_WeeksInMonth
            End Get
        End Property

        ''' <summary>
        ''' Semaine des jours (monday, sunday, etc...)
        ''' </summary>
        Public ReadOnly Property WeekDays As List(Of DayOfWeekEnum)
            Get
                Return m_WeekDays
            End Get
        End Property

        ''' <summary>
        ''' Jour de la semaine (monday, sunday, etc...) par mois
        ''' </summary>
        Public ReadOnly Property WeekDaysInMonth As Dictionary(Of Integer, List(Of DayOfWeekEnum))
            Get
                Return m_WeekDaysInMonth
            End Get
        End Property

        ''' <summary>
        ''' Jours dans le mois (jours 1-31)
        ''' </summary>
        Public ReadOnly Property DaysOfMonth As List(Of Integer)
            Get
                Return m_DaysOfMonth
            End Get
        End Property

        ''' <summary>
        ''' Liste des plages de dates pour un mois donné. La propriété (Interval) de Couple est une énumération (Start, End) et
        ''' la propriété (Value) contient le numéro du mois.
        ''' SI dans ce mois, toutes les dates du mois ne sont pas concernés (ie 1-29 ou 2-28...): liste vide.
        ''' </summary>
        ''' <returns>List of MultipleItems(of Interval, Integer)</returns>
        Public ReadOnly Property DateRangesOfMonth As List(Of MultipleItems(Of Interval, Integer))
            Get
                Return m_DateRangeMonth
            End Get
        End Property

#End Region

#Region "CONSTRUCTOR"

        ''' <summary>
        ''' app supplies the DateFormat used for every range and caption. It is dereferenced as soon
        ''' as GroupsConstruction gets a non-empty list.
        ''' </summary>
        Public Sub New(ByVal app As SchedulerApplication)
            Me.m_Application = app
        End Sub

#End Region

#Region "METHODS"


        ''' <summary>
        ''' Creates collections of elements
        ''' </summary>
        Public Sub GroupsConstruction(ByVal items As List(Of Infragistics.Win.UltraWinSchedule.Day))

            'Create a sorted list of days (according to date)
            Dim dayList As New SortedList(Of Date, Day)
            ' InitializeCollections empties every collection except DateRangesOfMonth, which
            ' DateRangeOfMonthConstruction clears itself. The steps after the loop depend on their
            ' order. DateRangeConstruction strips the days covered by multi-day ranges out of
            ' TheseDays, so the day-of-month collection built last counts only days outside any
            ' range. DateRangeOfMonthConstruction needs DateRanges already reduced to multi-day
            ' ranges.
            Me.InitializeCollections()
            'Loop day list
            For Each d As Infragistics.Win.UltraWinSchedule.Day In items
                ' Days feed every grouping in input order, so the lists keep first-seen order, not
                ' date order. A date that appears twice in items makes dayList.Add throw
                ' ArgumentException, leaving the collections partly filled.
                Dim weekEnum As StaticWeekMenu = GetWeekEnumItem(d)
                'Add Day entity in sorted collection
                Me.TheseDays.Add(d)
                'Add Months and Weeks (weeklist off, on...)
                Me.DictionaryListCheck(Of Integer, StaticWeekMenu)(d.Month.MonthNumber, weekEnum, Me.WeeksInMonth)
                'Add weeks into weeklist
                Me.ListCheck(Of StaticWeekMenu)(weekEnum, Me.Weeks)
                'Add days into weekdaylist
                Me.DictionaryListCheck(Of Integer, DayOfWeekEnum)(d.Month.MonthNumber, d.DayOfWeek.DayOfTheWeek, Me.WeekDaysInMonth)
                Me.ListCheck(Of DayOfWeekEnum)(d.DayOfWeek.DayOfTheWeek, Me.WeekDays)
                'Add weeks into theseweeks collection
                Me.DictionaryCheck(Of Integer, ConnectedDays)(d.Week.WeekNumber, New ConnectedDays(Me.Application.DateFormat, d.Week.FirstDate, d.Week.LastDate), Me.TheseWeeks)
                'Add Days into Day Sorted List
                dayList.Add(d.Date, d)
            Next

            'Create Date List
            Me.DateRangeConstruction(dayList)

            'DateRangeOfMonths: Make sure this is called after DateRangeConstruction!
            Me.DateRangeOfMonthConstruction(Me.DateRanges)

            'Create DayOfMonth collection
            Me.CreateSingleDayInMonthColllection()

        End Sub

        Private Sub DateRangeConstruction(ByVal items As SortedList(Of Date, Day))

            '1) Create a daterange list
            Dim range As ConnectedDays = Nothing

            ' SortedList values come out in ascending date order, so a date that IsConnecting
            ' rejects closes the current range for good, and ranges are added in ascending order.
            For Each d As Infragistics.Win.UltraWinSchedule.Day In items.Values
                If range Is Nothing Then
                    'Starts with the first item
                    range = New ConnectedDays(Me.Application.DateFormat, d.Date, d.Date)
                ElseIf range.IsConnecting(d.Date) Then
                    'Then compares the next dates with the current range. If it's comprised, then, ConectedDays will be expanded with the date
                    range.UpdateRange(d.Date)
                Else
                    'If not it, is added to the collection
                    DateRanges.Add(range)
                    'and the new ConnectedDays object is updated with a new ConnectedDays object
                    range = New ConnectedDays(Me.Application.DateFormat, d.Date, d.Date)
                End If
            Next
            'Add last item
            If range IsNot Nothing Then DateRanges.Add(range)

            '2) Remove single days in date ranges
            For i As Integer = DateRanges.Count - 1 To 0 Step -1
                ' Walking backwards keeps the indexes of unvisited ranges valid while ranges are
                ' removed.
                range = DateRanges(i)
                'Removes all instances of "single days" day in datarange
                If range.IsSingleDay() Then
                    ' A single-day range is dropped and its day stays in TheseDays, so it is
                    ' offered as a single day rather than a date range.
                    DateRanges.Remove(range)
                Else
                    'A partir de single DateRange, on supprime le Day dans chaque range correspondant
                    RemoveSingleDayInDateRange(range)
                End If
            Next

        End Sub

        Private Sub RemoveSingleDayInDateRange(ByVal dateRange As ConnectedDays)
            ' Backwards, so removing a day does not shift the days still to be checked.
            For i As Integer = Me.TheseDays.Count - 1 To 0 Step -1
                Dim d As Infragistics.Win.UltraWinSchedule.Day = Me.TheseDays.Item(i)
                If dateRange.IsInsideRange(d.Date) Then
                    Me.TheseDays.Remove(d)
                End If
            Next
        End Sub

        Private Sub CreateSingleDayInMonthColllection()

            Me.DaysOfMonth.Clear()
            For Each d As Infragistics.Win.UltraWinSchedule.Day In TheseDays
                ' TheseDays no longer holds days inside multi-day ranges, so only the remaining
                ' days contribute their day numbers, each once.
                Me.ListCheck(Of Integer)(d.DayNumber, Me.DaysOfMonth)
            Next

        End Sub

        ''' <summary>
        ''' Maps the date ranges onto day numbers 1-31, whatever their month or year, then lists the
        ''' runs of marked numbers. Example: ranges 3-5 May and 28 June-2 July mark 1-5 and 28-31,
        ''' giving [1, 5] and [28, 31].
        ''' </summary>
        Private Sub DateRangeOfMonthConstruction(ByVal value As List(Of ConnectedDays))

            '1) Check if each of the dates (1-31) is present in a date range
            Dim tabDays(30) As Boolean
            ' tabDays(30) has 31 slots; index n - 1 stands for day n.
            For Each dateRange As ConnectedDays In value
                ' A range whose start day is after its end day crossed a month boundary, so it
                ' covers the start day to 31 and then 1 to the end day.
                ' A range of 28 days or more may run through whole months, so its dates are marked
                ' one by one.
                If dateRange.EndDate.Subtract(dateRange.StartDate).Days >= 28 Then
                    Dim current As Date = dateRange.StartDate
                    While current <= dateRange.EndDate
                        tabDays(current.Day - 1) = True
                        current = current.AddDays(1)
                    End While
                ElseIf dateRange.StartDate.Day <= dateRange.EndDate.Day Then
                    For i As Integer = dateRange.StartDate.Day To dateRange.EndDate.Day
                        tabDays(i - 1) = True
                    Next
                Else
                    'Fabrication ==>l = StartDate.Day, 31
                    For i As Integer = dateRange.StartDate.Day To 31
                        tabDays(i - 1) = True
                    Next
                    'Puis, de 1 à l'EndDate.Day
                    For i As Integer = 1 To dateRange.EndDate.Day
                        tabDays(i - 1) = True
                    Next

                End If

            Next

            'Then determine which range can be formed
            Me.DateRangesOfMonth.Clear()
            Dim dayRange As Couple(Of Integer, Integer) = Nothing
            ' allDays becomes True as soon as any day number 1-31 is unmarked. If it stays False,
            ' every day number is covered, and the list is emptied below, which disables the
            ' caption.
            Dim allDays As Boolean = False
            For i As Integer = 0 To 30

                If tabDays(i) Then
                    If dayRange Is Nothing Then
                        dayRange = New Couple(Of Integer, Integer)(i + 1, i + 1)
                    Else
                        ' Extends the open run by one day number; ItemA keeps its first day.
                        dayRange.ItemB += 1
                    End If
                Else
                    'Create dateRangeOfMonth (if some)
                    If dayRange IsNot Nothing Then
                        ' An unmarked day closes the open run.
                        Me.DateRangesOfMonth.Add(Me.GetMultipleItems(dayRange.ItemA, dayRange.ItemB))
                        dayRange = Nothing
                    End If
                    allDays = True 'At least, one date is missing in any of the date range
                End If
            Next
            'Create last
            If dayRange IsNot Nothing Then Me.DateRangesOfMonth.Add(Me.GetMultipleItems(dayRange.ItemA, dayRange.ItemB))

            'Create empty range
            If Not allDays Then Me.DateRangesOfMonth.Clear()

        End Sub

        ''' <summary>
        ''' Pairs Interval.Start with the first day number and Interval.End with the last, which is
        ''' how GetDateRangeOfMonthDescription reads them back.
        ''' </summary>
        Private Function GetMultipleItems(ByVal startnumber As Integer, endNumber As Integer) As MultipleItems(Of Interval, Integer)
            Return New MultipleItems(Of Interval, Integer)(Parameters(Interval.Start, Interval.End), Parameters(startnumber, endNumber))

        End Function


        Private Sub InitializeCollections()
            Me.DateRanges.Clear()
            Me.TheseDays.Clear()
            Me.WeeksInMonth.Clear()
            Me.Weeks.Clear()
            Me.WeekDays.Clear()
            Me.WeekDaysInMonth.Clear()
            Me.TheseWeeks.Clear()
            Me.DaysOfMonth.Clear()
        End Sub

        ''' <summary>
        ''' Appends only values not already present, keeping first-seen order.
        ''' </summary>
        Private Sub ListCheck(Of T)(ByVal value As T, ByVal list As List(Of T))
            If Not list.Contains(value) Then
                list.Add(value)
            End If
        End Sub

        ''' <summary>
        ''' Creates the inner list on first use of a key, then appends the value once.
        ''' </summary>
        Private Sub DictionaryListCheck(Of K, T)(ByVal key As K, ByVal value As T, ByVal dic As Dictionary(Of K, List(Of T)))
            If Not dic.ContainsKey(key) Then
                dic.Add(key, New List(Of T))
            End If
            Dim list As List(Of T) = dic.Item(key)
            If Not list.Contains(value) Then
                list.Add(value)
            End If

        End Sub

        ''' <summary>
        ''' Keeps the first value stored for a key and ignores later ones, so TheseWeeks holds the
        ''' week bounds built from the first day seen for each week number.
        ''' </summary>
        Private Sub DictionaryCheck(Of K, T)(ByVal key As K, ByVal value As T, ByVal dic As Dictionary(Of K, T))
            If Not dic.ContainsKey(key) Then
                dic.Add(key, value)
            End If
        End Sub

#Region "GETTERS"

        ''' <summary>
        ''' Finds the key at a position in the key enumeration by walking the keys up to it. Returns
        ''' Nothing when index is past the end; callers only ask for 0 or 1 after checking Count.
        ''' </summary>
        Private Function GetTheseWeeks(ByVal index As Integer) As Couple(Of Integer, ConnectedDays)
            Dim i As Integer = 0
            For Each key As Integer In Me.TheseWeeks.Keys
                If index = i Then
                    Return New Couple(Of Integer, ConnectedDays)(key, Me.TheseWeeks.Item(key))
                End If
                i += 1
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same positional lookup as GetTheseWeeks, over WeeksInMonth.
        ''' </summary>
        Private Function GetWeeksInMonth(ByVal index As Integer) As Couple(Of Integer, List(Of StaticWeekMenu))
            Dim i As Integer = 0
            For Each key As Integer In Me.WeeksInMonth.Keys
                If index = i Then
                    Return New Couple(Of Integer, List(Of StaticWeekMenu))(key, Me.WeeksInMonth.Item(key))
                End If
                i += 1
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same positional lookup as GetTheseWeeks, over WeekDaysInMonth.
        ''' </summary>
        Private Function GetWeekDaysInMonth(ByVal index As Integer) As Couple(Of Integer, List(Of DayOfWeekEnum))
            Dim i As Integer = 0
            For Each key As Integer In Me.WeekDaysInMonth.Keys
                If index = i Then
                    Return New Couple(Of Integer, List(Of DayOfWeekEnum))(key, Me.WeekDaysInMonth.Item(key))
                End If
                i += 1
            Next
            Return Nothing
        End Function

#End Region


#End Region

#Region "PUBLIC METHODS"

        ''' <summary>
        ''' The menu must hold a tool keyed by the enum member's name. An empty caption disables the
        ''' tool and leaves its previous caption in place.
        ''' </summary>
        Private Sub SetMenuTool(ByVal menu As PopupMenuTool, ByVal index As System.[Enum], ByVal caption As String)
            Dim tool As ToolBase = menu.Tools.Item(index.ToString)
            If Not String.IsNullOrEmpty(caption) Then
                tool.SharedProps.Enabled = True
                tool.InstanceProps.Caption = caption
            Else
                tool.SharedProps.Enabled = False
            End If

        End Sub

        Public Sub SetMonthViewMenuDescription(ByVal menu As PopupMenuTool, ByVal items As List(Of Infragistics.Win.UltraWinSchedule.Day))
            ' GroupsConstruction runs outside the Try, so an exception while grouping reaches the
            ' caller instead of the log.
            Me.GroupsConstruction(items)
            ' A failure in one caption stops the remaining tools from being updated; they keep
            ' their previous state.
            Try
                SetMenuTool(menu, MonthViewMenu.ThisDay, GetThisDayMenuDescription)
                SetMenuTool(menu, MonthViewMenu.ThisWeek, GetThisWeekMenuDescription)
                SetMenuTool(menu, MonthViewMenu.WeekDayOfMonth, GetThisWeekDayOfMonthMenuDescription)
                SetMenuTool(menu, MonthViewMenu.WeekDay, GetWeekDayMenuDescription)
                SetMenuTool(menu, MonthViewMenu.ThisDateRange, GetThisDateRangeDescription)
                SetMenuTool(menu, MonthViewMenu.DayOfMonth, GetDaysOfMonthMenuDescription)
                SetMenuTool(menu, MonthViewMenu.Week, GetWeekMenuDescription)
                SetMenuTool(menu, MonthViewMenu.WeekOfMonth, GetWeekOfMonthMenuDescription)
            Catch ex As Exception
                Me.Logger.Error("An error occurred while initializing menu description:", ex)
            End Try
        End Sub

        Public Sub SetDateRangeMenuDescription(ByVal menu As PopupMenuTool, ByVal items As List(Of Infragistics.Win.UltraWinSchedule.Day))
            Me.GroupsConstruction(items)
            Try
                SetMenuTool(menu, EffectiveDateRangeMenu.ThisEffectiveDateRange, GetThisDateRangeDescription)
                SetMenuTool(menu, EffectiveDateRangeMenu.EffectiveDateRangeOfMonth, GetDateRangeOfMonthDescription)
            Catch ex As Exception
                Me.Logger.Error("An error occurred while initializing menu description:", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Like the other caption builders, this names at most the first two entries and appends
        ''' "..." when more exist. No entries give an empty string, which disables the tool.
        ''' TheseDays here holds only the days outside multi-day ranges.
        ''' </summary>
        Private Function GetThisDayMenuDescription() As String
            Select Case TheseDays.Count
                Case 0 : Return String.Empty
                Case 1 : Return String.Format("This Day ({0})", TheseDays.Item(0).Date.ToString(Me.Application.DateFormat))
                Case Else
                    Return String.Format("These Days ({0}, {1}{2})", _
                                         TheseDays.Item(0).Date.ToString(Me.Application.DateFormat), _
                                         TheseDays.Item(1).Date.ToString(Me.Application.DateFormat), IIf(TheseDays.Count = 2, String.Empty, "..."))
            End Select

        End Function

        Private Function GetThisWeekMenuDescription() As String
            Select Case TheseWeeks.Count
                Case 0 : Return String.Empty
                Case 1 : Return String.Format("This Week (Date Range {0})", GetTheseWeeks(0).ItemB.ToString)
                Case Else
                    Return String.Format("These Weeks (Date Ranges {0}, {1}{2})", _
                                         GetTheseWeeks(0).ItemB.ToString, GetTheseWeeks(1).ItemB.ToString, IIf(TheseWeeks.Count = 2, String.Empty, "..."))
            End Select
        End Function

        Private Function GetThisWeekDayOfMonthMenuDescription() As String
            Dim desc As String = String.Empty

            ' Keyed by month number. With several months, only the first weekday of each of the
            ' first two months is named, and "..." marks further weekdays in that month or further
            ' months.
            Select Case WeekDaysInMonth.Count
                Case 0 : Return String.Empty
                Case 1
                    Dim firstMonth As Couple(Of Integer, List(Of DayOfWeekEnum)) = GetWeekDaysInMonth(0)
                    Select Case firstMonth.ItemB.Count
                        Case 1 : desc = String.Format("The {0}s in {1}", firstMonth.ItemB(0).ToString, GetMonthName(firstMonth.ItemA))
                        Case Else
                            desc = String.Format("The {0}s, {1}s{2} in {3}", _
                                                 firstMonth.ItemB(0).ToString, firstMonth.ItemB(1).ToString, IIf(firstMonth.ItemB.Count = 2, String.Empty, "..."), GetMonthName(firstMonth.ItemA))
                    End Select
                Case Else
                    Dim firstMonth As Couple(Of Integer, List(Of DayOfWeekEnum)) = GetWeekDaysInMonth(0)
                    Dim secondMonth As Couple(Of Integer, List(Of DayOfWeekEnum)) = GetWeekDaysInMonth(1)
                    desc = String.Format("The {0}s{1} in {2}, {3}s{4} in {5}{6}", _
                                         firstMonth.ItemB(0).ToString, IIf(firstMonth.ItemB.Count = 1, String.Empty, "..."), GetMonthName(firstMonth.ItemA), _
                                         secondMonth.ItemB(0).ToString, IIf(secondMonth.ItemB.Count = 1, String.Empty, "..."), GetMonthName(secondMonth.ItemA), _
                                         IIf(WeekDaysInMonth.Count = 2, String.Empty, "..."))

            End Select
            Return desc
        End Function

        Private Function GetWeekDayMenuDescription() As String
            Dim desc As String = String.Empty
            Select Case WeekDays.Count
                Case 0 : Return desc
                Case 1 : desc = String.Format("The {0}s", WeekDays.Item(0).ToString)
                Case Else
                    desc = String.Format("The {0}s, {1}s{2}", WeekDays.Item(0).ToString, WeekDays.Item(1).ToString, IIf(WeekDays.Count = 2, String.Empty, "..."))

            End Select
            Return desc
        End Function

        Private Function GetThisDateRangeDescription() As String
            Select Case DateRanges.Count
                Case 0 : Return String.Empty
                Case 1 : Return String.Format("This Date Range ([{0}, {1}])", DateRanges.Item(0).StartDate.ToString(Me.Application.DateFormat), DateRanges.Item(0).EndDate.Date.ToString(Me.Application.DateFormat))
                Case Else
                    Return String.Format("These Date Ranges ([{0}, {1}], [{2}, {3}]{4})", _
                                         DateRanges.Item(0).StartDate.ToString(Me.Application.DateFormat), DateRanges.Item(0).EndDate.Date.ToString(Me.Application.DateFormat), _
                                         DateRanges.Item(1).StartDate.ToString(Me.Application.DateFormat), DateRanges.Item(1).EndDate.Date.ToString(Me.Application.DateFormat), _
                                         IIf(DateRanges.Count = 2, String.Empty, "..."))
            End Select
        End Function

        ''' <summary>
        ''' These are day numbers, not dates: [1, 5] means the 1st to the 5th of a month.
        ''' </summary>
        Private Function GetDateRangeOfMonthDescription() As String
            Select Case DateRangesOfMonth.Count
                Case 0 : Return String.Empty
                Case 1 : Return String.Format("Date Range of Month ([{0}, {1}])", DateRangesOfMonth.Item(0).Item(Interval.Start), DateRangesOfMonth.Item(0).Item(Interval.End))
                Case Else
                    Return String.Format("Date Ranges of Month ([{0}, {1}], [{2}, {3}]{4})", _
                                         DateRangesOfMonth.Item(0).Item(Interval.Start), DateRangesOfMonth.Item(0).Item(Interval.End), _
                                         DateRangesOfMonth.Item(1).Item(Interval.Start), DateRangesOfMonth.Item(1).Item(Interval.End), _
                                         IIf(DateRangesOfMonth.Count = 2, String.Empty, "..."))
            End Select
        End Function

        ''' <summary>
        ''' DaysOfMonth holds the day numbers of days outside multi-day ranges, in first-seen order.
        ''' </summary>
        Private Function GetDaysOfMonthMenuDescription() As String

            Select Case DaysOfMonth.Count
                Case 0 : Return String.Empty
                Case 1 : Return String.Format("The {0} Day of Month", GetOrdinalNumber(Convert.ToInt32(DaysOfMonth.Item(0))))
                Case Else
                    Return String.Format("The {0}, {1}{2} Days of Month", _
                                         GetOrdinalNumber(Convert.ToInt32(DaysOfMonth.Item(0))), GetOrdinalNumber(Convert.ToInt32(DaysOfMonth.Item(1))), IIf(DaysOfMonth.Count = 2, String.Empty, "..."))
            End Select

        End Function

        Private Function GetWeekMenuDescription() As String
            Select Case Weeks.Count
                Case 0 : Return String.Empty
                Case 1 : Return String.Format("The {0} Week of Month", GetOrdinalWeek(Weeks.Item(0)))
                Case Else
                    Return String.Format("The {0}, {1}{2} Weeks of Month", _
                                         GetOrdinalWeek(Weeks.Item(0)), GetOrdinalWeek(Weeks.Item(1)), IIf(Weeks.Count = 2, String.Empty, "..."))
            End Select

        End Function

        ''' <summary>
        ''' Same layout as the weekday-of-month caption: with several months, only the first week of
        ''' each of the first two months is named.
        ''' </summary>
        Private Function GetWeekOfMonthMenuDescription() As String
            Dim desc As String = String.Empty
            Select Case WeeksInMonth.Count
                Case 0 : Return desc
                Case 1
                    Dim firstMonth As Couple(Of Integer, List(Of StaticWeekMenu)) = GetWeeksInMonth(0)
                    Select Case firstMonth.ItemB.Count
                        Case 1 : desc = String.Format("The {0} Week in {1}", GetOrdinalWeek(firstMonth.ItemB(0)), GetMonthName(firstMonth.ItemA))
                        Case Else
                            desc = String.Format("The {0}, {1} Weeks{2} in {3}", _
                                                 GetOrdinalWeek(firstMonth.ItemB(0)), GetOrdinalWeek(firstMonth.ItemB(1)), IIf(firstMonth.ItemB.Count = 2, String.Empty, "..."), GetMonthName(firstMonth.ItemA))
                    End Select
                Case Else
                    Dim firstMonth As Couple(Of Integer, List(Of StaticWeekMenu)) = GetWeeksInMonth(0)
                    Dim secondMonth As Couple(Of Integer, List(Of StaticWeekMenu)) = GetWeeksInMonth(1)
                    desc = String.Format("The {0} Week{1} in {2}, {3} Week{4} in {6}{5}", _
                                         GetOrdinalWeek(firstMonth.ItemB(0)), IIf(firstMonth.ItemB.Count = 1, "", "..."), GetMonthName(firstMonth.ItemA), _
                                         GetOrdinalWeek(secondMonth.ItemB(0)), IIf(secondMonth.ItemB.Count = 1, String.Empty, "..."), IIf(WeeksInMonth.Count = 2, "", "..."), GetMonthName(secondMonth.ItemA))

            End Select
            Return desc
        End Function

        ''' <summary>
        ''' Each StaticWeekMenu member must carry a ToolAttribute whose NumericValue gives the
        ''' week's position, which is turned into an ordinal.
        ''' </summary>
        Private Function GetOrdinalWeek(ByVal index As StaticWeekMenu) As String
            Return GetOrdinalNumber(Convert.ToInt32(GetEnumMemberAttribute(Of ToolAttribute)(index).NumericValue))
        End Function
#End Region


    End Class
End Namespace
