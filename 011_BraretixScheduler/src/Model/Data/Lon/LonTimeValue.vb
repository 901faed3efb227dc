' Time/value pair in a LON schedule. Constructors build it from a Bacnet pair, a Date or bytes,
' and set StartWeekDay. The XML overrides read and write the numeric value in LON form, and binary
' decoding uses the same 255-to-minus-one rule as LonSchedule.
Imports Braretix.Network.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool
Imports Braretix.Shared.Tools
Imports System.Xml

Namespace Model.Data.Lon

    Public Class LonTimeValue
        Inherits TimeValue

        Public Sub New(ByVal owner As LonSchedule)
            MyBase.New(owner)
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Network.Data.Bacnet.TimeValue)
            Me.New(owner)
            ' Copies the four time parts into a new LonTimeInfo instead of reusing the Bacnet time
            ' object.
            Time = New LonTimeInfo(value.Time.Hour, value.Time.Minute, value.Time.Second, value.Time.Hundredths)
            Me.Value = value.Value
            ' 255 is not one of the seven DayOfWeek values (0 to 6).
            StartWeekDay = CType(255, System.DayOfWeek)
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal time As Date, ByVal value As Object)
            Me.New(owner)
            Me.Value = value
            ' Integer division turns milliseconds into hundredths: 12:30:05.987 gives hundredths
            ' 98.
            Me.Time = New LonTimeInfo(time.Hour, time.Minute, time.Second, time.Millisecond \ 10)
            Me.StartWeekDay = time.DayOfWeek
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Byte(), ByVal offset As Integer)
            Me.New(owner)
            ReadData(value, offset)
            ' Set after ReadData, so the buffer never decides StartWeekDay.
            StartWeekDay = CType(255, System.DayOfWeek)
        End Sub

        Protected Overrides Sub WriteNumericValue(ByVal writer As XmlWriter)
            Text.WriteNumericValueFromLon(writer, Me.Value)
        End Sub

        Protected Overrides Function ReadNumericValue(ByVal root As XmlElement) As String
            ' Prefers the LonNumeric attribute, falls back to Numeric, and returns an empty string
            ' when neither is present.
            Return Text.ReadXmlAttribute(root, "LonNumeric", Text.ReadXmlAttribute(root, "Numeric", String.Empty))
        End Function


        Protected Overrides Function GetValueFromBinary(ByVal value As Byte(), ByVal offset As Integer, ByVal index As ScheduleType) As Object
            Dim result As Integer = CInt(Convert.ToObject(value, offset, Endianness.BigEndian, index))
            ' An Enumerated 255 becomes -1; any other value or type passes through as decoded.
            If index = ScheduleType.Enumerated AndAlso result = 255 Then
                Return -1
            Else
                Return result
            End If
        End Function

    End Class
End Namespace
