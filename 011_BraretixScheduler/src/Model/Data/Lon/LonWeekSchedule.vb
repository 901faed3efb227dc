' Weekly schedule for a LON schedule, holding one LonDailySchedule per weekday, numbered from
' Sunday (0) to Saturday (6).
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Namespace Model.Data.Lon

    Public Class LonWeekSchedule
        Inherits WeekSchedule

        Public Sub New(ByVal owner As LonSchedule)
            MyBase.New(owner)
            ' Seven days are added only when the base constructor left the list empty.
            If DaySchedules.Count = 0 Then
                For i As Integer = 0 To 6
                    DaySchedules.Add(New LonDailySchedule(owner, CType(i, System.DayOfWeek)))
                Next
            End If
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Network.Data.Bacnet.WeekSchedule, ByVal offset As Integer)
            Me.New(owner)
            Initialization(owner, value)
        End Sub

        ''' <summary>
        ''' Clears the existing days, then numbers the source days by position: the first becomes
        ''' Sunday, the second Monday, and so on.
        ''' </summary>
        Public Sub Initialization(ByVal owner As LonSchedule, ByVal value As Network.Data.Bacnet.WeekSchedule)
            Dim i = 0
            DaySchedules.Clear()
            For Each day As LonDailySchedule In value.DaySchedules
                DaySchedules.Add(New LonDailySchedule(owner, day, CType(i, System.DayOfWeek)))
                i += 1
            Next
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Byte(), ByVal offset As Integer)
            ' Calls the base constructor directly, skipping the seven-day fill, so the day list
            ' comes from ReadData.
            MyBase.New(owner)
            ReadData(value, offset)
        End Sub
    End Class

End Namespace
