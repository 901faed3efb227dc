' Date value for LON schedules, built from menu selections, a Date, a Bacnet DateInfo or a byte
' buffer.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.Lon

    <Serializable>
    Public Class LonDateInfo
        Inherits DateInfo

        Public Sub New(ByVal year As StaticYearMenu, ByVal month As StaticMonthMenu, ByVal day As StaticDayMenu, ByVal weekday As StaticWeekDayMenu)
            MyBase.New(year, month, day, weekday)
        End Sub

        Public Sub New(ByVal value As Date)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal value As Network.Data.Bacnet.DateInfo)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
            ' The object is first filled from the current date, then ReadData loads it from value
            ' at offset.
            MyBase.New(Date.Now)
            ReadData(value, offset)
        End Sub
    End Class
End Namespace
