Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI
Imports Braretix.Shared.Collections

Namespace Model.Data.IP
''' <summary>
''' Special event of a BACnet/IP schedule. It converts between BACnet start/end time values and the
''' internal end-of-period model.
''' </summary>
Public Class BacnetIPSpecialEvent
    Inherits SpecialEvent

    ''' <summary>
    ''' Name is stored on the period, so Period must be a BacnetIPSpecialEventPeriod or the cast
    ''' throws.
    ''' </summary>
    Public Property Name As String
        Get
            Return CType(Period, BacnetIPSpecialEventPeriod).Name
        End Get
        Set(value As String)
            CType(Period, BacnetIPSpecialEventPeriod).Name = value
        End Set
    End Property

    Public Sub New(owner As BacnetIPSchedule)
        MyBase.New(owner)
        EventPriority = 16 ' boolean flag at 12 priority for boolean (16 in BACnet = 12 in DECs internal numbering)
    End Sub

    Public Sub New(owner As BacnetIPSchedule, value As Braretix.Network.Data.Bacnet.SpecialEvent)
        Me.New(owner)
        Me.Period = New BacnetIPSpecialEventPeriod(value.Period)
        EventPriority = value.EventPriority

        ReadBacnetObject(owner, value)
    End Sub

    ''' <summary>
    ''' Entries are paired by position: odd positions start a period and even positions end one. An
    ''' even entry that carries a value is split into an end-of-period entry at that time and a new
    ''' start entry. The counter then advances so the pairing stays aligned. Example: A at 08:00, B
    ''' at 12:00, Nothing at 18:00 gives start A 08:00, end 12:00, start B 12:00, end 18:00.
    ''' </summary>
    Private Sub ReadBacnetObject(owner As BacnetIPSchedule, value As Network.Data.Bacnet.SpecialEvent)
        Dim i As Integer = 0

        For Each bacnetTimeValue As Network.Data.Bacnet.TimeValue In value.ListOfTimeValues

            i += 1
            Dim ipTimeValue As New BacnetIPTimeValue(owner, bacnetTimeValue)
            If i Mod 2 = 0 Then
                If bacnetTimeValue.Value Is Nothing Then
                    ipTimeValue.EndOfPeriod = True
                Else
                    ipTimeValue.EndOfPeriod = True
                    ipTimeValue.Value = ""

                    ListOfTimeValues.Add(ipTimeValue)

                    ipTimeValue = New BacnetIPTimeValue(owner, bacnetTimeValue)
                    ipTimeValue.EndOfPeriod = False
                    i += 1
                End If
            Else
                ipTimeValue.EndOfPeriod = False
            End If

            ListOfTimeValues.Add(ipTimeValue)
        Next
    End Sub

    Public Sub New(owner As BacnetIPSchedule, value As Byte(), offset As Integer)
        Me.New(owner)
        Me.ReadData(value, offset)
    End Sub

    Public Function GetBacnetObjectToWrite(type As ScheduleType) As Network.Data.Bacnet.SpecialEvent

        Dim returnValue As Network.Data.Bacnet.SpecialEvent = New BacnetIPSpecialEvent(Nothing, Me) 'Shallow clone
        'Specific processing for period
        returnValue.Period = CType(Me.Period, BacnetIPSpecialEventPeriod).GetBacnetObjectToWrite(type)

        'Reorder time value 
        returnValue.ListOfTimeValues.Clear()

        ' The "HH:mm:ss" keys are zero-padded 24-hour text, so they sort in time order. Hundredths
        ' are dropped, so times that differ only in hundredths share a key.
        Dim valuesByTime As New SortedDictionary(Of String, TimeValue)

        For Each ipTimeValue As BacnetIPTimeValue In Me.ListOfTimeValues
            Dim valueTime As Date = ipTimeValue.Time.ToSystemDate()
            Dim key As String = valueTime.ToString("HH:mm:ss")

            ' The value #00:00 would crush the resolution value
            If ipTimeValue.EndOfPeriod AndAlso key = "00:00:00" Then Continue For

            If valuesByTime.ContainsKey(key) Then

                ' The latest END-OF-PERIOD value is not taken into account,
                ' unless it happens to be the FIRST (minimal) value.
                If ipTimeValue.EndOfPeriod Then Continue For

                ' In all other instances, the new value has to be kept, even
                ' if the hour was found to be already in the dictionary.
                valuesByTime.Remove(key)
            End If

            valuesByTime.Add(key, ipTimeValue)
        Next
        For Each item As Network.Data.Bacnet.TimeValue In valuesByTime.Values
            ' Every stored item must be a BacnetIPTimeValue, or the cast throws.
            returnValue.ListOfTimeValues.Add(CType(item, BacnetIPTimeValue).GetBacnetObjectToWrite(type))
        Next
        Return returnValue
    End Function
End Class
End Namespace
