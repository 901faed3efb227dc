' Month, week-of-month and weekday pattern, built from menu choices or raw bytes; the byte form
' starts all three at Any before ReadData overwrites them from value at offset.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.Bacnet

    <Serializable()>
    Public Class BacnetWeekAndDayInfo
        Inherits WeekAndDayInfo

        Public Sub New(ByVal month As StaticMonthMenu, ByVal week As StaticWeekMenu, ByVal weekday As StaticWeekDayMenu)
            MyBase.New(month, week, weekday)
        End Sub

        Public Sub New(ByVal value() As Byte, ByVal offset As Integer)
            MyClass.New(StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any)
            ReadData(value, offset)
        End Sub

    End Class

End Namespace
