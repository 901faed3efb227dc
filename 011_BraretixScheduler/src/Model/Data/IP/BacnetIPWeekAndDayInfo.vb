' Holds a month, week and weekday selection, built from menu values, from an existing WeekAndDay,
' or from a byte buffer; every constructor ends in the base constructor.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.IP
<Serializable()> _
Public Class BacnetIPWeekAndDayInfo
    Inherits WeekAndDayInfo


    Public Sub New(month As StaticMonthMenu, week As StaticWeekMenu, weekday As StaticWeekDayMenu)
        MyBase.New(month, week, weekday)
    End Sub

    Public Sub New(value As WeekAndDay)
        ' Passing Nothing as value throws a NullReferenceException here.
        MyBase.New(value.Month, value.Week, value.DayOfWeek)
    End Sub

    Public Sub New(value As Byte(), offset As Integer)
        ' All three fields start as Any before ReadData fills them.
        Me.New(StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any)
        ' The chained constructor must run first, so ReadData works on an initialized base.
        Me.ReadData(value, offset)
    End Sub
End Class
End Namespace
