' Converts one weekday of a BACnet/IP schedule between the network library's daily schedule and
' this model's list of time-value elements. Reading pairs the BACnet entries as period starts and
' ends, and adds an end marker where a valued entry falls on an end slot. Writing keeps one
' element per time of day, in time order, and lets each element build its own BACnet entry.
#Region "-- Imports --"


Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections

Imports Braretix.Scheduler.Model.Data.IP.BacnetIPTimeValue
    Imports Braretix.Scheduler.Model.Enums

#End Region

Namespace Model.Data.IP

    ''' <summary>
    ''' Represent a daily schedule for a BACnet IP device
    ''' </summary>
    Public Class BacnetIPDailySchedule
        Inherits DailySchedule
        Private m_Offset As Integer

        ''' <summary>
        ''' Create an instance of BacnetIPDailySchedule
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="index"></param>
        Public Sub New(owner As BacnetIPSchedule, index As DayOfWeek)
            MyBase.New(owner, index)

        End Sub

        ''' <summary>
        ''' Create an instance of BacnetIPDailySchedule
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="value"></param>
        Public Sub New(owner As BacnetIPSchedule, value As Network.Data.Bacnet.DailySchedule, index As DayOfWeek)
            Me.New(owner, index)
            ReadBacnetObject(owner, value)

        End Sub

        ''' <summary>
        ''' Create an instance of BacnetIPDailySchedule
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="value"></param>
        ''' <param name="offset"></param>
        Public Sub New(owner As BacnetIPSchedule, value As Byte(), offset As Integer, index As DayOfWeek)
            Me.New(owner, index)
            ReadData(value, offset)
        End Sub

        Private Sub ReadBacnetObject(owner As BacnetIPSchedule, value As Network.Data.Bacnet.DailySchedule)

            Dim index = 0

            ' Odd positions open a period and even positions close it, and a null value marks a
            ' plain end. A valued entry on an even slot ends the open period and starts a new one
            ' at the same time. Index is then bumped so the next entry is again read as an end.
            ' Example: 08:00=21, 12:00=22, 18:00=null gives start 08:00, end 12:00, start 12:00,
            ' end 18:00.
            For Each item In value.DaySchedule

                index += 1

                Dim element As New BacnetIPTimeValue(owner, item)

                If index Mod 2 = 0 Then

                    If item.Value Is Nothing Then
                        element.EndOfPeriod = True
                    Else

                        element.EndOfPeriod = True
                        element.Value = ""
                        DaySchedule.Add(element)

                        element = New BacnetIPTimeValue(owner, item)
                        element.EndOfPeriod = False
                        index += 1

                    End If

                Else

                    element.EndOfPeriod = False

                End If

                DaySchedule.Add(element)
            Next
        End Sub

        Public Function GetBacnetObjectToWrite(type As ScheduleType) As Network.Data.Bacnet.DailySchedule

            Dim result As New Network.Data.Bacnet.DailySchedule

            ' Keyed by 24-hour, zero-padded time text, so the sorted key order is also
            ' chronological order.
            Dim valuesByTime As New SortedDictionary(Of String, TimeValue)

            For Each item In Me.DaySchedule
                Dim bDaySchedule = CType(item, BacnetIPTimeValue)

                Dim valueTime = bDaySchedule.Time.ToSystemDate()
                Dim key = valueTime.ToString("HH:mm:ss")

                ' End markers at midnight are not written at all.
                If bDaySchedule.EndOfPeriod AndAlso key = "00:00:00" Then
                    Continue For
                End If

                ' Within the same second an end marker never displaces an existing element, while
                ' a period start replaces whatever is there. So start 12:00 wins over end 12:00
                ' whichever comes first.
                If valuesByTime.ContainsKey(key) Then
                    If bDaySchedule.EndOfPeriod Then
                        Continue For
                    Else
                        valuesByTime.Remove(key)
                    End If
                End If

                valuesByTime.Add(key, bDaySchedule)
            Next

            For Each bDaySchedule As BacnetIPTimeValue In valuesByTime.Values
                result.DaySchedule.Add(bDaySchedule.GetBacnetObjectToWrite(type))
            Next

            Return result

        End Function

    End Class

End Namespace
