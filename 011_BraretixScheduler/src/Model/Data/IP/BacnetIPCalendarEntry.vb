' Builds IP-side calendar entries, each holding one of a specific date, a date range or a
' month/week/weekday pattern, with DataType recording which of these is filled. An entry can be
' made from those parts directly, from a network-layer calendar entry, or from raw bytes read at a
' given offset.
Namespace Model.Data.IP
Public Class BacnetIPCalendarEntry
    Inherits CalendarEntry

#Region "Constructors"
    ''' <summary>
    ''' Leaves every field to the base defaults; no DataType is set here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal value As BacnetIPDateRange)
        MyBase.New(value)
    End Sub

    Public Sub New(ByVal value As BacnetIPDateInfo)
        MyBase.New(value)
    End Sub

    Public Sub New(ByVal month As UI.Enums.StaticMonthMenu, ByVal week As UI.Enums.StaticWeekMenu, ByVal weekday As UI.Enums.StaticWeekDayMenu)
        MyBase.New()
        MyBase.WeekNDay = New BacnetIPWeekAndDayInfo(month, week, weekday)
        ' Every constructor here pairs the field it fills with the matching DataType, so keep the
        ' two in step when adding a case.
        MyBase.DataType = Enums.RecurringType.WeekAndDay
    End Sub
    ''' <summary>
    ''' Date takes precedence over DateRange. If both are null, WeekAndDay must be non-null.
    ''' </summary>
    Public Sub New(ByVal value As Network.Data.Bacnet.CalendarEntry)
        MyBase.New()
        If Not value.Date Is Nothing Then
            MyBase.Date = New BacnetIPDateInfo(value.Date)
            MyBase.DataType = Enums.RecurringType.Date
        ElseIf Not value.DateRange Is Nothing Then
            MyBase.DateRange = New BacnetIPDateRange(value.DateRange.StartDate, value.DateRange.EndDate)
            MyBase.DataType = Enums.RecurringType.DateRange
        Else
            ' The week-and-day pattern is rebuilt from its binary form, read from the start of
            ' that array.
            MyBase.WeekNDay = New BacnetIPWeekAndDayInfo(value.WeekAndDay.BinaryData, 0)
            MyBase.DataType = Enums.RecurringType.WeekAndDay
        End If
    End Sub

    Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
        ' Starts as an Any/Any/Any week-and-day before the data is read.
        Me.New(UI.Enums.StaticMonthMenu.Any, UI.Enums.StaticWeekMenu.Any, UI.Enums.StaticWeekDayMenu.Any)
        ' The bytes are read only after the Any/Any/Any defaults are in place.
        ReadData(value, offset)
    End Sub


#End Region


End Class
End Namespace
