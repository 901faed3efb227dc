' Holds helper types for calendar menus. Two small structures pair a week value or a weekday value
' with a schedule month and format as "month name:week". ConnectedDays keeps a start and end day
' as a run of consecutive dates. It can test whether a date lies inside the run or sits directly
' next to it, and it can grow the run by one day at either edge. ToString renders the run in a
' caller-supplied format, or as day numbers only.
Namespace UI.Enums

#Region "Helper Enumaration definitions"

    Friend Structure WeekInMonth
        Public Week As StaticWeekMenu
        Public Month As Infragistics.Win.UltraWinSchedule.Month

        Public Sub New(ByVal value As StaticWeekMenu, ByVal month As Infragistics.Win.UltraWinSchedule.Month)
            Me.Week = value
            Me.Month = month
        End Sub

        Public Overrides Function ToString() As String
            ' The month text comes from Tool.Date.GetMonthName for the month number, followed by
            ' the week enum name.
            Return String.Format("{0}:{1}", Tool.Date.GetMonthName(Month.MonthNumber), Me.Week.ToString)
        End Function
    End Structure

    Friend Structure WeekDayInMonth
        Public Week As StaticWeekDayMenu
        Public Month As Infragistics.Win.UltraWinSchedule.Month

        Public Sub New(ByVal value As StaticWeekDayMenu, ByVal month As Infragistics.Win.UltraWinSchedule.Month)
            Me.Week = value
            Me.Month = month
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}:{1}", Tool.Date.GetMonthName(Month.MonthNumber), Me.Week.ToString)
        End Function
    End Structure

#End Region

    Public Class ConnectedDays
        Public StartDate As DateTime
        Public EndDate As DateTime
        Public Application As SchedulerApplication
        Private m_DateFormat As String

        ''' <summary>
        ''' Both ends are passed through Tool.Date.BegainningOfDay before being stored, and the
        ''' format string is kept for ToString.
        ''' </summary>
        Public Sub New(ByVal dateFormat As String, ByVal startDate As Date, ByVal endDate As Date)
            m_DateFormat = dateFormat
            Me.StartDate = Scheduler.Tool.Date.BegainningOfDay(startDate, 0)
            Me.EndDate = Scheduler.Tool.Date.BegainningOfDay(endDate, 0)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("[{0}, {1}]", Me.StartDate.ToString(m_DateFormat), Me.EndDate.ToString(m_DateFormat))
        End Function

        ''' <summary>
        ''' With forAllMonths set, only the day numbers are shown. For example, a run from the 3rd
        ''' to the 5th gives "[3, 5]".
        ''' </summary>
        Public Overloads Function ToString(ByVal forAllMonths As Boolean) As String
            If forAllMonths Then
                Return String.Format("[{0}, {1}]", Me.StartDate.Day, Me.EndDate.Day)
            Else
                Return Me.ToString
            End If
        End Function

        ''' <summary>
        ''' True when the value is within the inclusive range, or when it falls on the day before
        ''' StartDate or the day after EndDate.
        ''' </summary>
        Public Function IsConnecting(ByVal value As DateTime) As Boolean
            Select Case value
                Case Me.StartDate To Me.EndDate
                    Return True
                Case Else
                    Return Me.IsTouched(value, Me.StartDate) OrElse Me.IsTouched(Me.EndDate, value)
            End Select
        End Function

        ''' <summary>
        ''' When value1 is earlier, this compares the calendar day of value1 plus one with value2's
        ''' calendar day, ignoring time. Equal values count as touching. Otherwise the arguments are
        ''' swapped, so argument order does not matter.
        ''' </summary>
        Private Function IsTouched(ByVal value1 As DateTime, ByVal value2 As DateTime) As Boolean
            Select Case value1
                Case Is < value2
                    Dim added As DateTime = value1.AddDays(1)
                    Return value2.Day.Equals(added.Day) AndAlso value2.Month.Equals(added.Month) AndAlso value2.Year.Equals(added.Year)
                Case value2
                    Return True
                Case Else
                    Return Me.IsTouched(value2, value1)
            End Select
        End Function

        ''' <summary>
        ''' Updates the range of dates supported by this item
        ''' </summary>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Public Sub UpdateRange(ByVal value As DateTime)
            ' Only an adjacent day extends the run. With a run from the 10th to the 12th, a value
            ' on the 9th moves StartDate to the 9th. A value on the 7th, or one inside the run,
            ' changes nothing. The value is stored as given, without BegainningOfDay.
            If Me.IsTouched(value, Me.StartDate) AndAlso value < Me.StartDate Then
                Me.StartDate = value
            End If
            If Me.IsTouched(value, Me.EndDate) AndAlso value > Me.EndDate Then
                Me.EndDate = value
            End If
        End Sub

        ''' <summary>
        ''' Tells whether the given value is in the range of dates
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsInsideRange(ByVal value As DateTime) As Boolean
            ' The value is normalized the same way as the constructor normalizes StartDate and
            ' EndDate, then compared inclusively at both ends.
            Dim reducedDate As DateTime = Scheduler.Tool.Date.BegainningOfDay(value, 0)
            If reducedDate >= Me.StartDate AndAlso reducedDate <= Me.EndDate Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Tells whether the connected days holds only one day
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>To use this function , please ensure first that startdate and enddate have epoch time reset (00:00:00::00000000)</remarks>
        Public Function IsSingleDay() As Boolean
            ' Delegates the test to Tool.Date.IsSameDay on the two stored ends.
            Return Scheduler.Tool.Date.IsSameDay(Me.StartDate, Me.EndDate)
        End Function
    End Class


End Namespace
