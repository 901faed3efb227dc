' Holds one time-and-value entry of an IP schedule and converts it to the network time-value for
' writing. Each constructor takes the owning schedule. The Date constructor uses the date's
' weekday; the others set StartWeekDay to 255, which lies outside the named DayOfWeek values. In
' XML the numeric value is written through the BACnet helper and read from the BacnetNumeric
' attribute, falling back to Numeric.
Imports System.Xml
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums

Namespace Model.Data.IP
Public Class BacnetIPTimeValue
    Inherits TimeValue

    Public Sub New(owner As BacnetIPSchedule)
        MyBase.New(owner)
        Me.StartWeekDay = CType(255, DayOfWeek)
    End Sub

    Public Sub New(owner As BacnetIPSchedule, value As Network.Data.Bacnet.TimeValue)
        Me.New(owner)
        ' Copies the four components into a new BacnetIPTimeInfo instead of keeping the network
        ' time object.
        Me.Time = New BacnetIPTimeInfo(value.Time.Hour, value.Time.Minute, value.Time.Second, value.Time.Hundredths)
        Me.Value = value.Value
        StartWeekDay = CType(255, DayOfWeek)
    End Sub

    Public Sub New(owner As BacnetIPSchedule, time As Date, value As Object)
        Me.New(owner)
        Me.Value = value
        ' Integer division turns milliseconds into hundredths, so 987 ms becomes 98.
        Me.Time = New BacnetIPTimeInfo(time.Hour, time.Minute, time.Second, time.Millisecond \ 10)
        StartWeekDay = time.DayOfWeek
    End Sub

    Public Sub New(owner As BacnetIPSchedule, value As Byte(), offset As Integer)
        Me.New(owner)
        Me.ReadData(value, offset)
        ' Set after ReadData, so any weekday read from the buffer is replaced by 255.
        StartWeekDay = CType(255, DayOfWeek)
    End Sub

    Protected Overrides Sub WriteNumericValue(writer As Xml.XmlWriter)
        Tool.Text.WriteNumericValueFromBacnet(writer, Me.Value)
    End Sub

    Protected Overrides Function ReadNumericValue(root As Xml.XmlElement) As String
        ' The Numeric lookup, itself defaulting to an empty string, is passed as the default for
        ' the BacnetNumeric lookup.
        Return Tool.Text.ReadXmlAttribute(root, "BacnetNumeric", Tool.Text.ReadXmlAttribute(root, "Numeric", String.Empty))
    End Function

    '*******************************************************************************************************
    ' Method Name: GetBacnetObjectToWrite
    '*******************************************************************************************************
    Public Function GetBacnetObjectToWrite(type As ScheduleType) As Network.Data.Bacnet.TimeValue
        Dim returnValue As New Network.Data.Bacnet.TimeValue

        ' The time is converted through BacnetIPTimeInfo, so Time must hold that type or the cast
        ' fails.
        returnValue.Time = CType(Me.Time, BacnetIPTimeInfo).GetBacnetObjectToWrite(type)

        If Me.EndOfPeriod Then
            ' End-of-period entries are written with a Nothing value whatever value is stored.
            returnValue.Value = Nothing
        Else
            ' For Boolean schedules any nonzero value becomes True: 1 and the Boolean True (-1 as
            ' an integer) give True, while 0 gives False.
            returnValue.Value = If(type = ScheduleType.Boolean, CInt(Me.Value) <> 0, Me.Value)
        End If

        Return returnValue
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("{0} : Value = {1}", Me.Time, If(Me.Value Is Nothing, "Nothing", Me.Value.ToString()))
    End Function
End Class
End Namespace
