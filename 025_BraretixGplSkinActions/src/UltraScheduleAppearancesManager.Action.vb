Imports Infragistics.Win.UltraWinSchedule

Partial Public Class UltraScheduleAppearancesManager

    ''' <summary>
    ''' Restyles one calendar view: the day view and the multi-month view have their own colors;
    ''' the week view and the single-month view keep theirs.
    ''' </summary>
    Private Sub ExecuteAction(value As Object, ParamArray params As Object())
        If TypeOf value Is UltraDayView Then
            Me.DayViewChanges(DirectCast(value, UltraDayView))
        ElseIf TypeOf value Is UltraMonthViewMulti Then
            Me.MonthViewChanges(DirectCast(value, UltraMonthViewMulti))
        End If
    End Sub

End Class
