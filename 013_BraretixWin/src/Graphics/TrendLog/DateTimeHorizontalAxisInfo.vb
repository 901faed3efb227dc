' Turns a numeric horizontal chart axis into a date-time axis: values are converted to and from
' DateTime through DateTimeLogPoint, and steps are treated as seconds, with a month counted as 30
' days and a year as 360 days. GetAxisMarkPoints snaps a raw step onto the unit tables below and
' then calls UpdateNameFormat, which writes the tick, marker and title formats into the shared
' DateTimeAxisSettings. GetBaseValue anchors the grid on a calendar boundary near the visible left
' edge. GetValueName formats each tick and keeps the previous tick's date in Tag, so whether a
' second-line marker appears depends on the call made before it. A "Format" property-change
' notification copies Format into RegionalFormat, which is the pattern tick labels are printed
' with.
Namespace Graphics.TrendLog
#Region "DateTimeHorizontalAxisInfo"
    ''' <summary>
    ''' Represents a kind of horizontal axis using DateTime values.
    ''' </summary>
    Public Class DateTimeHorizontalAxisInfo
        Inherits HorizontalAxisInfo

#Region "Fields"
        ''' <summary>
        ''' Ascending tables of step multipliers, one per unit, each starting at 0 so the bracket
        ''' searches in GetRoundStepValue and GetCompletmentValue can match any value from zero up.
        ''' GetRoundStepValue picks the nearest entry of a bracket, while GetCompletmentValue uses
        ''' the bracket's upper entry as the multiple to align to.
        ''' </summary>
        Private Shared ReadOnly RangeSeconds() As Integer = New Integer() {0, 1, 2, 4, 5, 6, 10, 12, 15, 20, 30, 60}
        Private Shared ReadOnly RangeMinutes() As Integer = New Integer() {0, 1, 2, 4, 5, 6, 10, 12, 15, 20, 30, 60}
        Private Shared ReadOnly RangeHours() As Integer = New Integer() {0, 1, 2, 4, 6, 12, 24}
        Private Shared ReadOnly RangeDays() As Integer = New Integer() {0, 1, 2, 4, 6, 12, 15, 30}
        Private Shared ReadOnly RangeMonths() As Integer = New Integer() {0, 1, 2, 3, 4, 6, 12}
        ''' <summary>
        ''' A step of more than 1000 units of 360 days matches no bracket and is clamped to the last
        ''' entry.
        ''' </summary>
        Private Shared ReadOnly RangeYears() As Integer = New Integer() {0, 1, 2, 5, 10, 20, 30, 40, 50, 100, 200, 500, 1000}
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Base constructor.
        ''' </summary>
        ''' <param name="owner">Current corresponding a TrendLogManager object.</param>
        ''' <param name="name">Name of object.</param>
        ''' <param name="color">Color of the object.</param>
        ''' <param name="lineColor">Color of the grid lines.</param>
        ''' <param name="font">Font used to print labels.</param>
        ''' <param name="startDate">Start DateTime value.</param>
        ''' <param name="endDate">Final DateTime value.</param>
        Friend Sub New(owner As TrendLogManager, name As String, color As Color, lineColor As Color, font As Font, startDate As DateTime, endDate As DateTime)
            ' Both dates go through the same conversion, so the base axis receives the start value
            ' and the length end minus start; an end date before the start date gives a negative
            ' length.
            MyBase.New(owner, name, color, lineColor, font, DateTimeLogPoint.GetValueFromDateTime(startDate), DateTimeLogPoint.GetValueFromDateTime(endDate) - DateTimeLogPoint.GetValueFromDateTime(startDate))
            ' The shadowing Settings property casts the base value with CType, so it must hold a
            ' DateTimeAxisSettings before any other member reads Settings.
            Settings = New DateTimeAxisSettings(Me)
        End Sub

        ''' <summary>
        ''' Constructor with only 6 necessary parameters
        ''' </summary>	
        ''' <param name="owner">Current corresponding a TrendLogManager object.</param>
        ''' <param name="name">Name of object.</param>
        ''' <param name="color">Color of the object.</param>
        ''' <param name="font">Font used to print labels.</param>
        ''' <param name="startDate">Start DateTime value.</param>
        ''' <param name="endDate">Final DateTime value.</param>
        Public Sub New(owner As TrendLogManager, name As String, color As Color, font As Font, startDate As DateTime, endDate As DateTime)
            ' Takes the grid-line color from the owner, so owner must not be Nothing here or a
            ' NullReferenceException is raised before the chained constructor runs.
            Me.New(owner, name, color, owner.BackLineColor, font, startDate, endDate)
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Gets or sets the axis information value.
        ''' </summary>
        Public Shadows Property Settings() As DateTimeAxisSettings
            Get
                ' Throws InvalidCastException if the base Settings has been replaced by an object
                ' that is not a DateTimeAxisSettings.
                Return CType(MyBase.Settings, DateTimeAxisSettings)
            End Get
            Set(value As DateTimeAxisSettings)
                MyBase.Settings = value
            End Set
        End Property
#End Region

#Region "Functions"
        ''' <summary>
        ''' Gets the display name of the axis for the specified value.
        ''' </summary>
        ''' <param name="value">Current value of the axis.</param>
        ''' <returns>string.</returns>
        Public Overrides Function GetDisplayName(value As Single) As String
            Dim displayName As String = BaseDisplayName

            ' UpdateNameFormat clears AxisMainNameFormat for month and year steps, so at those
            ' scales the title is only the base name without a date in parentheses.
            If Not String.IsNullOrEmpty(Settings.AxisMainNameFormat) Then
                displayName = [String].Format("{0} ({1})", displayName, DateTimeLogPoint.GetDateTimeFromValue(value).ToString(Settings.AxisMainNameFormat))
            End If

            Return displayName
        End Function

        ''' <summary>
        ''' Gets the value name of the axis.
        ''' </summary>
        ''' <param name="value">Current value of the axis.</param>
        ''' <returns>string array.</returns>
        Public Overrides Function GetValueName(value As Single) As String()
            ' Rounding first makes the printed label, the marker test and the value stored in Tag
            ' all use the same date.
            Dim currentValue = GetRoundDate(DateTimeLogPoint.GetDateTimeFromValue(value))
            Dim lastValue As DateTime = currentValue

            ' Tag carries the date of the previous call; when it holds no DateTime, lastValue
            ' equals currentValue, so the year and month tests below cannot add a marker.
            If Tag IsNot Nothing AndAlso TypeOf Tag Is DateTime Then
                lastValue = CDate(Tag)
            End If

            ' Element 0 is the tick label in RegionalFormat; element 1 stays empty unless a
            ' boundary is crossed below.
            Dim result As String() = New String() {currentValue.ToString(Settings.RegionalFormat), ""}

            If Not String.IsNullOrEmpty(Settings.MarkMainNameFormat) Then
                ' For year and month markers the test compares against the previous label; for the
                ' day-level marker format ("dd MMM") it instead checks whether this label falls
                ' exactly at midnight.
                Select Case Settings.MarkMainNameFormat
                    Case "yyyy"
                        If lastValue.Year <> currentValue.Year Then
                            result(1) = currentValue.ToString(Settings.MarkMainNameFormat)
                        End If

                        Exit Select
                    Case "MMM"
                        If lastValue.Month <> currentValue.Month Then
                            result(1) = currentValue.ToString(Settings.MarkMainNameFormat)
                        End If

                        Exit Select
                    Case Else

                        ' The fields that must be zero follow the tick format: with "HH" only the
                        ' hour is checked, with "HH:mm" hour and minute, otherwise also the
                        ' seconds. For example, 00:00:30 gets no marker under "HH:mm:ss".
                        Select Case Settings.RegionalFormat
                            Case "HH"
                                If currentValue.Hour = 0 Then
                                    result(1) = currentValue.ToString(Settings.MarkMainNameFormat)
                                End If

                                Exit Select
                            Case "HH:mm"
                                If currentValue.Minute = 0 AndAlso currentValue.Hour = 0 Then
                                    result(1) = currentValue.ToString(Settings.MarkMainNameFormat)
                                End If

                                Exit Select
                            Case Else
                                If currentValue.Second = 0 AndAlso currentValue.Minute = 0 AndAlso currentValue.Hour = 0 Then
                                    result(1) = currentValue.ToString(Settings.MarkMainNameFormat)
                                End If

                                Exit Select
                        End Select

                        Exit Select
                End Select
            End If

            ' Stored for the next call, so a change of year or month is judged against the label
            ' produced by the previous call, whichever value that was.
            Tag = currentValue

            Return result
        End Function

        Private Function GetRoundDate(value As DateTime) As DateTime
            ' Uses the same 30-day and 360-day bands as UpdateNameFormat. Below 30 days the date
            ' is kept. In the month band a date after the 15th moves to the first of the next
            ' month, keeping the time of day: Jan 20 plus 31 − 20 + 1 = 12 days gives Feb 1. In
            ' the year band a date after June becomes Jan 1 of the next year at midnight.
            Select Case SourceStepValue
                Case < 2592000.0F
                Case < 31104000.0F
                    If value.Day > 15 Then
                        Return value.AddDays(DateTime.DaysInMonth(value.Year, value.Month) - value.Day + 1)
                    End If

                    Exit Select
                Case Else
                    If value.Month > 6 Then
                        Return New DateTime(value.Year + 1, 1, 1, 0, 0, 0)
                    End If

                    Exit Select
            End Select

            Return value
        End Function

        ''' <summary>
        ''' Gets the value name of the axis.
        ''' </summary>
        ''' <param name="value">Current value of the axis.</param>
        ''' <param name="precision">Precision of the current value of the axis.</param>
        ''' <returns>string.</returns>
        Public Overrides Function GetValueName(value As Single, precision As Integer) As String
            ' The precision is not used; this also updates Tag, just like the array overload.
            Return GetValueName(value)(0)
        End Function

        ''' <summary>
        ''' Gets the value full name of the axis.
        ''' </summary>
        ''' <param name="value">Current value of the axis.</param>
        ''' <returns>string.</returns>
        Public Overrides Function GetValueFullName(value As Single) As String
            ' Rounded the same way as tick labels, then printed with a fixed year-to-second
            ' pattern regardless of the step.
            Return GetRoundDate(DateTimeLogPoint.GetDateTimeFromValue(value)).ToString("yyyy-MM-dd HH:mm:ss")
        End Function
