' Month, week and weekday selection for LON schedules, from menu values or bytes.
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.Lon

    <Serializable>
    Public Class LonWeekAndDayInfo
        Inherits WeekAndDayInfo

        Public Sub New(ByVal month As StaticMonthMenu, ByVal week As StaticWeekMenu, ByVal weekday As StaticWeekDayMenu)
            MyBase.New(month, week, weekday)
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
            ' Every field starts as Any before ReadData fills it from value at offset.
            Me.New(StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any)
            ReadData(value, offset)
        End Sub
    End Class

End Namespace
