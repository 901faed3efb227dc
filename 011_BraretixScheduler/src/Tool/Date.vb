' Date helpers for a scheduler built on the Infragistics schedule controls. They map
' calendar-control days to week and weekday menu items, merge selected days into runs, and rate a
' recurring date pattern against a given date as active, inactive, expired or invalid. Each
' pattern is a day, month and year menu value with an optional weekday, and any field can be a
' wildcard. They also validate start/end pattern pairs, test whether a calendar day falls inside
' such a pair, and check lists of time intervals for zero length, crossing midnight and overlap.
' Status requests flow GetDateStat → Get*Stat (which handle a wildcard year) → Get*StatWithMonths,
' which scan the ascending month list built by GetMonths. Year menu values are offsets from 1900
' and are turned into real years by adding 1900.
Imports RALNEZO.Gpl

Namespace Tool
    ''' <summary>
    ''' Declared as [Date] because Date is a VB keyword; inside the class the bare word Date still
    ''' means System.DateTime, which is why calls to this class's own members are written
    ''' Tool.Date.X.
    ''' </summary>
    Friend NotInheritable Class [Date]

        ''' <summary>
        ''' A .NET custom format string whose quoted part is copied literally, so formatting any
        ''' value with it yields the text N/A; the backslash keeps the slash from being replaced by
        ''' the culture's date separator.
        ''' </summary>
        Public Const AnyFormatString As String = """N\/A"""

        ''' <summary>
        ''' Shared NLog logger taken once, when the type is initialised, under the name supplied by
        ''' LoggerNameProvider.Model.
        ''' </summary>
        Protected Shared Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Braretix.Scheduler.Utils.LoggerNameProvider.Model)

