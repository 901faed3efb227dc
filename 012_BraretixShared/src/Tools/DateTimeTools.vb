Imports System.Globalization
Imports System.Text

Namespace Tools
    ''' <summary>
    ''' Provides a set of routines to work with datetime values for various formats
    ''' </summary>
    Public NotInheritable Class DateTimeTools

#Region " Constructor "

        Private Sub New()
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Converts a given <b>TimeSpan</b> value to its text representation.
        ''' </summary>
        ''' <param name="span">The value to convert</param>
        ''' <returns>Text representation of the timespan value</returns>
        Public Shared Function ConvertTimeSpanToText(ByVal span As TimeSpan) As String
            ' Only the Hours, Minutes and Seconds components are used, so whole days and
            ' milliseconds are dropped. Example: 1 day 2 hours prints 2 hours, 0 minutes and 0
            ' seconds. A negative span has no positive component and falls through to the
            ' seconds-only branch.
            Dim text As StringBuilder = New StringBuilder()

            If span.Hours > 0 Then
                text.Append(span.Hours)
                text.Append(" ")
                text.Append(My.Resources.FileTransferInfoEventArgs_Hours)
                text.Append(", ")
                text.Append(span.Minutes)
                text.Append(" ")
                text.Append(My.Resources.FileTransferInfoEventArgs_Minutes)
                ' The joining words are fixed English; only the unit names come from resources.
                text.Append(" and ")
                text.Append(span.Seconds)
                text.Append(" ")
                text.Append(My.Resources.FileTransferInfoEventArgs_Seconds)
            ElseIf span.Minutes > 0 Then
                text.Append(span.Minutes)
                text.Append(" ")
                text.Append(My.Resources.FileTransferInfoEventArgs_Minutes)
                text.Append(" and ")
                text.Append(span.Seconds)
                text.Append(" ")
                text.Append(My.Resources.FileTransferInfoEventArgs_Seconds)
            Else
                text.Append(span.Seconds)
                text.Append(" ")
                text.Append(My.Resources.FileTransferInfoEventArgs_Seconds)
            End If

            Return text.ToString()

        End Function

        ''' <summary>
        ''' Gets the ISO8601 week of the year for the given date. ISO8601 weeks start on Monday.
        ''' </summary>
        ''' <param name="date">The date to get the ISO8601 week of year.</param>
        ''' <returns>The week of the year, with the first week starting on the first Monday with at least 4 days in the given year.</returns>
        Public Shared Function GetIso8601WeekOfYear([date] As Date) As Integer
            Dim valueDate As Date, year As Int32

            valueDate = [date]

            ' The year computed for the week is discarded here.
            Return GetIso8601WeekOfYear(valueDate, year)

        End Function

        ''' <summary>
        ''' Gets the ISO8601 week of the year for the given date. ISO8601 weeks start on Monday.
        ''' </summary>
        ''' <param name="date">The date to get the ISO8601 week of year.</param>
        ''' <param name="year">The year for the week number.</param>
        ''' <returns>The week of the year, with the first week starting on the first Monday with at least 4 days in the given year.</returns>
        Public Shared Function GetIso8601WeekOfYear([date] As Date, ByRef year As Int32) As Integer
            Dim valueDate As Date, week As Int32, day As DayOfWeek

            valueDate = [date]
            day = CultureInfo.InvariantCulture.Calendar.GetDayOfWeek(valueDate)

            ' Monday to Wednesday share their ISO week with the Thursday three days later.
            ' Shifting to that day makes the FirstFourDayWeek result agree with ISO 8601 at year
            ' ends. Example: a Monday on 31 December gets week 1 rather than 53.
            If day >= DayOfWeek.Monday AndAlso day <= DayOfWeek.Wednesday Then
                valueDate = valueDate.AddDays(3)
            End If

            week = CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(valueDate, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
            ' The year comes from the unshifted date and is corrected below.
            year = [date].Year

            ' Week 52 or 53 in January belongs to the previous ISO year, and week 1 in December to
            ' the next one.
            If week >= 52 AndAlso [date].Month = 1 Then
                year -= 1
            ElseIf week = 1 AndAlso [date].Month = 12 Then
                year += 1
            End If

            Return week

        End Function

#End Region

    End Class
End Namespace
