' Week of daily schedules for a BacnetSchedule, created with seven empty days, copied from a
' network week, or read from raw bytes.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections

Namespace Model.Data.Bacnet
    Public Class BacnetWeekSchedule
        Inherits WeekSchedule

        Public Sub New(ByVal owner As BacnetSchedule)
            MyBase.New(owner)
            ' Adds Sunday through Saturday (DayOfWeek 0 to 6) only when the base left the list
            ' empty.
            If DaySchedules.Count = 0 Then
                For v As Integer = 0 To 6
                    DaySchedules.Add(New BacnetDailySchedule(owner, CType(v, DayOfWeek)))
                Next
            End If
        End Sub

        Public Sub New(ByVal owner As BacnetSchedule, ByVal value As Network.Data.Bacnet.WeekSchedule)
            MyBase.New(owner)
            Me.Initialization(owner, value)
        End Sub

        ''' <summary>
        ''' Appends one day per network day schedule, numbering from 0 as Sunday, without clearing
        ''' the list first, so calling it on a filled week adds more days.
        ''' </summary>
        Public Overloads Sub Initialization(ByVal owner As BacnetSchedule, ByVal value As Network.Data.Bacnet.WeekSchedule)
            Dim iIndex As Integer = 0
            For Each dailySchedule As DailySchedule In value.DaySchedules
                DaySchedules.Add(New BacnetDailySchedule(owner, dailySchedule, CType(iIndex, DayOfWeek)))
                iIndex += 1
            Next
        End Sub

        Public Sub New(ByVal owner As BacnetSchedule, ByVal value() As Byte, ByVal offset As Integer)
            ' The seven default days are created first, then ReadData fills them from value at
            ' offset.
            Me.New(owner)
            ReadData(value, offset)
        End Sub

    End Class

End Namespace
