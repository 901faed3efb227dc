' Converts DateTime values to Single X coordinates, measured in seconds from the shared
' StartDateValue, so that date samples can reuse the numeric LogPoint drawing and search code.
' GetDateTimeFromValue turns an X back into a date for labels and copies. The shared helpers build
' axis label formats: GetMaxTimeMode finds the largest calendar unit that differs across a range,
' GetDualTimeFormat picks a coarser second-line pattern, and the regional variants remove
' components from the culture's short date and time patterns. ShortDateFormat and ShortTimeFormat
' get no value here, and the regional functions read them, so they must be assigned first.
Namespace Graphics.TrendLog
  Public Class DateTimeLogPoint
    Inherits LogPoint

    #Region " Fields "
    ''' <summary>
    ''' X stores seconds elapsed since this date, as a Single. Changing it moves every existing
    ''' point. For example, 90 minutes after it gives X = 5400. It starts at the time the class is
    ''' first used, so times near the present keep a fine X.
    ''' </summary>
    Public Shared StartDateValue As DateTime = Date.Now
    ''' <summary>
    ''' Both separators are read once, when the type is first used, so later culture changes do not
    ''' reach them.
    ''' </summary>
    Public Shared DateSeparator As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    Public Shared TimeSeparator As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
    Public Shared ShortDateFormat As String
    Public Shared ShortTimeFormat As String
    #End Region

    #Region " Constructor "
    Public Sub New(ByVal x As DateTime, ByVal y As Single)
      MyBase.New(GetValueFromDateTime(x), y)
    End Sub
#End Region

    #Region " Public Functions "
    Public Overrides Function GetDisplayName(ByVal format As String) As String
      Return GetDateTimeFromValue(X).ToString(format)
    End Function

    Public Function DateTime() As DateTime
      Return GetDateTimeFromValue(X)
    End Function

    Public Overrides Function CopyTo(x As Single, y As Single) As LogPoint
      ' The x argument is already an offset in seconds, so it goes through GetDateTimeFromValue
      ' and back; the copy's X equals x up to Single rounding.
      Return New DateTimeLogPoint(GetDateTimeFromValue(x), y)
    End Function

    #End Region

    #Region " Static Public Functions "
    Public Shared Function StartingDateTimeValue() As DateTime
      Return StartDateValue
    End Function

    Public Shared Function GetValueFromDateTime(ByVal value As DateTime) As Single
      ' Fractional seconds come from TotalMilliseconds / 1000; for example, start + 1.5 s gives
      ' 1500 / 1000 = 1.5, and dates before the start give negative X. The Double result narrows
      ' to Single, so resolution shrinks with distance: about 10 days out (864000 s), neighbouring
      ' Single values are 0.0625 s apart.
      Return (value - StartingDateTimeValue).TotalMilliseconds / 1000
    End Function

    Public Shared Function GetDateTimeFromValue(ByVal value As Single) As DateTime
      Return StartingDateTimeValue.AddSeconds(value)
    End Function

    Public Shared Function GetTimeFormat(startIndex As Long, endIndex As Long) As String
      ' Both indices are ignored and the pattern is fixed.
      Return "HH:mm:ss"
    End Function

    Public Shared Function GetTimeFormatDescription(format As String) As String
      ' Replace here is case-sensitive, so "MM" (month) and "mm" (minute) stay distinct; for
      ' example, "HH:mm:ss" becomes "Hour:Minute:Second". Single letters and "yy" are left as they
      ' are.
      Dim description As String = format.Replace("yyyy", "Year")
      description = description.Replace("MM", "Month")
      description = description.Replace("dd", "Day")
      description = description.Replace("HH", "Hour")
      description = description.Replace("mm", "Minute")
      description = description.Replace("ss", "Second")
      Return description
    End Function

    Public Shared Function GetMaxTimeMode(baseDate As Date, startSecond As Long, endSecond As Long) As TimeMode
      ' Min and Max make the argument order irrelevant. Calendar fields are compared, not
      ' durations: base 23:59:59 with seconds 0 and 1 crosses midnight and returns Day even though
      ' only one second passes, and 0 to 59 within one minute returns Second.
      Dim startDate As Date = baseDate.AddSeconds(Math.Min(startSecond, endSecond))
      Dim endDate As Date = baseDate.AddSeconds(Math.Max(startSecond, endSecond))
      If startDate.Year <> endDate.Year Then Return TimeMode.Year
      If startDate.Month <> endDate.Month Then Return TimeMode.Month
      If startDate.Day <> endDate.Day Then Return TimeMode.Day
      If startDate.Hour <> endDate.Hour Then Return TimeMode.Hour
      If startDate.Minute <> endDate.Minute Then Return TimeMode.Minute
      Return TimeMode.Second
    End Function

    Public Shared Function GetDualTimeFormat(format As String) As String
      ' The first two characters name the finest unit shown, and the result adds the coarser
      ' context for a second label line; "ss..." gives date plus hour and minute. A format shorter
      ' than two characters makes Substring throw, and any other prefix such as "yy" returns an
      ' empty string.
      Dim start As String = format.Substring(0, 2)
      Select Case start
        Case "ss"
          Return "yyyy-MM-dd HH:mm"
        Case "mm"
          Return "yyyy-MM-dd HH"
        Case "HH"
          Return "yyyy-MM-dd"
        Case "dd"
          Return "yyyy MMM"
        Case "MM"
          Return "yyyy"
        Case Else
          Return String.Empty
      End Select
    End Function

    Public Shared Function GetRegionalDateTimeFormat(format As String) As String
      ' Each letter missing from the format is collected and later removed from the regional
      ' pattern; "HH:mm" lacks s, M, y and d, so only hour and minute survive.
      Dim elements() As Char = {"s"c, "m"c, "M"c, "H"c, "y"c, "d"c}
      Dim current As String = String.Empty
      For Each c As Char In elements
        If Not format.Contains(c) Then current &= c
      Next
      ' When the format uses every letter, the call passes no characters and returns the full
      ' short date and time pattern.
      If String.IsNullOrEmpty(current) Then Return GetRegionalDualFormat
      Return GetRegionalDualFormat(current.ToCharArray)
    End Function

    Public Shared Function GetRegionalDualDateTimeFormat(format As String) As String
      ' The "HH" and "dd" prefixes strip the same letters, so both leave the regional date alone.
      Dim start As String = format.Substring(0, 2)
      Select Case start
        Case "ss"
          Return GetRegionalDualFormat("s"c)
        Case "mm"
          Return GetRegionalDualFormat("s"c, "m"c)
        Case "HH"
          Return GetRegionalDualFormat("s"c, "m"c, "H"c)
        Case "dd"
          Return GetRegionalDualFormat("s"c, "m"c, "H"c)
        Case "MM"
          Return GetRegionalDualFormat("s"c, "m"c, "H"c, "M"c, "d"c)
        Case Else
          Return String.Empty
      End Select
    End Function

    Public Shared Function GetRegionalDualFormat(ParamArray value() As Char) As String
      ' Starts from "shortDate shortTime". For each letter, every occurrence is removed, doubled
      ' separators and spaces are collapsed, and separators or spaces at the ends are trimmed.
      ' With "dd/MM/yyyy HH:mm:ss" and letter s, this gives "dd/MM/yyyy HH:mm:" and then
      ' "dd/MM/yyyy HH:mm"; removing M from the middle gives "dd//yyyy", which collapses to
      ' "dd/yyyy".
      Dim format As String = String.Format("{0} {1}", ShortDateFormat, ShortTimeFormat)
      For Each chr As Char In value
        format = format.Replace(chr, String.Empty).Replace(DateSeparator & DateSeparator, DateSeparator).Replace(TimeSeparator & TimeSeparator, TimeSeparator).Replace("  ", " ").Trim(DateSeparator, TimeSeparator, " ")
      Next
      Return format
    End Function

    #End Region

  End Class
End Namespace
