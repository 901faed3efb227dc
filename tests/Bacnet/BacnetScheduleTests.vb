' Builds a schedule object in memory and clears its default and weekly schedules, so only the
' exception schedule is left for GetScheduleType to take the value type from.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>A BACnet schedule object's value type (Schedule.GetScheduleType), which the Scheduler reads a device's schedule with.</summary>
Public Class BacnetScheduleTests

    <Fact>
    Public Sub WithoutDefaultOrWeeklyScheduleTheTypeComesFromTheExceptionSchedule()
        Dim schedule As New Schedule(Nothing, New ObjectIdentifier(ObjectType.Schedule, 1))
        Dim holiday As New SpecialEvent()
        ' The special event's one time value holds a Single, 18.0, which the test expects to give
        ' AsnPrimitiveType.Real.
        holiday.ListOfTimeValues.Add(New TimeValue() With {.Time = New TimeInfo(8, 0, 0, 0), .Value = 18.0F})
        Dim exceptions As New ExceptionSchedule()
        exceptions.SpecialEvents.Add(holiday)
        schedule.ScheduleDefaultProperty.FastSetValue(Nothing)
        schedule.WeeklyScheduleProperty.FastSetValue(Nothing)
        schedule.ExceptionScheduleProperty.FastSetValue(exceptions)

        Assert.Equal(AsnPrimitiveType.Real, schedule.GetScheduleType())
    End Sub

End Class