#End Region
#Region "Friend Functions"
        ''' <summary>
        ''' Updates the current DateTimeHorizontalAxisInfo object when properties are changed.
        ''' </summary>
        ''' <param name="sender">Current sender.</param>
        ''' <param name="e">Apply addition informations when an event is received.</param>
        Friend Overrides Sub OnReceivingPropertyChanged(sender As Object, e As Events.PropertyChangedArgs)
            ' A "Format" change is not forwarded to the base handler; it only copies Format into
            ' RegionalFormat, which GetValueName prints with.
            Select Case e.PropertyName
                Case "Format"
                    Settings.RegionalFormat = Settings.Format
                    Exit Select
                Case Else
                    MyBase.OnReceivingPropertyChanged(sender, e)
                    Exit Select
            End Select
        End Sub

        Friend Overrides Function GetAxisMarkPoints(startValue As Single, endValue As Single, count As Integer) As Single()
            ' For example, a span of 36000 over 10 marks gives a raw 3600, which falls in the day
            ' band as 1/24 day and snaps to 0, while 30000 over 10 gives 3000, 50 minutes, snapped
            ' to 60 minutes = 3600. If count is 0, Single division gives Infinity or NaN, neither
            ' matches any bracket, and the step becomes 1000 × 31104000.
            Settings.StepValue = GetRoundStepValue(Math.Abs(endValue - startValue) / count)
            UpdateNameFormat()

            ' Only one point is returned: the source start value plus the source step value.
            Return New Single() {SourceStartValue + SourceStepValue}
        End Function
#End Region
#Region "Private Functions"


        ''' <summary>
        ''' Finds the first pair of neighbouring entries that brackets value and returns the nearer
        ''' one scaled by ratio, with a tie going to the lower entry. For example, 7 in RangeSeconds
        ''' falls in 6..10 and gives 6; a value under 0.5 gives 0.
        ''' </summary>
        Private Function GetRoundStepValue(value As Single, data As Integer(), ratio As Single) As Single
            For r = 0 To data.Length - 2
                If value >= data(r) AndAlso value <= data(r + 1) Then
                    If Math.Abs(data(r) - value) <= Math.Abs(data(r + 1) - value) Then
                        Return data(r) * ratio
                    Else
                        Return data(r + 1) * ratio
                    End If
                End If
            Next

            ' Reached only when value exceeds the last entry, or is negative or NaN, because those
            ' match no bracket.
            Return data(data.Length - 1) * ratio
        End Function

        ''' <summary>
        ''' Picks the unit by magnitude, then rounds in that unit. For example, 5000 s is 1.39 h,
        ''' which falls in 1..2 and gives 3600 s. A value just under a band limit can round up to
        ''' the next unit: 59 s snaps to 60 s.
        ''' </summary>
        Private Function GetRoundStepValue(value As Single) As Single

            Select Case value
                Case < 60.0F
                    Return GetRoundStepValue(value / 1, RangeSeconds, 1)
                Case < 3600.0F
                    Return GetRoundStepValue(value / 60, RangeMinutes, 60)
                Case < 86400.0F
                    Return GetRoundStepValue(value / 3600.0F, RangeHours, 3600.0F)
                Case < 2592000.0F
                    Return GetRoundStepValue(value / 86400.0F, RangeDays, 86400.0F)
                Case < 31104000.0F
                    Return GetRoundStepValue(value / 2592000.0F, RangeMonths, 2592000.0F)
                Case Else
                    Return GetRoundStepValue(value / 31104000.0F, RangeYears, 31104000.0F)
            End Select
        End Function

        ''' <summary>
        ''' Formats are chosen from the snapped step. Format is the tick label pattern,
        ''' MarkMainNameFormat is the second-line marker, and AxisMainNameFormat is the title
        ''' suffix, passed through DateTimeLogPoint's regional conversion.
        ''' </summary>
        Protected Overrides Sub UpdateNameFormat()
            Select Case Settings.StepValue
                Case < 60.0F
                    Settings.MarkMainNameFormat = "dd MMM"
                    Settings.AxisMainNameFormat = DateTimeLogPoint.GetRegionalDateTimeFormat("yyyy-MM-dd")
                    Settings.Format = "HH:mm:ss"
                    Exit Select
                Case < 3600.0F
                    Settings.MarkMainNameFormat = "dd MMM"
                    Settings.AxisMainNameFormat = DateTimeLogPoint.GetRegionalDateTimeFormat("yyyy-MM-dd")
                    Settings.Format = "HH:mm"
                    Exit Select
                Case < 86400.0F
                    Settings.MarkMainNameFormat = "dd MMM"
                    Settings.AxisMainNameFormat = DateTimeLogPoint.GetRegionalDateTimeFormat("yyyy-MM")
                    Settings.Format = "HH"
                    Exit Select
                Case < 2592000.0F
                    Settings.MarkMainNameFormat = "MMM"
                    Settings.AxisMainNameFormat = DateTimeLogPoint.GetRegionalDateTimeFormat("yyyy/MM")
                    Settings.Format = "dd"
                    Exit Select
                Case < 31104000.0F
                    Settings.MarkMainNameFormat = "yyyy"
                    Settings.AxisMainNameFormat = ""
                    Settings.Format = "MMM"
                    Exit Select
                Case Else
                    Settings.MarkMainNameFormat = ""
                    Settings.AxisMainNameFormat = ""
                    Settings.Format = "yyyy"
                    Exit Select
            End Select
        End Sub

        ''' <summary>
        ''' Obtains basic value of the horizontal axis.
        ''' </summary>
        ''' <returns>float.</returns>
        Public Overrides Function GetBaseValue() As Single
            ' Converts the left and right edges of the owner's target bounds back to axis values,
            ' so the anchor below is chosen from the range that is currently visible.
            Dim value = MappingInfo.TargetToSource(Owner.TargetBounds.Left)
            Dim startDate As DateTime = DateTimeLogPoint.GetDateTimeFromValue(value)
            Dim endDate As DateTime = DateTimeLogPoint.GetDateTimeFromValue(MappingInfo.TargetToSource(Owner.TargetBounds.Right))
            Dim result As Single = 0

            ' The coarsest calendar field that differs between the two edges sets the anchor: the
            ' start of that field at the right edge's date. For example, Mar 30 to Apr 2 anchors
            ' on Apr 1 at midnight.
            If startDate.Year <> endDate.Year Then
                result = DateTimeLogPoint.GetValueFromDateTime(New DateTime(endDate.Year, 1, 1, 0, 0, 0))
            ElseIf startDate.Month <> endDate.Month Then
                result = DateTimeLogPoint.GetValueFromDateTime(New DateTime(endDate.Year, endDate.Month, 1, 0, 0, 0))
            ElseIf startDate.Day <> endDate.Day Then
                result = DateTimeLogPoint.GetValueFromDateTime(New DateTime(endDate.Year, endDate.Month, endDate.Day, 0, 0, 0))
            ElseIf startDate.Hour <> endDate.Hour Then
                result = DateTimeLogPoint.GetValueFromDateTime(New DateTime(endDate.Year, endDate.Month, endDate.Day, endDate.Hour, 0, 0))
            ElseIf startDate.Minute <> endDate.Minute Then
                result = DateTimeLogPoint.GetValueFromDateTime(New DateTime(endDate.Year, endDate.Month, endDate.Day, endDate.Hour, endDate.Minute, 0))
            Else
                ' Both edges lie within one minute, so the anchor is built from the step in
                ' seconds instead of a calendar field.
                result = GetSecondsBasicValue(Settings.StepValue, startDate)
            End If

            ' Moves the anchor back by whole steps toward the left edge. Truncation goes toward
            ' zero, so the result stays within one step of the edge, on the anchor's side. For
            ' example, an anchor of 1250, an edge of 1000 and a step of 100 give 1250 − 100 × 2 =
            ' 1050.
            Return CSng(result - Settings.StepValue * Math.Truncate((result - value) / Settings.StepValue))
        End Function

        ''' <summary>
        ''' First rounds the second up to a multiple of the bracket's upper entry. It then pulls
        ''' back by the overshoot from GetDualNumber so that whole steps from the result land
        ''' exactly on the next minute. For example, a step of 7 at second 23 goes to 30, then back
        ''' by 5 to 25, since 25 + 5 × 7 = 60.
        ''' </summary>
        Private Function GetSecondsBasicValue(value As Single, dateValue As DateTime) As Single
            Dim result As DateTime = dateValue
            Dim completValue = GetCompletmentValue(RangeSeconds, value, dateValue.Second)

            If completValue > 0 Then
                result = result.AddSeconds(completValue)
            End If

            Dim dualValue = GetDualNumber(60, value, result.Second)

            If dualValue > 0 Then
                result = result.AddSeconds(-dualValue)
            End If

            Return DateTimeLogPoint.GetValueFromDateTime(result)
        End Function


        ''' <summary>
        ''' Returns how far the smallest whole number of steps from value overshoots bound. For
        ''' example, bound 60, step 7 and value 30 give ceil(30 / 7) × 7 − 30 = 5; it is 0 whenever
        ''' the step divides bound − value.
        ''' </summary>
        Private Function GetDualNumber(bound As Integer, stepValue As Single, value As Integer) As Integer
            Return CInt(Math.Ceiling((bound - value) / stepValue) * stepValue + value - bound)
        End Function

        ''' <summary>
        ''' Works like the seconds version in whole minutes, and also drops the seconds before
        ''' aligning to the hour.
        ''' </summary>
        Private Function GetMinutesBasicValue(value As Single, dateValue As DateTime) As Single
            ' The step arrives in seconds; for example, 1800 rounds to 30 minutes.
            Dim minutesValue As Integer = CInt(Math.Round(value / 60.0F))
            Dim result As DateTime = dateValue
            Dim completValue = GetCompletmentValue(RangeMinutes, minutesValue, dateValue.Minute)

            If completValue > 0 Then
                result = result.AddMinutes(completValue)
            End If

            If result.Second > 0 Then
                result = result.AddSeconds(-result.Second)
            End If

            Dim dualValue = GetDualNumber(60, minutesValue, result.Minute)

            If dualValue > 0 Then
                result = result.AddMinutes(-dualValue)
            End If

            Return DateTimeLogPoint.GetValueFromDateTime(result)
        End Function

        ''' <summary>
        ''' Works in whole hours. It rounds the hour up to the bracket multiple and drops minutes
        ''' and seconds.
        ''' </summary>
        Private Function GetHoursBasicValue(value As Single, dateValue As DateTime) As Single
            Dim hoursValue As Integer = CInt(Math.Round(value / 3600.0F))
            Dim result As DateTime = dateValue
            Dim completValue = GetCompletmentValue(RangeHours, hoursValue, dateValue.Hour)

            If completValue > 0 Then
                result = result.AddHours(completValue)
            End If

            If result.Second > 0 Then
                result = result.AddSeconds(-result.Second)
            End If

            If result.Minute > 0 Then
                result = result.AddMinutes(-result.Minute)
            End If

            Dim dualValue = GetDualNumber(24, hoursValue, result.Hour)

            If dualValue < 0 Then
                result = result.AddHours(dualValue)
            End If

            Return DateTimeLogPoint.GetValueFromDateTime(result)
        End Function

        ''' <summary>
        ''' Rounds the day of the month up to a multiple of the bracket's upper entry in days, then
        ''' sets the time of day to midnight.
        ''' </summary>
        Private Function GetDaysBasicValue(value As Single, dateValue As DateTime) As Single
            Dim result As DateTime = dateValue
            Dim completValue = GetCompletmentValue(RangeDays, value / 86400.0F, dateValue.Day)

            If completValue > 0 Then
                result = result.AddDays(completValue)
            End If

            If result.Hour > 0 Then
                result = result.AddHours(-result.Hour)
            End If

            If result.Second > 0 Then
                result = result.AddSeconds(-result.Second)
            End If

            If result.Minute > 0 Then
                result = result.AddMinutes(-result.Minute)
            End If

            Return DateTimeLogPoint.GetValueFromDateTime(result)
        End Function

        ''' <summary>
        ''' Rounds the month up to a multiple of the bracket's upper entry. For example, a 3-month
        ''' step in May adds one month to reach June.
        ''' </summary>
        Private Function GetMonthsBasicValue(value As Single, dateValue As DateTime) As Single
            Dim result As DateTime = dateValue
            Dim completValue = GetCompletmentValue(RangeMonths, value / 2592000.0F, dateValue.Month)

            If completValue > 0 Then
                result = result.AddMonths(completValue)
            End If

            ' Done after AddMonths, which clamps to the target month's last day (Jan 31 plus one
            ' month is Feb 28 or 29), so the day is reset to 1 only once the month is final.
            If result.Day > 1 Then
                result = result.AddDays(1 - result.Day)
            End If

            If result.Hour > 0 Then
                result = result.AddHours(-result.Hour)
            End If

            If result.Second > 0 Then
                result = result.AddSeconds(-result.Second)
            End If

            If result.Minute > 0 Then
                result = result.AddMinutes(-result.Minute)
            End If

            Return DateTimeLogPoint.GetValueFromDateTime(result)
        End Function

        ''' <summary>
        ''' The result depends only on dateValue: Jan 1 at midnight of the same year.
        ''' </summary>
        Private Function GetYearsBasicValue(value As Single, dateValue As DateTime) As Single
            Dim result As DateTime = dateValue

            If result.Month > 1 Then
                result = result.AddMonths(-(result.Month - 1))
            End If

            If result.Day > 1 Then
                result = result.AddDays(1 - result.Day)
            End If

            If result.Hour > 0 Then
                result = result.AddHours(-result.Hour)
            End If

            If result.Second > 0 Then
                result = result.AddSeconds(-result.Second)
            End If

            If result.Minute > 0 Then
                result = result.AddMinutes(-result.Minute)
            End If

            Return DateTimeLogPoint.GetValueFromDateTime(result)
        End Function

        ''' <summary>
        ''' Returns the amount to add to current to reach the next multiple of the upper entry of
        ''' the first bracket containing value. For example, RangeMinutes with 13 gives 12..15, and
        ''' current 47 gives 15 − 2 = 13. It returns 0 when current is already a multiple or when no
        ''' bracket matches.
        ''' </summary>
        Private Function GetCompletmentValue(range As Integer(), value As Single, current As Integer) As Integer
            For r = 0 To range.Length - 2
                If value >= range(r) AndAlso value <= range(r + 1) Then
                    ' A value equal to a table entry first matches the bracket ending at that
                    ' entry, so an exact step such as 6 aligns to multiples of 6.
                    If current Mod range(r + 1) > 0 Then
                        Return range(r + 1) - (current Mod range(r + 1))
                    Else
                        Return 0
                    End If
                End If
            Next

            Return 0
        End Function
#End Region
#Region "Protected Functions"
        ''' <summary>
        ''' Updates the step value of the axis when a value is changed.
        ''' </summary>
        ''' <param name="reference">Reference of the value is modified.</param>
        Protected Overrides Sub UpdateSetpValue(reference As Single)
            MyBase.UpdateSetpValue(reference)

            ' After the base update, the step is rounded up to a whole number of at least 1. For
            ' example, 0.3 becomes 1 and 2.4 becomes 3, so the date steps are never fractional or
            ' zero.
            Settings.StepValue = CSng(Math.Max(1, Math.Ceiling(Settings.StepValue)))
        End Sub
#End Region
    End Class

#End Region
End Namespace
