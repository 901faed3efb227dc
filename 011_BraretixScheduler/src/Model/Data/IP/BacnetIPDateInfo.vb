Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Data.BACnet.ScheduleObject.ScheduleObject
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.IP

    <Serializable()>
    Public Class BacnetIPDateInfo
        Inherits DateInfo

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateInfo
        ''' </summary>
        Public Sub New(year As StaticYearMenu,
                       month As StaticMonthMenu,
                       day As StaticDayMenu,
                       weekday As StaticWeekDayMenu)
            MyBase.New(year, month, day, weekday)
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateInfo
        ''' </summary>
        ''' <param name="value"></param>
        Public Sub New(value As System.DateTime)
            MyBase.new(value)
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateInfo
        ''' </summary>
        Public Sub New(value As Network.Data.Bacnet.DateInfo)
            ' Years above 255 are taken as full years and stored relative to 1900, e.g. 2024
            ' becomes 124. Values 0 to 255 are kept as already relative. Weekday 7 maps to Sunday
            ' (0 in System.DayOfWeek). 1 to 6 already line up with Monday to Saturday.
            MyBase.New(CType(If(value.Year > 255, value.Year - 1900, value.Year), StaticYearMenu),
                       CType(value.Month, StaticMonthMenu),
                       CType(value.Day, StaticDayMenu),
                       CType(If(value.DayOfWeek = 7, System.DayOfWeek.Sunday, value.DayOfWeek), StaticWeekDayMenu))
        End Sub

        ''' <summary>
        ''' Create an instance of Braretix.Scheduler.Model.Data.IP.BacnetIPDateInfo
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="offset"></param>
        Public Sub New(value() As Byte, offset As Integer)
            ' The current date is only a starting value before ReadData reads the bytes at offset.
            MyBase.New(System.DateTime.Now)
            ReadData(value, offset)
        End Sub

    End Class

End Namespace