#Region "DateTimeUI Helper"

        ''' <summary>
        ''' Used by GetThisWeekEnumItem as the base week: the week number of the 1st is subtracted
        ''' from a day's week number to give that day's week offset inside its month.
        ''' </summary>
        Public Shared Function GetFirstWeekNumberOfMonth(ByVal month As Infragistics.Win.UltraWinSchedule.Month) As Integer
            Dim firstDateOfMonth As Date = New Date(month.Year.YearNumber, month.MonthNumber, 1)

            Return month.Year.CalendarInfo.GetDay(firstDateOfMonth, True).Week.WeekNumber
        End Function

        Public Shared Function GetWeekEnumItem(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As UI.Enums.StaticWeekMenu
            ' VB's / operator returns a Double, so Ceiling gives the 7-day block of the month:
            ' days 1-7 give 1, 8-14 give 2, and days 29-31 give 5. This counts from the 1st,
            ' unlike GetThisWeekEnumItem, which follows the control's calendar weeks.
            Dim dayValue As Integer = Math.Ceiling(value.DayNumber / 7)

            ' Items are tried in enum declaration order, and the first whose display attribute's
            ' NumericValue equals the block number wins; if none matches, Any is returned.
            For Each item As UI.Enums.StaticWeekMenu In System.[Enum].GetValues(GetType(UI.Enums.StaticWeekMenu))
                Dim days As Model.Enums.DisplayNameAttribute = Attribute.GetDisplayNameAttribute(item)

                If dayValue.Equals(Convert.ToInt32(days.NumericValue)) Then
                    Return item
                End If
            Next

            Return UI.Enums.StaticWeekMenu.Any
        End Function

        Public Shared Function GetThisWeekEnumItem(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As UI.Enums.StaticWeekMenu
            ' Offset in calendar weeks from the week holding the 1st. For example, if the 1st lies
            ' in week 10 and the day in week 12, the offset is 2. A day in the same week as the
            ' 1st gives 0, so the result depends on where the control's calendar info starts its
            ' weeks.
            Dim dayValue As Integer = value.Week.WeekNumber - GetFirstWeekNumberOfMonth(value.Month)

            For Each item As UI.Enums.StaticWeekMenu In System.[Enum].GetValues(GetType(UI.Enums.StaticWeekMenu))
                Dim days As Model.Enums.DisplayNameAttribute = Attribute.GetDisplayNameAttribute(item)
                If dayValue.Equals(Convert.ToInt32(days.NumericValue)) Then
                    Return item
                End If
            Next

            Return UI.Enums.StaticWeekMenu.Any
        End Function

        Public Shared Function GetThisWeekDayEnumItem(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As UI.Enums.StaticWeekDayMenu
            ' The control's day-of-week number is compared with each StaticWeekDayMenu item's
            ' underlying value, so the menu members must use the same numbering as the control;
            ' any unmatched value yields Any.
            Dim dayOfTheWeekValue As Integer = value.DayOfWeek.DayOfTheWeek

            For Each item As UI.Enums.StaticWeekDayMenu In System.[Enum].GetValues(GetType(UI.Enums.StaticWeekDayMenu))
                If dayOfTheWeekValue.Equals(Convert.ToInt32(item)) Then
                    Return item
                End If
            Next

            Return UI.Enums.StaticWeekDayMenu.Any
        End Function

        ''' <summary>
        ''' Sorts the selected days, groups them into ConnectedDays runs using
        ''' IsConnecting/UpdateRange, and then keeps only runs for which IsSingleDay is false. Each
        ''' run is built with dateFormat, and an empty input gives an empty list.
        ''' </summary>
        Public Shared Function GetDateRanges(ByVal dateFormat As String, ByVal values As List(Of Infragistics.Win.UltraWinSchedule.Day)) As List(Of UI.Enums.ConnectedDays)
            Dim out As New List(Of UI.Enums.ConnectedDays)
            ' Used only for its ordering: key and value are the same date. SortedList.Add throws
            ' ArgumentException on a duplicate key, so the same date passed twice makes this
            ' method throw.
            Dim orderedDate As New SortedList(Of Date, Date)

            For Each value As Infragistics.Win.UltraWinSchedule.Day In values
                orderedDate.Add(value.Date, value.Date)
            Next

            Dim tmpItem As UI.Enums.ConnectedDays = Nothing

            ' Dates arrive in ascending order, so each run only ever grows forward. A date that
            ' IsConnecting rejects closes the current run and starts a new one.
            For Each value As Date In orderedDate.Values
                If tmpItem Is Nothing Then
                    tmpItem = New UI.Enums.ConnectedDays(dateFormat, value.Date, value.Date)
                ElseIf tmpItem.IsConnecting(value.Date) Then
                    tmpItem.UpdateRange(value.Date)
                Else
                    out.Add(tmpItem)
                    tmpItem = New UI.Enums.ConnectedDays(dateFormat, value.Date, value.Date)
                End If
            Next

            ' Flushes the run still open after the loop; it stays Nothing only when the input was
            ' empty.
            If tmpItem IsNot Nothing Then
                out.Add(tmpItem)
            End If

            ' Walks backwards so that removing an entry never shifts entries not yet visited.
            For index As Integer = out.Count - 1 To 0 Step -1
                tmpItem = out(index)
                If tmpItem.IsSingleDay Then
                    out.Remove(tmpItem)
                End If
            Next

            Return out
        End Function

        ''' <summary>
        ''' Months 1-12 are formatted with "MMMM", so the name follows the current culture; the
        ''' current year is used only to build a valid Date. Values 13 and 14 get fixed English
        ''' labels, and every other value falls through to "Any Month".
        ''' </summary>
        Public Shared Function GetMonthName(ByVal monthnumber As Integer) As String
            Select Case monthnumber
                Case 1 To 12
                    Dim tmpDate As New Date(Date.Today.Year, monthnumber, 1)

                    Return tmpDate.ToString("MMMM")
                Case 13
                    Return "Odd Months"
                Case 14
                    Return "Even Months"
            End Select

            Return "Any Month"
        End Function

#End Region

        ''' <summary>
        ''' Compares only the calendar fields, ignoring time of day and Kind: 23:59 and 00:00 of the
        ''' next day differ, while 08:00 and 20:00 of one day match. IsSameTime and
        ''' IsCrossingOverDays build on this.
        ''' </summary>
        Public Shared Function IsSameDay(ByVal value1 As Date, ByVal value2 As Date) As Boolean
            If value1.Day.Equals(value2.Day) Then
                If value1.Month.Equals(value2.Month) Then
                    Return value1.Year.Equals(value2.Year)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Same field-by-field test for the model DateInfo; raw field values are compared, so no
        ''' wildcard handling takes place.
        ''' </summary>
        Public Shared Function IsSameDay(ByVal value1 As Model.Data.DateInfo, ByVal value2 As Model.Data.DateInfo) As Boolean
            If value1.Day.Equals(value2.Day) Then
                If value1.Month.Equals(value2.Month) Then
                    Return value1.Year.Equals(value2.Year)
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Same test for the BACnet DateInfo type, again comparing raw field values with no
        ''' wildcard handling.
        ''' </summary>
        Public Shared Function IsSameDay(ByVal value1 As Network.Data.Bacnet.DateInfo, ByVal value2 As Network.Data.Bacnet.DateInfo) As Boolean
            If value1.Day.Equals(value2.Day) Then
                If value1.Month.Equals(value2.Month) Then
                    Return value1.Year.Equals(value2.Year)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Equal to the second: ticks below one second are ignored, so 10:00:00.100 and
        ''' 10:00:00.900 count as the same time.
        ''' </summary>
        Public Shared Function IsSameTime(ByVal value1 As Date, ByVal value2 As Date) As Boolean
            If Tool.Date.IsSameDay(value1, value2) Then
                If value1.Hour.Equals(value2.Hour) Then
                    If value1.Minute.Equals(value2.Minute) Then
                        Return value1.Second.Equals(value2.Second)
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' OddMonths accepts month numbers with a non-zero remainder mod 2 (3 Mod 2 = 1 → True),
        ''' EvenMonths accepts remainder 0, and Any accepts everything. Any other menu item is
        ''' compared by its underlying value, so specific months must be valued 1-12.
        ''' </summary>
        Public Shared Function IsMonthSelected(ByVal monthNumber As Integer, ByVal index As UI.Enums.StaticMonthMenu) As Boolean
            Select Case index
                Case UI.Enums.StaticMonthMenu.OddMonths
                    Return monthNumber Mod 2 > 0
                Case UI.Enums.StaticMonthMenu.EvenMonths
                    Return monthNumber Mod 2 = 0
                Case UI.Enums.StaticMonthMenu.Any
                    Return True
            End Select

            Return monthNumber = index
        End Function

        ''' <summary>
        ''' Drops the time of day and then shifts by whole days: adjustDays 1 gives the next
        ''' midnight and -1 the previous one. The result has Kind Unspecified because it is built
        ''' from components.
        ''' </summary>
        Public Shared Function BegainningOfDay(ByVal value As Date, ByVal adjustDays As Integer) As Date
            Return New Date(value.Year, value.Month, value.Day, 0, 0, 0).AddDays(adjustDays)
        End Function

        ''' <summary>
        ''' Same-day intervals never cross. If the end is not on the following calendar day (two or
        ''' more days later, or on an earlier day), the result is true. If the end is on the
        ''' following day, the first term always holds because start lies before the next midnight,
        ''' so the answer reduces to whether the end is after midnight: 22:00→00:00 gives false,
        ''' 22:00→00:30 gives true.
        ''' </summary>
        Public Shared Function IsCrossingOverDays(ByVal startDate As Date, ByVal endDate As Date) As Boolean
            Dim nextMidnigth As Date = BegainningOfDay(startDate, 1)

            If IsSameDay(startDate, endDate) Then
                Return False
            ElseIf Not IsSameDay(nextMidnigth, endDate) Then
                Return True
            Else
                Return (nextMidnigth - startDate).TotalMinutes > 0 AndAlso (endDate - nextMidnigth).TotalMinutes > 0
            End If
        End Function

#Region "Specific Days"

        ''' <summary>
        ''' The last seven days of any month contain each weekday exactly once, so the search starts
        ''' at DaysInMonth - 6 and steps forward at most six times. In a 30-day month it checks the
        ''' 24th through the 30th and returns the last occurrence of value.
        ''' </summary>
        Public Shared Function GetLastDayOfWeek(ByVal year As Integer, ByVal month As Integer, ByVal value As DayOfWeek) As Date
            Dim day As New Date(year, month, Date.DaysInMonth(year, month) - 6)

            For index As Integer = 0 To 6
                If day.DayOfWeek.Equals(value) Then
                    Exit For
                Else
                    day = day.AddDays(1)
                End If
            Next

            Return day
        End Function

        ''' <summary>
        ''' Starts the day after day, so the result is 1 to 7 days later; if day is already the
        ''' requested weekday, the same weekday a week on is returned. The seven checks cover a full
        ''' week, so the loop always stops on a match.
        ''' </summary>
        Public Shared Function GetNextDayOfWeek(ByVal day As Date, ByVal value As DayOfWeek) As Date
            Dim nextDay As Date = day.AddDays(1)

            For index As Integer = 0 To 6
                If nextDay.DayOfWeek.Equals(value) Then
                    Exit For
                Else
                    nextDay = nextDay.AddDays(1)
                End If
            Next

            Return nextDay
        End Function

#End Region

#Region "Smart Item"

        ''' <summary>
        ''' Zero returns "0" without a suffix. Remainders 11-13 mod 100 are tested first so that 11,
        ''' 112 and 213 get "th", while 21 gives "21st", 102 "102nd" and 43 "43rd".
        ''' </summary>
        Public Shared Function GetOrdinalNumber(num As Integer) As String
            If num = 0 Then Return num.ToString()

            Select Case num Mod 100
                Case 11, 12, 13
                    Return num.ToString() & "th"
            End Select

            Select Case num Mod 10
                Case 1
                    Return num.ToString() & "st"
                Case 2
                    Return num.ToString() & "nd"
                Case 3
                    Return num.ToString() & "rd"
            End Select

            Return num.ToString() & "th"
        End Function

        ''' <summary>
        ''' Evaluates a pattern, with a weekday filter, against dayItem. An Any weekday drops to the
        ''' four-argument overload; otherwise the day kind picks a weekday-aware helper. In the Case
        ''' Else branch the day menu value itself is passed as the day-of-month number.
        ''' </summary>
        Public Shared Function GetDateStat(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Model.Enums.ItemStats
            If weekday = UI.Enums.StaticWeekDayMenu.Any Then
                Return Tool.Date.GetDateStat(day, month, year, dayItem)
            Else
                Select Case day
                    Case UI.Enums.StaticDayMenu.LastDay
                        Return Tool.Date.GetLastDayStat(month, year, dayItem, weekday)
                    Case UI.Enums.StaticDayMenu.OddDays, UI.Enums.StaticDayMenu.EvenDays
                        Return Tool.Date.GetOddEvenDaysStat(day, month, year, dayItem, weekday)
                    Case UI.Enums.StaticDayMenu.Any
                        Return Tool.Date.GetAnyDayStat(month, year, dayItem, weekday)
                    Case Else
                        Return Tool.Date.GetSpecialDayStat(month, year, dayItem, day, weekday)
                End Select
            End If
        End Function

        ''' <summary>
        ''' Same dispatch without a weekday. Across the helpers, DateActivate means dayItem matches
        ''' the pattern and DateInactivate means a match still lies ahead. DateExpired means every
        ''' candidate in the pattern's year is earlier than dayItem, and DateInvalid means no
        ''' candidate exists, for example day 31 with months {2, 4}.
        ''' </summary>
        Public Shared Function GetDateStat(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date) As Model.Enums.ItemStats
            Select Case day
                Case UI.Enums.StaticDayMenu.LastDay
                    Return Tool.Date.GetLastDayStat(month, year, dayItem)
                Case UI.Enums.StaticDayMenu.OddDays, UI.Enums.StaticDayMenu.EvenDays
                    Return Tool.Date.GetOddEvenDaysStat(day, month, year, dayItem)
                Case UI.Enums.StaticDayMenu.Any
                    Return Tool.Date.GetAnyDayStat(month, year, dayItem)
                Case Else
                    Return Tool.Date.GetSpecialDayStat(month, year, dayItem, day)
            End Select
        End Function

        ''' <summary>
        ''' With a wildcard year the pattern is rated within dayItem's own year, and anything short
        ''' of DateActivate (Expired or Invalid included) becomes DateInactivate, since another year
        ''' can still match. A concrete year is turned into a real year by adding 1900, so menu
        ''' value 100 means 2000.
        ''' </summary>
        Private Shared Function GetAnyDayStat(ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Model.Enums.ItemStats
            If weekday = UI.Enums.StaticWeekDayMenu.Any Then
                Return Tool.Date.GetAnyDayStat(month, year, dayItem)
            Else
                Select Case year
                    Case UI.Enums.StaticYearMenu.Any
                        If Tool.Date.GetAnyDayStatWithMonths(dayItem.Year, Tool.Date.GetMonths(month), dayItem, weekday) = Model.Enums.ItemStats.DateActivate Then
                            Return Model.Enums.ItemStats.DateActivate
                        Else
                            Return Model.Enums.ItemStats.DateInactivate
                        End If
                    Case Else
                        Return Tool.Date.GetAnyDayStatWithMonths(year + 1900, Tool.Date.GetMonths(month), dayItem, weekday)
                End Select
            End If
        End Function

        ''' <summary>
        ''' Weekday-free version of the same wildcard-year collapse; a concrete year again gets the
        ''' 1900 offset before the month scan.
        ''' </summary>
        Private Shared Function GetAnyDayStat(ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date) As Model.Enums.ItemStats
            Select Case year
                Case UI.Enums.StaticYearMenu.Any
                    If Tool.Date.GetAnyDayStatWithMonths(dayItem.Year, Tool.Date.GetMonths(month), dayItem) = Model.Enums.ItemStats.DateActivate Then
                        Return Model.Enums.ItemStats.DateActivate
                    Else
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
                Case Else
                    Return Tool.Date.GetAnyDayStatWithMonths(year + 1900, Tool.Date.GetMonths(month), dayItem)
            End Select
        End Function

        ''' <summary>
        ''' Weekday goes before dayItem in this call, which selects the weekday-aware
        ''' GetLastDayStatWithMonths overload. With a wildcard year every non-active result
        ''' collapses to DateInactivate.
        ''' </summary>
        Private Shared Function GetLastDayStat(ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Model.Enums.ItemStats
            Select Case year
                Case UI.Enums.StaticYearMenu.Any
                    If Tool.Date.GetLastDayStatWithMonths(dayItem.Year, Tool.Date.GetMonths(month), weekday, dayItem) = Model.Enums.ItemStats.DateActivate Then
                        Return Model.Enums.ItemStats.DateActivate
                    Else
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
                Case Else
                    Return Tool.Date.GetLastDayStatWithMonths(year + 1900, Tool.Date.GetMonths(month), weekday, dayItem)
            End Select
        End Function

        ''' <summary>
        ''' First computes the plain odd/even status. An active day on the wrong weekday is
        ''' downgraded to DateInactivate. An inactive day, when the pattern names dayItem's own
        ''' month and year, becomes DateExpired unless a later day this month has the right parity
        ''' and weekday. Other statuses pass through unchanged.
        ''' </summary>
        Private Shared Function GetOddEvenDaysStat(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Model.Enums.ItemStats
            Dim tStat As Model.Enums.ItemStats = Tool.Date.GetOddEvenDaysStat(day, month, year, dayItem)
            ' weekday Mod 7 maps menu values 0-6 straight onto System.DayOfWeek and wraps 7 to
            ' Sunday (0).
            Dim tDayOfWeek As DayOfWeek = CType(weekday Mod 7, DayOfWeek)

            If tStat = Model.Enums.ItemStats.DateActivate Then
                Return If(dayItem.DayOfWeek <> tDayOfWeek, Model.Enums.ItemStats.DateInactivate, tStat)
            ElseIf tStat = Model.Enums.ItemStats.DateInactivate AndAlso month = dayItem.Month AndAlso year + 1900 = dayItem.Year Then
                tStat = Model.Enums.ItemStats.DateExpired
                ' Required remainder of the day number: 1 for odd days and 0 for even days. For
                ' example, on the 10th with OddDays and a Tuesday filter, the 11th, 13th and later
                ' days are checked for a Tuesday.
                Dim extraValue As Integer = If(day <> UI.Enums.StaticDayMenu.EvenDays, 1, 0)

                For index As Integer = dayItem.Day + 1 To Date.DaysInMonth(year, dayItem.Month)
                    Dim tDay As Date = New Date(year + 1900, dayItem.Month, index)

                    If index Mod 2 = extraValue AndAlso CInt(tDay.DayOfWeek) = weekday Then
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
                Next
            End If

            Return tStat
        End Function

        ''' <summary>
        ''' Weekday-free last-day rating. A wildcard year keeps only DateActivate and turns
        ''' everything else into DateInactivate, since another year can still match.
        ''' </summary>
        Private Shared Function GetLastDayStat(ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date) As Model.Enums.ItemStats
            Select Case year
                Case UI.Enums.StaticYearMenu.Any
                    If Tool.Date.GetLastDayStatWithMonths(dayItem.Year, Tool.Date.GetMonths(month), dayItem) = Model.Enums.ItemStats.DateActivate Then
                        Return Model.Enums.ItemStats.DateActivate
                    Else
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
                Case Else
                    Return Tool.Date.GetLastDayStatWithMonths(year + 1900, Tool.Date.GetMonths(month), dayItem)
            End Select
        End Function

        ''' <summary>
        ''' A wildcard year uses the year-level GetOddEvenDaysStat (the Integer-year overload in the
        ''' Special region), which also handles Any/OddMonths/EvenMonths directly. A concrete year
        ''' uses the month-list scan instead.
        ''' </summary>
        Private Shared Function GetOddEvenDaysStat(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date) As Model.Enums.ItemStats
            Select Case year
                Case UI.Enums.StaticYearMenu.Any
                    If Tool.Date.GetOddEvenDaysStat(dayItem.Year, month, day, dayItem) = Model.Enums.ItemStats.DateActivate Then
                        Return Model.Enums.ItemStats.DateActivate
                    Else
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
                Case Else
                    Return Tool.Date.GetOddEvenDayStatWithMonths(day, year + 1900, Tool.Date.GetMonths(month), dayItem)
            End Select
        End Function

        ''' <summary>
        ''' With a wildcard year, DateExpired becomes DateInactivate because the date recurs next
        ''' year. A February day up to 29 that is DateInvalid this year also becomes DateInactivate:
        ''' 29 February has no candidate in a non-leap year but exists in a leap year. Other invalid
        ''' days, such as 31 with April, stay invalid.
        ''' </summary>
        Private Shared Function GetSpecialDayStat(ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date, ByVal day As Integer) As Model.Enums.ItemStats
            Select Case year
                Case UI.Enums.StaticYearMenu.Any
                    Dim tStat As Model.Enums.ItemStats = Tool.Date.GetSpecialDayStatWithMonths(dayItem.Year, Tool.Date.GetMonths(month), day, dayItem)

                    If tStat = Model.Enums.ItemStats.DateInvalid AndAlso month = UI.Enums.StaticMonthMenu.February AndAlso day <= 29 Then
                        Return Model.Enums.ItemStats.DateInactivate
                    ElseIf tStat = Model.Enums.ItemStats.DateExpired Then
                        Return Model.Enums.ItemStats.DateInactivate
                    End If

                    Return tStat
                Case Else
                    Return Tool.Date.GetSpecialDayStatWithMonths(year + 1900, Tool.Date.GetMonths(month), day, dayItem)
            End Select
        End Function

        ''' <summary>
        ''' With a wildcard year the weekday-aware scan runs first. If no listed month puts this day
        ''' on that weekday in dayItem's year, the result is DateInvalid, and the weekday-free scan
        ''' is used instead so the pattern is judged by whether the day exists at all. DateExpired
        ''' then becomes DateInactivate as in the plain version.
        ''' </summary>
        Private Shared Function GetSpecialDayStat(ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal dayItem As Date, ByVal day As Integer, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Model.Enums.ItemStats
            If weekday = UI.Enums.StaticWeekDayMenu.Any Then
                Return Tool.Date.GetSpecialDayStat(month, year, dayItem, day)
            Else
                Select Case year
                    Case UI.Enums.StaticYearMenu.Any
                        Dim tStat As Model.Enums.ItemStats = Tool.Date.GetSpecialDayStatWithMonths(dayItem.Year, Tool.Date.GetMonths(month), day, dayItem, weekday)

                        If tStat = Model.Enums.ItemStats.DateInvalid Then
                            tStat = Tool.Date.GetSpecialDayStatWithMonths(dayItem.Year, Tool.Date.GetMonths(month), day, dayItem)
                        End If

                        If tStat = Model.Enums.ItemStats.DateExpired Then
                            tStat = Model.Enums.ItemStats.DateInactivate
                        End If

                        Return tStat
                    Case Else
                        Return Tool.Date.GetSpecialDayStatWithMonths(year + 1900, Tool.Date.GetMonths(month), day, dayItem, weekday)
                End Select
            End If
        End Function

#Region "Special"

        ''' <summary>
        ''' Here year is a real year. The parity of dayItem.Day sets the day status: the 14th is
        ''' DateActivate for EvenDays and DateInactivate for OddDays. A dayItem in a later year than
        ''' the pattern gives DateExpired, and one in an earlier year gives DateInactivate.
        ''' </summary>
        Private Shared Function GetOddEvenDaysStat(ByVal year As Integer, ByVal month As UI.Enums.StaticMonthMenu, ByVal day As UI.Enums.StaticDayMenu, ByVal dayItem As Date) As Model.Enums.ItemStats
            '---------------------------------
            'day is only: OddDays, EvenDays
            '---------------------------------

            Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid
            Dim tDayStat As Model.Enums.ItemStats = If(dayItem.Day Mod 2 = 0, If(day = UI.Enums.StaticDayMenu.OddDays, Model.Enums.ItemStats.DateInactivate, Model.Enums.ItemStats.DateActivate), _
                                                     If(day = UI.Enums.StaticDayMenu.EvenDays, Model.Enums.ItemStats.DateInactivate, Model.Enums.ItemStats.DateActivate))
            Dim tMonthStat As Model.Enums.ItemStats = Nothing

            Select Case dayItem.Year
                Case year
                    Select Case month
                        Case UI.Enums.StaticMonthMenu.Any, UI.Enums.StaticMonthMenu.OddMonths, UI.Enums.StaticMonthMenu.EvenMonths
                            'date item same year
                            'month any, odd or even months
                            If dayItem.Month Mod 2 = 0 Then
                                ' In this branch month is Any, OddMonths or EvenMonths, and the
                                ' second clause cannot add a member beyond those, so an even
                                ' dayItem month matches only EvenMonths or Any.
                                tMonthStat = If((month = UI.Enums.StaticMonthMenu.EvenMonths Or month = UI.Enums.StaticMonthMenu.Any) OrElse (month <> UI.Enums.StaticMonthMenu.OddMonths AndAlso month Mod 2 = 0), _
                                                Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateInactivate)
                            Else
                                ' Mirror case: an odd dayItem month matches only OddMonths or Any.
                                tMonthStat = If((month = UI.Enums.StaticMonthMenu.OddMonths Or month = UI.Enums.StaticMonthMenu.Any) OrElse (month <> UI.Enums.StaticMonthMenu.EvenMonths AndAlso month Mod 2 = 1), _
                                                Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateInactivate)
                            End If

                            ' When the month fits, the day parity decides. When it does not, some
                            ' other month of the same year fits, so the result is DateInactivate
                            ' rather than DateExpired.
                            If tMonthStat = Model.Enums.ItemStats.DateActivate Then
                                tResult = tDayStat
                            Else
                                tResult = Model.Enums.ItemStats.DateInactivate
                            End If
                        Case Else
                            ' Specific month equal to dayItem's month. A wrong-parity day is
                            ' DateExpired unless a later day of this month has the wanted parity.
                            ' On the 30th of a 31-day month with OddDays, the 31st gives
                            ' DateInactivate; on the 31st with EvenDays no day is left, so the
                            ' result is DateExpired.
                            If month = dayItem.Month Then
                                'date item same year and same months
                                tResult = tDayStat

                                If tResult <> Model.Enums.ItemStats.DateActivate Then
                                    'date is expired for odd day, checking
                                    tResult = Model.Enums.ItemStats.DateExpired
                                    Dim extraValue As Integer = If(day <> UI.Enums.StaticDayMenu.EvenDays, 1, 0)

                                    For index As Integer = dayItem.Day + 1 To Date.DaysInMonth(year, dayItem.Month)
                                        If index Mod 2 = extraValue Then
                                            Return Model.Enums.ItemStats.DateInactivate
                                        End If
                                    Next
                                End If
                            ElseIf month < dayItem.Month Then
                                'date item same year and not same months
                                Return Model.Enums.ItemStats.DateExpired
                            Else
                                ' The pattern's specific month is still ahead in dayItem's year.
                                Return Model.Enums.ItemStats.DateInactivate
                            End If
                    End Select
                ' dayItem lies in a later year than the pattern year, so the whole pattern is in
                ' the past.
                Case Is > year
                    Return Model.Enums.ItemStats.DateExpired
                ' dayItem lies in an earlier year, so the pattern is still ahead.
                Case Else
                    Return Model.Enums.ItemStats.DateInactivate
            End Select

            Return tResult
        End Function

        ''' <summary>
        ''' DateActivate only when dayItem is its month's last day, falls on the weekday, and its
        ''' month is listed. Otherwise, in the same year, the ascending scan marks months whose last
        ''' day has the weekday: an earlier month gives DateExpired and the scan continues, while
        ''' the same or a later month gives DateInactivate and stops. In another year the first such
        ''' month decides by year order. If no listed month qualifies, the result stays DateInvalid.
        ''' </summary>
        Private Shared Function GetLastDayStatWithMonths(ByVal year As Integer, ByVal months As List(Of Integer), ByVal weekday As UI.Enums.StaticWeekDayMenu, ByVal dayItem As Date) As Model.Enums.ItemStats
            '-------------------------------------------------------------
            'compare with the last day same local weekday of each month
            '-------------------------------------------------------------

            Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid
            ' Same Mod 7 mapping as elsewhere: menu values 0-6 map directly and 7 wraps to Sunday.
            Dim tDayOfWeek As DayOfWeek = CType(weekday Mod 7, DayOfWeek)

            If year = dayItem.Year Then
                If dayItem.Day = Date.DaysInMonth(dayItem.Year, dayItem.Month) AndAlso dayItem.DayOfWeek = tDayOfWeek AndAlso months.Contains(dayItem.Month) Then
                    tResult = Model.Enums.ItemStats.DateActivate
                Else
                    For Each month As Integer In months
                        Dim tDate As Date = New Date(dayItem.Year, month, Date.DaysInMonth(dayItem.Year, month))

                        If tDate.DayOfWeek = tDayOfWeek Then
                            If month < dayItem.Month Then
                                tResult = Model.Enums.ItemStats.DateExpired
                            Else
                                tResult = Model.Enums.ItemStats.DateInactivate
                                Exit For
                            End If
                        End If
                    Next
                End If
            Else
                For Each month As Integer In months
                    Dim tDate As Date = New Date(year, month, Date.DaysInMonth(year, month))

                    If tDate.DayOfWeek = tDayOfWeek Then
                        tResult = If(year < dayItem.Year, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate)
                        Exit For
                    End If
                Next
            End If

            Return tResult
        End Function

        ''' <summary>
        ''' A listed month is decided by parity alone. An unlisted month falls back to the ascending
        ''' scan. For another year, any non-empty month list gives DateExpired or DateInactivate by
        ''' year order; an empty list stays DateInvalid.
        ''' </summary>
        Private Shared Function GetOddEvenDayStatWithMonths(ByVal day As UI.Enums.StaticDayMenu, ByVal year As Integer, ByVal months As List(Of Integer), ByVal dayItem As Date) As Model.Enums.ItemStats
            Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid
            '----------------------------------
            'day is only: OddDays, EvenDays
            '----------------------------------

            If year = dayItem.Year Then
                If months.Contains(dayItem.Month) Then
                    tResult = If((day = UI.Enums.StaticDayMenu.EvenDays AndAlso dayItem.Day Mod 2 = 0) OrElse (day = UI.Enums.StaticDayMenu.OddDays AndAlso dayItem.Day Mod 2 = 1), _
                                                   Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateInactivate)
                Else
                    ' GetMonths returns months in ascending order, so the first later month ends
                    ' the scan, and DateExpired survives only when every listed month is earlier.
                    ' For example, EvenMonths checked in July gives 2, 4 and 6 as expired and
                    ' stops at 8 with DateInactivate.
                    For Each month As Integer In months
                        If month < dayItem.Month Then
                            tResult = Model.Enums.ItemStats.DateExpired
                        Else
                            tResult = Model.Enums.ItemStats.DateInactivate
                            Exit For
                        End If
                    Next
                End If
            ElseIf months.Count > 0 Then
                tResult = If(year < dayItem.Year, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate)
            End If

            Return tResult
        End Function

        ''' <summary>
        ''' A listed month whose last day is dayItem gives DateActivate. On the 15th of April with
        ''' months {4}, month 4 is not earlier than 4, so the result is DateInactivate. With months
        ''' {1, 3} checked in April, every month is earlier and the result is DateExpired.
        ''' </summary>
        Private Shared Function GetLastDayStatWithMonths(ByVal year As Integer, ByVal months As List(Of Integer), ByVal dayItem As Date) As Model.Enums.ItemStats
            Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid

            If year = dayItem.Year Then
                If dayItem.Day = Date.DaysInMonth(dayItem.Year, dayItem.Month) AndAlso months.Contains(dayItem.Month) Then
                    tResult = Model.Enums.ItemStats.DateActivate
                Else
                    For Each month As Integer In months
                        If month < dayItem.Month Then
                            tResult = Model.Enums.ItemStats.DateExpired
                        Else
                            tResult = Model.Enums.ItemStats.DateInactivate
                            Exit For
                        End If
                    Next
                End If
            ElseIf months.Count > 0 Then
                tResult = If(year < dayItem.Year, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate)
            End If

            Return tResult
        End Function

        ''' <summary>
        ''' The exact day in a listed month gives DateActivate. Otherwise only months long enough to
        ''' hold day count. In an earlier month the day has passed (DateExpired). In dayItem's
        ''' month, a smaller day gives DateExpired, while the same or a larger day gives
        ''' DateInactivate and stops. A later month gives DateInactivate and stops. For day 15 with
        ''' all months checked on 20 March, January through March are expired and April gives
        ''' DateInactivate.
        ''' </summary>
        Private Shared Function GetSpecialDayStatWithMonths(ByVal year As Integer, ByVal months As List(Of Integer), ByVal day As Integer, ByVal dayItem As Date) As Model.Enums.ItemStats
            Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid

            If year = dayItem.Year Then
                If months.Contains(dayItem.Month) AndAlso day = dayItem.Day Then
                    tResult = Model.Enums.ItemStats.DateActivate
                Else
                    For Each month As Integer In months
                        ' DaysInMonth uses the real year, so day 29 counts for February only in
                        ' leap years. If no listed month is long enough, the result stays
                        ' DateInvalid.
                        If day <= Date.DaysInMonth(year, month) Then
                            Select Case month
                                Case Is < dayItem.Month
                                    tResult = Model.Enums.ItemStats.DateExpired
                                Case dayItem.Month
                                    If day < dayItem.Day Then
                                        tResult = Model.Enums.ItemStats.DateExpired
                                    Else
                                        tResult = Model.Enums.ItemStats.DateInactivate
                                        Exit For
                                    End If
                                Case Else
                                    tResult = Model.Enums.ItemStats.DateInactivate
                                    Exit For
                            End Select
                        End If
                    Next
                End If
            Else
                ' Another year: the first month long enough to hold day decides, by year order
                ' alone.
                For Each month As Integer In months
                    If day <= Date.DaysInMonth(year, month) Then
                        tResult = If(year < dayItem.Year, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate)
                        Exit For
                    End If
                Next
            End If

            Return tResult
        End Function

        ''' <summary>
        ''' Like the weekday-free scan, but a month counts only if day exists in it and falls on the
        ''' weekday in that year. In the later-month branch the loop does not exit, but every later
        ''' match also writes DateInactivate, so the outcome is the same.
        ''' </summary>
        Private Shared Function GetSpecialDayStatWithMonths(ByVal year As Integer, ByVal months As List(Of Integer), ByVal day As Integer, ByVal dayItem As Date, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Model.Enums.ItemStats
            If weekday = UI.Enums.StaticWeekDayMenu.Any Then
                Return Tool.Date.GetSpecialDayStatWithMonths(year, months, day, dayItem)
            Else
                Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid
                Dim tDayOfWeek As DayOfWeek = CType((weekday Mod 7), DayOfWeek)

                If year = dayItem.Year Then
                    If dayItem.Day = day AndAlso dayItem.DayOfWeek = tDayOfWeek AndAlso months.Contains(dayItem.Month) Then
                        tResult = Model.Enums.ItemStats.DateActivate
                    Else
                        For Each month As Integer In months
                            If day <= Date.DaysInMonth(year, month) Then
                                If New Date(year, month, day).DayOfWeek = tDayOfWeek Then
                                    Select Case month
                                        Case Is < dayItem.Month
                                            tResult = Model.Enums.ItemStats.DateExpired
                                        Case dayItem.Month
                                            If dayItem.Day > day Then
                                                tResult = Model.Enums.ItemStats.DateExpired
                                            Else
                                                tResult = Model.Enums.ItemStats.DateInactivate
                                                Exit For
                                            End If
                                        Case Else
                                            tResult = Model.Enums.ItemStats.DateInactivate
                                    End Select
                                End If
                            End If
                        Next
                    End If
                Else
                    For Each month As Integer In months
                        If day <= Date.DaysInMonth(year, month) Then
                            If New Date(year, month, day).DayOfWeek = tDayOfWeek Then
                                tResult = If(year < dayItem.Year, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate)
                                Exit For
                            End If
                        End If
                    Next
                End If

                Return tResult
            End If
        End Function

        ''' <summary>
        ''' A listed month gives DateActivate. Otherwise the ascending scan gives DateExpired when
        ''' all listed months are earlier and DateInactivate at the first later month. For another
        ''' year, a non-empty list decides by year order.
        ''' </summary>
        Private Shared Function GetAnyDayStatWithMonths(ByVal year As Integer, ByVal months As List(Of Integer), ByVal dayItem As Date) As Model.Enums.ItemStats
            Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid

            If year = dayItem.Year Then
                If months.Contains(dayItem.Month) Then
                    tResult = Model.Enums.ItemStats.DateActivate
                Else
                    For Each month As Integer In months
                        If month < dayItem.Month Then
                            tResult = Model.Enums.ItemStats.DateExpired
                        Else
                            tResult = Model.Enums.ItemStats.DateInactivate
                            Exit For
                        End If
                    Next
                End If
            ElseIf months.Count > 0 Then
                tResult = If(year < dayItem.Year, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate)
            End If

            Return tResult
        End Function

        ''' <summary>
        ''' A listed month gives DateActivate only on the matching weekday. Otherwise, in dayItem's
        ''' month, the rest of the month is searched for that weekday: one found gives
        ''' DateInactivate; none found gives DateExpired and the scan moves on to later months. On
        ''' Friday the 29th of a 30-day month with a Monday filter, the 29th and 30th fail, and the
        ''' next listed month gives DateInactivate.
        ''' </summary>
        Private Shared Function GetAnyDayStatWithMonths(ByVal year As Integer, ByVal months As List(Of Integer), ByVal dayItem As Date, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Model.Enums.ItemStats
            Dim tResult As Model.Enums.ItemStats = Model.Enums.ItemStats.DateInvalid
            Dim tDayOfWeek As DayOfWeek = CType((weekday Mod 7), DayOfWeek)

            If year = dayItem.Year Then
                If months.Contains(dayItem.Month) AndAlso dayItem.DayOfWeek = tDayOfWeek Then
                    tResult = Model.Enums.ItemStats.DateActivate
                Else
                    For Each month As Integer In months
                        Select Case month
                            Case Is < dayItem.Month
                                tResult = Model.Enums.ItemStats.DateExpired
                            Case dayItem.Month
                                tResult = Model.Enums.ItemStats.DateExpired

                                ' The loop starts at dayItem's own day, but that day can only be
                                ' reached with a non-matching weekday, because a listed month on a
                                ' matching weekday has already returned DateActivate.
                                For index As Integer = dayItem.Day To Date.DaysInMonth(year, month)
                                    If New Date(year, month, index).DayOfWeek = tDayOfWeek Then
                                        tResult = Model.Enums.ItemStats.DateInactivate
                                        Exit For
                                    End If
                                Next

                                If tResult <> Model.Enums.ItemStats.DateInactivate Then
                                    Continue For
                                End If

                                Exit For
                            Case Else
                                tResult = Model.Enums.ItemStats.DateInactivate
                                Exit For
                        End Select
                    Next
                End If
            ElseIf months.Count > 0 Then
                tResult = If(year < dayItem.Year, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate)
            End If

            Return tResult
        End Function


#End Region

#End Region

#Region "Valid Date"

        ''' <summary>
        ''' True only when every field is concrete: the day is a real day (not Any, LastDay, OddDays
        ''' or EvenDays), the month is not Any, OddMonths or EvenMonths, and the year is not Any.
        ''' </summary>
        Private Shared Function IsDateNoAny(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu) As Boolean
            Return day <> UI.Enums.StaticDayMenu.Any AndAlso day <> UI.Enums.StaticDayMenu.LastDay AndAlso day <> UI.Enums.StaticDayMenu.OddDays AndAlso day <> UI.Enums.StaticDayMenu.EvenDays AndAlso month <> UI.Enums.StaticMonthMenu.Any AndAlso month <> UI.Enums.StaticMonthMenu.OddMonths AndAlso month <> UI.Enums.StaticMonthMenu.EvenMonths AndAlso year <> UI.Enums.StaticYearMenu.Any
        End Function

        ''' <summary>
        ''' True only when day, month and year are all the wildcard.
        ''' </summary>
        Private Shared Function IsDateAny(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu) As Boolean
            Return day = UI.Enums.StaticDayMenu.Any AndAlso month = UI.Enums.StaticMonthMenu.Any AndAlso year = UI.Enums.StaticYearMenu.Any
        End Function

        ''' <summary>
        ''' Rates the pattern against the current clock, so the answer for a concrete-year pattern
        ''' can change over time. Only DateInvalid counts as invalid; expired patterns still pass.
        ''' </summary>
        Public Shared Function IsValidDate(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Boolean
            Return Tool.Date.GetDateStat(day, month, year, Date.Now, weekday) <> Model.Enums.ItemStats.DateInvalid
        End Function

        ''' <summary>
        ''' Lists every real date in the given calendar year that matches the day choice across the
        ''' months from GetMonths. A concrete day uses its menu value as the day number and skips
        ''' months too short to hold it.
        ''' </summary>
        Private Shared Function GetDays(ByVal year As Integer, ByVal month As UI.Enums.StaticMonthMenu, ByVal day As UI.Enums.StaticDayMenu) As List(Of Date)
            Dim tMonthStart As Integer = IIf(month = UI.Enums.StaticMonthMenu.OddMonths, 1, 2)
            Dim tMonthEnd As Integer = IIf(month = UI.Enums.StaticMonthMenu.OddMonths, 11, 12)
            Dim tMonthStep As Integer = IIf(month = UI.Enums.StaticMonthMenu.Any, 1, 2)
            Dim tOut As New List(Of Date)
            Dim tDay As Integer = CInt(day)

            Select Case day
                Case UI.Enums.StaticDayMenu.LastDay
                    For Each currentMonth As Integer In Tool.Date.GetMonths(month)
                        tOut.Add(New Date(year, currentMonth, Date.DaysInMonth(year, currentMonth)))
                    Next
                Case UI.Enums.StaticDayMenu.OddDays
                    For Each tempMonth As Integer In Tool.Date.GetMonths(month)
                        ' Odd days step 1, 3, … 31 and even days 2, 4, … 30, each clipped to the
                        ' month length. February in a non-leap year therefore ends at 27 and 28
                        ' respectively.
                        For currentDay As Integer = 1 To 31 Step 2
                            If currentDay <= Date.DaysInMonth(year, tempMonth) Then
                                tOut.Add(New Date(year, tempMonth, currentDay))
                            End If
                        Next
                    Next
                Case UI.Enums.StaticDayMenu.EvenDays
                    For Each tempMonth As Integer In Tool.Date.GetMonths(month)
                        For currentDay As Integer = 2 To 30 Step 2
                            If currentDay <= Date.DaysInMonth(year, tempMonth) Then
                                tOut.Add(New Date(year, tempMonth, currentDay))
                            End If
                        Next
                    Next
                Case Else
                    For Each tempMonth As Integer In Tool.Date.GetMonths(month)
                        If tDay <= Date.DaysInMonth(year, tempMonth) Then
                            tOut.Add(New Date(year, tempMonth, tDay))
                        End If
                    Next
            End Select

            Return tOut
        End Function

        ''' <summary>
        ''' Builds the ascending month list that every *WithMonths scan relies on. OddMonths gives
        ''' 1, 3, … 11, EvenMonths gives 2, 4, … 12, Any gives 1-12, and a specific month gives a
        ''' single entry. Callers pass these values to New Date as month numbers, so January through
        ''' December must be valued 1-12.
        ''' </summary>
        Private Shared Function GetMonths(ByVal month As UI.Enums.StaticMonthMenu) As List(Of Integer)
            Dim monthStart As Integer = UI.Enums.StaticMonthMenu.January
            Dim monthEnd As Integer = UI.Enums.StaticMonthMenu.December
            Dim monthStep As Integer = 1
            Dim out As New List(Of Integer)

            Select Case month
                Case UI.Enums.StaticMonthMenu.OddMonths
                    monthEnd = UI.Enums.StaticMonthMenu.November
                    monthStep = 2
                Case UI.Enums.StaticMonthMenu.EvenMonths
                    monthStart = UI.Enums.StaticMonthMenu.February
                    monthStep = 2
                Case UI.Enums.StaticMonthMenu.Any
                Case Else
                    monthStart = month
                    monthEnd = month
            End Select

            For current As Integer = monthStart To monthEnd Step monthStep
                out.Add(current)
            Next

            Return out
        End Function

        ''' <summary>
        ''' True as soon as any date from GetDays falls on the weekday; weekday Mod 7 lets a menu
        ''' value of 7 match Sunday.
        ''' </summary>
        Private Shared Function ExistDayMatchWeekDay(ByVal year As Integer, ByVal month As UI.Enums.StaticMonthMenu, ByVal day As UI.Enums.StaticDayMenu, ByVal weekday As UI.Enums.StaticWeekDayMenu) As Boolean
            Dim tDays As List(Of Date) = Tool.Date.GetDays(year, month, day)

            For Each currentDay As Date In tDays
                If CInt(currentDay.DayOfWeek) = weekday Mod 7 Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' For a wildcard year, February accepts concrete days up to 29 and the 30-day months
        ''' accept days up to 30. Every other month choice, including Any, OddMonths and EvenMonths,
        ''' accepts everything. A day value outside 1-31 that is not a wildcard kind returns False.
        ''' </summary>
        Private Shared Function IsValidDateAnyYear(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu) As Boolean
            Select Case month
                Case UI.Enums.StaticMonthMenu.February
                    Select Case day
                        Case UI.Enums.StaticDayMenu.Any, UI.Enums.StaticDayMenu.LastDay, UI.Enums.StaticDayMenu.OddDays, UI.Enums.StaticDayMenu.EvenDays
                            Return True
                        Case Else
                            If Tool.Date.IsRealDay(day) Then
                                Return day <= 29
                            End If
                    End Select
                Case UI.Enums.StaticMonthMenu.April, UI.Enums.StaticMonthMenu.June, UI.Enums.StaticMonthMenu.September, UI.Enums.StaticMonthMenu.November
                    Select Case day
                        Case UI.Enums.StaticDayMenu.Any, UI.Enums.StaticDayMenu.LastDay, UI.Enums.StaticDayMenu.OddDays, UI.Enums.StaticDayMenu.EvenDays
                            Return True
                        Case Else
                            If Tool.Date.IsRealDay(day) Then
                                Return day <= 30
                            End If
                    End Select
                Case Else
                    Return True
            End Select

            Return False
        End Function

#Region "Valid date range"

        ''' <summary>
        ''' This and the five pair helpers below classify a start/end field pair as both wildcard or
        ''' both concrete. A mixed pair is neither, and the range validators reject it.
        ''' </summary>
        Private Shared Function IsDateRangeDayAny(ByVal dayStart As UI.Enums.StaticDayMenu, ByVal dayEnd As UI.Enums.StaticDayMenu) As Boolean
            Return dayStart = UI.Enums.StaticDayMenu.Any AndAlso dayEnd = UI.Enums.StaticDayMenu.Any
        End Function

        Private Shared Function IsDateRangeDayNoAny(ByVal dayStart As UI.Enums.StaticDayMenu, ByVal dayEnd As UI.Enums.StaticDayMenu) As Boolean
            Return dayStart <> UI.Enums.StaticDayMenu.Any AndAlso dayEnd <> UI.Enums.StaticDayMenu.Any
        End Function

        Private Shared Function IsDateRangeMonthAny(ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu) As Boolean
            Return monthStart = UI.Enums.StaticMonthMenu.Any AndAlso monthEnd = UI.Enums.StaticMonthMenu.Any
        End Function

        Private Shared Function IsDateRangeMonthNoAny(ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu) As Boolean
            Return monthStart <> UI.Enums.StaticMonthMenu.Any AndAlso monthEnd <> UI.Enums.StaticMonthMenu.Any
        End Function

        Private Shared Function IsDateRangeYearAny(ByVal yearStart As UI.Enums.StaticYearMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Boolean
            Return yearStart = UI.Enums.StaticYearMenu.Any AndAlso yearEnd = UI.Enums.StaticYearMenu.Any
        End Function

        Private Shared Function IsDateRangeYearNoAny(ByVal yearStart As UI.Enums.StaticYearMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Boolean
            Return yearStart <> UI.Enums.StaticYearMenu.Any AndAlso yearEnd <> UI.Enums.StaticYearMenu.Any
        End Function

        ''' <summary>
        ''' Both days concrete with start ≤ end is valid. A later start day needs both months
        ''' concrete and in valid order and the years valid. Then start month &lt; end month is
        ''' valid; otherwise concrete years must have start year &lt; end year. For example, days
        ''' 20→10 with months 3→4 are valid because 3 &lt; 4.
        ''' </summary>
        Private Shared Function IsDateRangeDayValid(ByVal dayStart As UI.Enums.StaticDayMenu, ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal yearStart As UI.Enums.StaticYearMenu, ByVal dayEnd As UI.Enums.StaticDayMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Boolean
            'check week day pattern
            If (dayStart = UI.Enums.StaticDayMenu.Any And dayEnd <> UI.Enums.StaticDayMenu.Any) OrElse (dayStart <> UI.Enums.StaticDayMenu.Any And dayEnd = UI.Enums.StaticDayMenu.Any) Then
                Return False
            ElseIf Tool.Date.IsDateRangeDayAny(dayStart, dayEnd) Then
                Return True
            ElseIf Tool.Date.IsDateRangeDayNoAny(dayStart, dayEnd) Then
                If dayStart <= dayEnd Then
                    Return True
                ElseIf Tool.Date.IsDateRangeMonthValid(monthStart, yearStart, monthEnd, yearEnd) AndAlso Tool.Date.IsDateRangeMonthNoAny(monthStart, monthEnd) AndAlso Tool.Date.IsDateRangeYearValid(yearStart, yearEnd) Then
                    If monthStart < monthEnd Then
                        Return True
                    ElseIf Tool.Date.IsDateRangeYearNoAny(yearStart, yearEnd) Then
                        Return yearStart < yearEnd
                    End If
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Converts each DateInfo field to its menu enum with the DateInfo.To*Enum helpers, then
        ''' applies the enum-based rules below.
        ''' </summary>
        Public Shared Function IsDateRangeValid(ByVal valueStart As Model.Data.DateInfo, ByVal valueEnd As Model.Data.DateInfo, ByVal isAnyRuleActif As Boolean) As Boolean
            Return Tool.Date.IsDateRangeValid(Model.Data.DateInfo.ToDayEnum(valueStart.Day), Model.Data.DateInfo.ToMonthEnum(valueStart.Month), Model.Data.DateInfo.ToYearEnum(valueStart.Year), Model.Data.DateInfo.ToDayEnum(valueEnd.Day), Model.Data.DateInfo.ToMonthEnum(valueEnd.Month), Model.Data.DateInfo.ToYearEnum(valueEnd.Year), isAnyRuleActif)
        End Function

        ''' <summary>
        ''' When the any-rule flag is set, each endpoint must be all wildcards (count 3) or none
        ''' (count 0), so day Any, month 5, year Any (count 2) is rejected. Both endpoints must then
        ''' be valid on their own. An ordered or incomparable pair (Less or None) passes. Any other
        ''' result, Equals included, passes only when a year is a wildcard, so the range can wrap
        ''' into another year.
        ''' </summary>
        Public Shared Function IsDateRangeValid(ByVal dayStart As UI.Enums.StaticDayMenu, ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal yearStart As UI.Enums.StaticYearMenu, ByVal dayEnd As UI.Enums.StaticDayMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu, ByVal yearEnd As UI.Enums.StaticYearMenu, ByVal isAnyRuleOnAction As Boolean) As Boolean
            If isAnyRuleOnAction Then
                Dim startCount As Integer = If(dayStart = UI.Enums.StaticDayMenu.Any, 1, 0) + If(monthStart = UI.Enums.StaticMonthMenu.Any, 1, 0) + If(yearStart = UI.Enums.StaticYearMenu.Any, 1, 0)
                Dim endCount As Integer = If(dayEnd = UI.Enums.StaticDayMenu.Any, 1, 0) + If(monthEnd = UI.Enums.StaticMonthMenu.Any, 1, 0) + If(yearEnd = UI.Enums.StaticYearMenu.Any, 1, 0)

                If (startCount <> 3 AndAlso startCount <> 0) OrElse (endCount <> 3 AndAlso endCount <> 0) Then
                    Return False
                End If
            End If

            If Tool.Date.IsValidDate(dayStart, monthStart, yearStart, UI.Enums.StaticWeekDayMenu.Any) AndAlso Tool.Date.IsValidDate(dayEnd, monthEnd, yearEnd, UI.Enums.StaticWeekDayMenu.Any) Then
                Dim rangeResult As Model.Enums.CompareResult = Tool.Date.ComparingBinaryDates(dayStart, monthStart, yearStart, dayEnd, monthEnd, yearEnd)

                If rangeResult = Model.Enums.CompareResult.Less OrElse rangeResult = Model.Enums.CompareResult.None Then
                    Return True
                Else
                    Return yearEnd = UI.Enums.StaticYearMenu.Any OrElse yearStart = UI.Enums.StaticYearMenu.Any
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Compares year, then month, then day, moving to the next field only when CompareValue
        ''' returns 0 or Equals; a final 0 is normalised to Equals. CByte throws OverflowException
        ''' for values outside 0-255, so every menu value passed here must fit in a byte.
        ''' </summary>
        Public Shared Function ComparingBinaryDates(ByVal dayStart As UI.Enums.StaticDayMenu, ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal yearStart As UI.Enums.StaticYearMenu, ByVal dayEnd As UI.Enums.StaticDayMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Model.Enums.CompareResult
            Dim rangeResult As Model.Enums.CompareResult = RunTime.CompareValue(CByte(yearStart), CByte(yearEnd))

            If rangeResult = 0 OrElse rangeResult = Model.Enums.CompareResult.Equals Then
                rangeResult = RunTime.CompareValue(CByte(monthStart), CByte(monthEnd))

                If rangeResult = 0 OrElse rangeResult = Model.Enums.CompareResult.Equals Then
                    rangeResult = RunTime.CompareValue(CByte(dayStart), CByte(dayEnd))

                    If rangeResult = 0 Then
                        Return Model.Enums.CompareResult.Equals
                    Else
                        Return rangeResult
                    End If
                Else
                    Return rangeResult
                End If
            Else
                Return rangeResult
            End If
        End Function

        ''' <summary>
        ''' Mixed wildcard/concrete years are rejected and two wildcards accepted. Concrete years
        ''' must satisfy start ≤ end, so an equal pair is allowed.
        ''' </summary>
        Private Shared Function IsDateRangeYearValid(ByVal yearStart As UI.Enums.StaticYearMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Boolean
            'check year pattern
            If (yearStart = UI.Enums.StaticYearMenu.Any And yearEnd <> UI.Enums.StaticYearMenu.Any) OrElse (yearStart <> UI.Enums.StaticYearMenu.Any And yearEnd = UI.Enums.StaticYearMenu.Any) Then
                Return False
            ElseIf Tool.Date.IsDateRangeYearAny(yearStart, yearEnd) Then
                Return True
            ElseIf Tool.Date.IsDateRangeYearNoAny(yearStart, yearEnd) Then
                Return yearStart <= yearEnd
            End If

            Return False
        End Function

        ''' <summary>
        ''' True only when day, month and year are wildcards at both ends.
        ''' </summary>
        Private Shared Function IsDateRangeAny(ByVal dayStart As UI.Enums.StaticDayMenu, ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal yearStart As UI.Enums.StaticYearMenu, ByVal dayEnd As UI.Enums.StaticDayMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Boolean
            Return Tool.Date.IsDateRangeDayAny(dayStart, dayEnd) AndAlso Tool.Date.IsDateRangeMonthAny(monthStart, monthEnd) AndAlso Tool.Date.IsDateRangeYearAny(yearStart, yearEnd)
        End Function

        ''' <summary>
        ''' True only when day, month and year are concrete at both ends.
        ''' </summary>
        Private Shared Function IsDateRangeNoAny(ByVal dayStart As UI.Enums.StaticDayMenu, ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal yearStart As UI.Enums.StaticYearMenu, ByVal dayEnd As UI.Enums.StaticDayMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Boolean
            Return Tool.Date.IsDateRangeDayNoAny(dayStart, dayEnd) AndAlso Tool.Date.IsDateRangeMonthNoAny(monthStart, monthEnd) AndAlso Tool.Date.IsDateRangeYearNoAny(yearStart, yearEnd)
        End Function

        ''' <summary>
        ''' Concrete months in order are valid. A start month after the end month is valid only when
        ''' the years are valid and the start year is strictly earlier: months 11→2 pass with years
        ''' 100→101 but fail with both years Any, because Any &lt; Any is false.
        ''' </summary>
        Private Shared Function IsDateRangeMonthValid(ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal yearStart As UI.Enums.StaticYearMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu, ByVal yearEnd As UI.Enums.StaticYearMenu) As Boolean
            If (monthStart = UI.Enums.StaticMonthMenu.Any And monthEnd <> UI.Enums.StaticMonthMenu.Any) OrElse (monthStart <> UI.Enums.StaticMonthMenu.Any And monthEnd = UI.Enums.StaticMonthMenu.Any) Then
                Return False
            ElseIf Tool.Date.IsDateRangeMonthAny(monthStart, monthEnd) Then
                Return True
            ElseIf Tool.Date.IsDateRangeMonthNoAny(monthStart, monthEnd) Then
                If monthStart <= monthEnd Then
                    Return True
                ElseIf Tool.Date.IsDateRangeYearValid(yearStart, yearEnd) Then
                    Return yearStart < yearEnd
                End If
            End If

            Return False
        End Function

#End Region

#End Region

#Region "Specify date state"

#Region "Specific Days"

        ''' <summary>
        ''' Rates a wildcard-year pattern against today. A month mismatch gives DateInactivate
        ''' straight away, and DateExpired is never returned because the pattern recurs. Any day is
        ''' active. LastDay compares today with the current month's length. OddDays and EvenDays
        ''' return directly from a remainder test on today's day number. A concrete day is active
        ''' only when it equals today.
        ''' </summary>
        Private Shared Function GetStatWithAnyYear(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu) As Model.Enums.ItemStats
            Dim tDayValue As Integer

            Select Case month
                Case UI.Enums.StaticMonthMenu.Any
                Case UI.Enums.StaticMonthMenu.OddMonths
                    If Date.Now.Month Mod 2 = 0 Then
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
                Case UI.Enums.StaticMonthMenu.EvenMonths
                    If Date.Now.Month Mod 2 = 1 Then
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
                Case Else
                    If Date.Now.Month <> month Then
                        Return Model.Enums.ItemStats.DateInactivate
                    End If
            End Select

            tDayValue = day
            Select Case day
                Case UI.Enums.StaticDayMenu.Any
                    Return Model.Enums.ItemStats.DateActivate
                Case UI.Enums.StaticDayMenu.LastDay
                    tDayValue = Date.DaysInMonth(Date.Now.Year, Date.Now.Month)
                Case UI.Enums.StaticDayMenu.OddDays
                    Return If(Date.Now.Day Mod day = 1, Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateInactivate)
                Case UI.Enums.StaticDayMenu.EvenDays
                    Return If(Date.Now.Day Mod day = 0, Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateInactivate)
            End Select

            Return If(tDayValue = Date.Now.Day, Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateInactivate)
        End Function

        ''' <summary>
        ''' A specific month later than now gives DateInactivate, and an earlier one gives
        ''' DateExpired. When the month fits and the target day is today or earlier, the result is
        ''' DateActivate if equal and DateInactivate otherwise. A later day falls through to the end
        ''' test: with OddMonths, day 25, on 20 November, the current month reaches the last pattern
        ''' month 11, so the result is DateExpired.
        ''' </summary>
        Private Shared Function GetStatWithTriYear(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu) As Model.Enums.ItemStats
            Dim tValid As Boolean = True
            Dim tDayValue As Integer
            Dim tMonthEndValue As Integer = 12

            Select Case month
                Case UI.Enums.StaticMonthMenu.Any
                    tValid = True
                Case UI.Enums.StaticMonthMenu.OddMonths
                    tValid = Date.Now.Month Mod 2 > 0
                    tMonthEndValue = 11
                Case UI.Enums.StaticMonthMenu.EvenMonths
                    tValid = Date.Now.Month Mod 2 = 0
                Case Else
                    If month > Date.Now.Month Then
                        Return Model.Enums.ItemStats.DateInactivate
                    ElseIf month = Date.Now.Month Then
                        tValid = True
                    Else
                        Return Model.Enums.ItemStats.DateExpired
                    End If
            End Select

            tDayValue = day
            Select Case day
                Case UI.Enums.StaticDayMenu.LastDay
                    tDayValue = Date.DaysInMonth(Date.Now.Year, Date.Now.Month)
                Case UI.Enums.StaticDayMenu.Any
                    Return Model.Enums.ItemStats.DateActivate
            End Select

            If tValid Then
                If tDayValue <= Date.Now.Day Then
                    Return If(tDayValue = Date.Now.Day, Model.Enums.ItemStats.DateActivate, Model.Enums.ItemStats.DateInactivate)
                End If
            End If

            If Date.Now.Month >= tMonthEndValue Then
                Return Model.Enums.ItemStats.DateExpired
            Else
                Return Model.Enums.ItemStats.DateInactivate
            End If
        End Function

#End Region

#End Region

#Region "Comparing"

        ''' <summary>
        ''' DateTime comparison uses ticks only, so when the values are equal (even with different
        ''' Kind) value2 is returned.
        ''' </summary>
        Public Shared Function Max(ByVal value1 As Date, ByVal value2 As Date) As Date
            Return If(value1 <= value2, value2, value1)
        End Function

        ''' <summary>
        ''' For equal values, value1 is returned.
        ''' </summary>
        Public Shared Function Min(ByVal value1 As Date, ByVal value2 As Date) As Date
            Return If(value1 > value2, value2, value1)
        End Function

#End Region

#Region "Checking"

        ''' <summary>
        ''' Checks ranges only: day 1-31, month 1-12, and year offset 0-254 (real years 1900 to
        ''' 2154). It does not test whether the day exists in that month, so 31 February passes.
        ''' </summary>
        Public Shared Function IsRealDate(ByVal day As UI.Enums.StaticDayMenu, ByVal month As UI.Enums.StaticMonthMenu, ByVal year As UI.Enums.StaticYearMenu) As Boolean
            Return Tool.Date.IsRealDay(day) AndAlso Tool.Date.IsRealMonth(month) AndAlso Tool.Date.IsRealYear(year)
        End Function

        ''' <summary>
        ''' Casts the raw DateInfo fields to the menu enums without conversion, so the field values
        ''' must already use the menu encoding.
        ''' </summary>
        Public Shared Function IsRealDate(ByVal value As Model.Data.DateInfo) As Boolean
            Return Tool.Date.IsRealDate(CType(value.Day, UI.Enums.StaticDayMenu), CType(value.Month, UI.Enums.StaticMonthMenu), CType(value.Year, UI.Enums.StaticYearMenu))
        End Function

        Public Shared Function IsRealDay(ByVal value As Integer) As Boolean
            Select Case value
                Case 1 To 31
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Shared Function IsRealMonth(ByVal value As Integer) As Boolean
            Select Case value
                Case 1 To 12
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Shared Function IsRealYear(ByVal value As Integer) As Boolean
            Select Case value
                Case 0 To 254
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' An invalid range never selects. Two endpoints that IsSupportAnyDate accepts select every
        ''' day. Otherwise the day is first compared with each endpoint as a whole date. Depending
        ''' on those results, a field-by-field comparison then handles ranges that wrap around the
        ''' end of a month or year.
        ''' </summary>
        Public Shared Function IsDaySelected(ByVal value As Infragistics.Win.UltraWinSchedule.Day, ByVal dayStart As UI.Enums.StaticDayMenu, ByVal monthStart As UI.Enums.StaticMonthMenu, ByVal yearStart As UI.Enums.StaticYearMenu, ByVal dayEnd As UI.Enums.StaticDayMenu, ByVal monthEnd As UI.Enums.StaticMonthMenu, ByVal yearEnd As UI.Enums.StaticYearMenu, ByVal dateRangeAnyRuleOnAction As Boolean) As Boolean
            If Not Tool.Date.IsDateRangeValid(dayStart, monthStart, yearStart, dayEnd, monthEnd, yearEnd, dateRangeAnyRuleOnAction) Then
                Return False
            ElseIf Tool.Date.IsSupportAnyDate(dayStart, monthStart, yearStart) AndAlso Tool.Date.IsSupportAnyDate(dayEnd, monthEnd, yearEnd) Then
                Return True
            Else
                Dim tResultFrom1 As Model.Enums.CompareResult = Tool.Date.CompareDate(value, dayStart, monthStart, yearStart)
                Dim tResultFrom2 As Model.Enums.CompareResult = Tool.Date.CompareDate(value, dayEnd, monthEnd, yearEnd)

                ' This test depends on the underlying order of CompareResult: start results at or
                ' below Equals, together with an end result of Greater, Equals or None, count as
                ' inside the range.
                If tResultFrom1 <= Model.Enums.CompareResult.Equals Then
                    Select Case tResultFrom2
                        Case Model.Enums.CompareResult.Greater, Model.Enums.CompareResult.Equals, Model.Enums.CompareResult.None
                            Return True
                    End Select
                End If

                Dim tResult1 As Generic.MultipleItems(Of String, Model.Enums.CompareResult) = Tool.Date.CompareBinaryDateMultiple(value, dayStart, monthStart, yearStart)
                Dim tResult2 As Generic.MultipleItems(Of String, Model.Enums.CompareResult) = Tool.Date.CompareBinaryDateMultiple(value, dayEnd, monthEnd, yearEnd)

                ' Used only when CompareValue returned 0 for the year field at both ends; in every
                ' other case the method falls through to False.
                If tResult1("year") = 0 AndAlso tResult2("year") = 0 Then
                    'only compare larger portion
                    If tResult1("month") = 0 AndAlso tResult2("month") = 0 Then
                        'month
                        If tResult1("day") <> 0 AndAlso tResult2("day") <> 0 Then
                            ' Wrap within a month: with start 25 and end 5, day 3 and day 25 are
                            ' selected while day 10 is not. A start ≤ end was already decided
                            ' above, so here it gives False.
                            If dayStart <= dayEnd Then
                                Return False
                            End If

                            Select Case value.DayNumber
                                Case dayEnd, dayStart
                                    Return True
                                Case dayEnd To dayStart
                                    Return False
                                Case Else
                                    Return True
                            End Select
                        End If
                    ElseIf tResult1("month") <> 0 AndAlso tResult2("month") <> 0 Then
                        'equals year
                        'year
                        If tResult1("day") <> 0 AndAlso tResult2("day") <> 0 Then
                            ' Both endpoints become real dates in the viewed day's year, with the
                            ' day clamped to the month length. With start 20 November and end 10
                            ' February, 5 January is selected and 1 June is not; an ordered pair
                            ' gives False.
                            Dim itemDate1 As Date = Tool.Date.GetDateFromYearAndMonth(dayStart, monthStart, value.Month.Year.YearNumber)
                            Dim itemDate2 As Date = Tool.Date.GetDateFromYearAndMonth(dayEnd, monthEnd, value.Month.Year.YearNumber)

                            If itemDate1 <= itemDate2 Then
                                Return False
                            End If

                            Dim valueDate As Date = value.Date

                            Select Case valueDate
                                Case itemDate1, itemDate2
                                    Return True
                                Case itemDate2 To itemDate1
                                    Return False
                                Case Else
                                    Return True
                            End Select
                        ElseIf tResult1("day") = 0 AndAlso tResult2("day") = 0 AndAlso monthEnd < monthStart Then
                            'the same year, compare monthstart and monthend
                            Dim tDayValue As Integer = value.Month.MonthNumber

                            ' Month-only wrap, used when both day results are 0 and the end month
                            ' precedes the start month. With months 11→2, December is selected and
                            ' June is not; the endpoint months themselves are selected.
                            Select Case tDayValue
                                Case monthStart, monthEnd
                                    Return True
                                Case monthEnd To monthStart
                                    Return False
                                Case Else
                                    Return True
                            End Select
                        End If
                    End If
                End If

                Return False
            End If
        End Function

        ''' <summary>
        ''' Clamps the day to the month length, so day 31 in April becomes 30, and in February of a
        ''' non-leap year becomes 28.
        ''' </summary>
        Private Shared Function GetDateFromYearAndMonth(ByVal day As Integer, ByVal month As Integer, ByVal year As Integer) As Date
            Return New Date(year, month, Math.Min(Date.DaysInMonth(year, month), day))
        End Function

        ''' <summary>
        ''' Field priority is year, then month, then day, with each call taking the second triple
        ''' (the pattern) first and the first triple second. month1 and year1 go through CByte,
        ''' which throws OverflowException above 255.
        ''' </summary>
        Public Shared Function CompareBinaryDate(ByVal day As Byte, ByVal month As Byte, ByVal year As Byte, ByVal day1 As Byte, ByVal month1 As Integer, ByVal year1 As Integer) As Model.Enums.CompareResult
            Dim result As Model.Enums.CompareResult = RunTime.CompareValue(CByte(year1), year)

            If result = 0 OrElse result = Model.Enums.CompareResult.Equals Then
                result = RunTime.CompareValue(CByte(month1), month)

                If result = 0 OrElse result = Model.Enums.CompareResult.Equals Then
                    result = RunTime.CompareValue(day1, day)

                    If result = 0 Then
                        Return Model.Enums.CompareResult.Equals
                    Else
                        Return result
                    End If
                Else
                    Return result
                End If
            Else
                Return result
            End If
        End Function

        ''' <summary>
        ''' The control day is reduced to bytes with the year as an offset from 1900. Years outside
        ''' 1900-2155 overflow the Byte conversion and throw.
        ''' </summary>
        Public Shared Function CompareDate(ByVal value As Infragistics.Win.UltraWinSchedule.Day, ByVal day As Byte, ByVal month As Byte, ByVal year As Byte) As Model.Enums.CompareResult
            Return Tool.Date.CompareBinaryDate(CType(value.DayNumber, Byte), CType(value.Month.MonthNumber, Byte), CType(value.Month.Year.YearNumber - 1900, Byte), day, month, year)
        End Function

        ''' <summary>
        ''' True when the day and year bytes are 255 and the month byte is 255, 13 or 14; 13 and 14
        ''' are the values GetMonthName labels as odd and even months. IsDaySelected treats a range
        ''' whose two endpoints both pass this test as selecting every day.
        ''' </summary>
        Public Shared Function IsSupportAnyDate(ByVal day As Byte, ByVal month As Byte, ByVal year As Byte) As Boolean
            Return day = &HFF AndAlso (month = &HFF OrElse month = &HD OrElse month = &HE) AndAlso year = &HFF
        End Function

        Public Shared Function CompareBinaryDateMultiple(ByVal day As Infragistics.Win.UltraWinSchedule.Day, ByVal day1 As Byte, ByVal month1 As Byte, ByVal year1 As Byte) As Generic.MultipleItems(Of String, Model.Enums.CompareResult)
            Return Tool.Date.CompareBinaryDateMultiple(CType(day.DayNumber, Byte), CType(day.Month.MonthNumber, Byte), CType(day.Month.Year.YearNumber - 1900, Byte), day1, month1, year1)
        End Function

        ''' <summary>
        ''' Returns three separate field results keyed "day", "month" and "year". IsDaySelected
        ''' indexes by these exact strings, so the keys must not change. Each CompareValue takes the
        ''' pattern field first.
        ''' </summary>
        Public Shared Function CompareBinaryDateMultiple(ByVal day As Byte, ByVal month As Byte, ByVal year As Byte, ByVal day1 As Byte, ByVal month1 As Byte, ByVal year1 As Byte) As Generic.MultipleItems(Of String, Model.Enums.CompareResult)
            Dim tList1 As String() = {"day", "month", "year"}
            Dim tList2 As Model.Enums.CompareResult() = { _
                RunTime.CompareValue(day1, day), _
                RunTime.CompareValue(month1, month), _
                RunTime.CompareValue(year1, year) _
            }

            Return New Generic.MultipleItems(Of String, Model.Enums.CompareResult)(tList1, tList2)
        End Function

#End Region

#Region "Overlapping"

        ''' <summary>
        ''' Each interval is normalised so its start comes first. Zero-length intervals never
        ''' overlap anything, and intervals are treated as half-open, so 08:00-10:00 and 10:00-12:00
        ''' do not overlap while two intervals with equal starts do.
        ''' </summary>
        Public Shared Function IsOverlapping(ByVal start1 As Date, ByVal end1 As Date, ByVal start2 As Date, ByVal end2 As Date) As Boolean
            Dim tStart1 As Date = Min(start1, end1)
            Dim tEnd1 As Date = Tool.Date.Max(start1, end1)
            Dim tStart2 As Date = Tool.Date.Min(start2, end2)
            Dim tEnd2 As Date = Tool.Date.Max(start2, end2)

            If tStart1 = tEnd1 OrElse tStart2 = tEnd2 Then
                Return False
            Else
                Select Case tStart1
                    Case Is < tStart2
                        Return tEnd1 > tStart2
                    Case tStart2 To tEnd2
                        Return tStart1 < tEnd2
                    Case Else
                        Return False
                End Select
            End If
        End Function

        ''' <summary>
        ''' Compares only day-of-month, hour and minute; seconds, month and year are not consulted.
        ''' </summary>
        Public Shared Function IsNullInterval(ByVal start1 As Date, ByVal end1 As Date) As Boolean
            Return start1.Day = end1.Day AndAlso start1.Hour = end1.Hour AndAlso start1.Minute = end1.Minute
        End Function

        ''' <summary>
        ''' Validates a list of intervals and throws ScheduleException on the first problem found,
        ''' with errorOwner prefixed to the message. Each item is checked for zero length, then for
        ''' crossing midnight, then against every later item for overlap, so n items make n(n-1)/2
        ''' overlap checks. An empty list passes.
        ''' </summary>
        Public Shared Sub CheckError(ByVal items As List(Of Generic.Couple(Of Date, Date)), ByVal errorOwner As String)
            For index As Integer = 0 To items.Count() - 1
                Dim item As Generic.Couple(Of Date, Date) = items(index)

                If item.ItemA = item.ItemB Then
                    Throw New ScheduleException(String.Format("{0} with null time period event error", errorOwner))
                ElseIf Tool.Date.IsCrossingOverDays(item.ItemA, item.ItemB) Then
                    Throw New ScheduleException(String.Format("{0} with crossing multiple days event error", errorOwner))
                End If

                For index2 As Integer = index + 1 To items.Count - 1
                    Dim item2 As Generic.Couple(Of Date, Date) = items(index2)

                    If Tool.Date.IsOverlapping(item.ItemA, item.ItemB, item2.ItemA, item2.ItemB) Then
                        Throw New ScheduleException(String.Format("{0} with overlapping events error", errorOwner))
                    End If
                Next
            Next
        End Sub

#End Region

#Region "DateTime Processing"

        ''' <summary>
        ''' Takes the calendar day from day and the hour, minute and second from time. Milliseconds
        ''' are dropped and the Kind is Unspecified.
        ''' </summary>
        Public Shared Function GetDate(ByVal day As Date, ByVal time As Date) As Date
            Return New Date(day.Year, day.Month, day.Day, time.Hour, time.Minute, time.Second)
        End Function

        ''' <summary>
        ''' Moves day to the nearest date within six days that has the reference weekday: backwards
        ''' when start is true, forwards otherwise. It then applies the time. For a Wednesday with a
        ''' Monday reference, start=True goes back 2 days and start=False goes forward 5. A
        ''' reference of 255 skips the search and keeps day.
        ''' </summary>
        Public Shared Function GetDate(ByVal day As Date, ByVal time As Date, ByVal reference As DayOfWeek, ByVal start As Boolean) As Date
            Dim nextDayIncrement As Integer = IIf(start, -1, 1)

            If reference = day.DayOfWeek Then
                Return Tool.Date.GetDate(day, time)
            ElseIf reference <> 255 Then
                For index As Integer = 1 To 6
                    If reference = day.AddDays(index * nextDayIncrement).DayOfWeek Then
                        Return Tool.Date.GetDate(day.AddDays(index * nextDayIncrement), time)
                    End If
                Next
            End If

            Return Tool.Date.GetDate(day, time)
        End Function

#End Region

        ''' <summary>
        ''' Days from reference forward to the chosen weekday. For menu values 0-6 the result is
        ''' 0-6: with a Friday reference (5) and value 1, 1 - 5 = -4, plus 7 gives 3.
        ''' </summary>
        Public Shared Function GetDayNumber(ByVal reference As Date, ByVal index As UI.Enums.StaticWeekDayMenu) As Integer
            Dim theDay As Integer = Convert.ToInt32(index) - reference.DayOfWeek

            Return IIf(theDay < 0, 7, 0) + theDay
        End Function

    End Class
End Namespace
