' Holds seven daily schedules for an IP schedule. It maps between the model's Sunday-first order
' and the network week, where element 0 is Monday and element 6 is Sunday. Reading moves network
' element 6 to the front as Sunday and shifts elements 0 to 5 to Monday through Saturday. Writing
' reverses that index mapping.
Imports System.Collections.Generic
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Shared.Collections

Namespace Model.Data.IP
Public Class BacnetIPWeekSchedule
    Inherits WeekSchedule

    Public Sub New(owner As BacnetIPSchedule)
        MyBase.New(owner)
        ' Days are added only when the base constructor left the list empty, one for each
        ' DayOfWeek from Sunday (0) to Saturday (6).
        If Me.DaySchedules.Count = 0 Then
            For i As Integer = System.DayOfWeek.Sunday To System.DayOfWeek.Saturday
                Me.DaySchedules.Add(New BacnetIPDailySchedule(owner, CType(i, DayOfWeek)))
            Next
        End If
    End Sub

    Public Sub New(owner As BacnetIPSchedule, value As Network.Data.Bacnet.WeekSchedule)
        Me.New(owner)
        Initialization(owner, value)
    End Sub

    Public Sub Initialization(owner As BacnetIPSchedule, value As Network.Data.Bacnet.WeekSchedule)
        ' Clears the defaults added by the constructor, so the list ends with exactly seven days;
        ' the network week must have at least seven elements.
        Me.DaySchedules.Clear()
        Me.DaySchedules.Add(New BacnetIPDailySchedule(owner, value.DaySchedules(CInt(DayOfWeek.Saturday)), DayOfWeek.Sunday))
        For i As Integer = 0 To DayOfWeek.Friday
            Me.DaySchedules.Add(New BacnetIPDailySchedule(owner, value.DaySchedules(i), CType(i + 1, DayOfWeek)))
        Next
    End Sub

    Public Sub New(owner As BacnetIPSchedule, value As Byte(), offset As Integer)
        Me.New(owner)
        Me.ReadData(value, offset)
    End Sub

    Public Function GetBacnetObjectToWrite(type As ScheduleType) As Network.Data.Bacnet.WeekSchedule
        Dim returnValue As New Network.Data.Bacnet.WeekSchedule
        ' Seven slots, 0 to 6. A day missing from DaySchedules leaves its slot Nothing, and a
        ' repeated day overwrites the earlier one.
        Dim array As Network.Data.Bacnet.DailySchedule() = New Network.Data.Bacnet.DailySchedule(6) {}
        For Each daySchedule As BacnetIPDailySchedule In Me.DaySchedules
            ' Sunday (0) goes to slot 6 and the other days shift down by one, so Wednesday (3)
            ' goes to slot 2.
            Dim index As Integer = If(CInt(daySchedule.Index) = 0, 6, CInt(daySchedule.Index) - 1)
            array(index) = daySchedule.GetBacnetObjectToWrite(type)
        Next
        returnValue.DaySchedules.AddRange(array)
        Return returnValue
    End Function
End Class
End Namespace
