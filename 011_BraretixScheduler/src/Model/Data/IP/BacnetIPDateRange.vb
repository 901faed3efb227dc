Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.IP

    Public Class BacnetIPDateRange
        Inherits DateRange

        Private Const FileIndex As Long = 1L

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateRange initialize with current date time
        ''' </summary>
        Public Sub New()
            ' Both ends start as today.
            Me.New(Date.Now, Date.Now)
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateRange with the specified start date and end date.
        ''' </summary>
        ''' <param name="startdate"></param>
        ''' <param name="enddate"></param>
        Public Sub New(startdate As System.DateTime, enddate As System.DateTime)
            MyBase.New(New BacnetIPDateInfo(startdate), New BacnetIPDateInfo(enddate))
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateRange with the specified start date and end date.
        ''' </summary>
        ''' <param name="startdate"></param>
        ''' <param name="enddate"></param>
        Public Sub New(startdate As Network.Data.Bacnet.DateInfo, enddate As Network.Data.Bacnet.DateInfo)
            MyBase.New(New BacnetIPDateInfo(startdate), New BacnetIPDateInfo(enddate))
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateRange from value stream
        ''' </summary>
        ''' <param name="startDay"></param>
        ''' <param name="startMonth"></param>
        ''' <param name="startYear"></param>
        ''' <param name="endDay"></param>
        ''' <param name="endMonth"></param>
        ''' <param name="endYear"></param>
        Public Sub New(startDay As StaticDayMenu,
                       startMonth As StaticMonthMenu,
                       startYear As StaticYearMenu,
                       endDay As StaticDayMenu,
                       endMonth As StaticMonthMenu,
                       endYear As StaticYearMenu)
            ' The weekday of each end is worked out from its day, month and year, so it cannot
            ' disagree with the date.
            MyBase.New(New BacnetIPDateInfo(startYear, startMonth, startDay, CInt(DateRange.GetDayOfWeek(startYear, startMonth, startDay))),
                       New BacnetIPDateInfo(endYear, endMonth, endDay, CInt(DateRange.GetDayOfWeek(endYear, endMonth, endDay))))
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateRange from a Braretix.Network.Data.Bacnet.DateRange object.
        ''' </summary>
        ''' <param name="value"></param>
        Public Sub New(value As Network.Data.Bacnet.DateRange)
            Me.New(value.StartDate, value.EndDate)
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateRange from value() bytes.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="offset"></param>
        Public Sub New(value As Byte(), offset As Integer)
            ' The range starts as today to today before ReadData reads the bytes at offset.
            Me.New()
            ReadData(value, offset)
        End Sub

        ''' <summary>
        ''' Weekdays are derived from the dates, so they must be refreshed whenever day, month or
        ''' year change.
        ''' </summary>
        Protected Overrides Sub UpdateInvisibleElement()
            UpdateDayOfWeek(StartDate)
            UpdateDayOfWeek(EndDate)
        End Sub

        Public Overrides Function GetDateStatus(day As System.DateTime) As Model.Enums.ItemStats

            If Not [Date].IsDateRangeValid(StartDate, EndDate, True) Then
                Return Model.Enums.ItemStats.DateInvalid
            End If

            ' The result is only invalid, expired or inactive: expired when the end date has
            ' expired, otherwise inactive. IIf returns an Object, hence the CInt.
            Return CInt(IIf(EndDate.GetDateStatus(day) = Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateExpired, Model.Enums.ItemStats.DateInactivate))
        End Function

        Public Overrides Sub CheckError()
            ' Weekdays are refreshed before the check, so the check runs on the current dates.
            UpdateInvisibleElement()
            If Not [Date].IsDateRangeValid(StartDate, EndDate, True) Then
                Throw New ScheduleException(String.Format("The invalid date range ({0}) error", [ToString]()))
            End If
        End Sub

        Public Overrides Function IsDaySelected(value As Infragistics.Win.UltraWinSchedule.Day) As Boolean

            Return [Date].IsDaySelected(value, StartDate.Day, StartDate.Month, StartDate.Year, EndDate.Day, EndDate.Month, EndDate.Year, True)
        End Function

        ''' <summary>
        ''' Check if the date range is valid.
        ''' </summary>
        ''' <returns>A boolean indicating if the date range is valid.</returns>
        Public Overrides Function IsValidData() As Boolean

            Try

                UpdateInvisibleElement()

                ' A range whose two ends are both "any" counts as valid.
                If StartDate.IsDateAny AndAlso EndDate.IsDateAny Then
                    Return True
                End If

                ' A range that starts and ends on the same day counts as invalid.
                Return [Date].IsDateRangeValid(StartDate, EndDate, True) AndAlso Not [Date].IsSameDay(StartDate, EndDate)

            Catch ex As Exception
                ' Any exception while checking is logged at debug level and reported as invalid
                ' data, never thrown.
                Logger.Debug($"Error found while checking whether the date range is valid.", ex)
                Return False
            End Try

        End Function

    End Class

End Namespace
