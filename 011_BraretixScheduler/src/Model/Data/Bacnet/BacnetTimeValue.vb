' Time and value pair owned by a BacnetSchedule, built from a network pair, a Date and value, or
' raw bytes, with numeric values read from and written to XML in BACnet form.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Tool
Imports System.Xml

Namespace Model.Data.Bacnet
    Public Class BacnetTimeValue
        Inherits TimeValue

        Public Sub New(ByVal owner As BacnetSchedule)
            MyBase.New(owner)
            ' StartWeekDay is 255 in every form except the Date constructor.
            StartWeekDay = 255
        End Sub

        Public Sub New(ByVal owner As BacnetSchedule, ByVal value As Network.Data.Bacnet.TimeValue)
            Me.New(owner)
            Time = New BacnetTimeInfo(value.Time.Hour, value.Time.Minute, value.Time.Second, value.Time.Hundredths)
            Me.Value = value.Value
            StartWeekDay = 255
        End Sub

        Public Sub New(ByVal owner As BacnetSchedule, ByVal time As Date, ByVal value As Object)
            Me.New(owner)
            Me.Value = value
            ' Milliseconds become hundredths by integer division: 12:30:45.678 gives 67.
            Me.Time = New BacnetTimeInfo(time.Hour, time.Minute, time.Second, (time.Millisecond \ 10))
            ' DayOfWeek numbers Sunday as 0 through Saturday as 6.
            StartWeekDay = time.DayOfWeek
        End Sub

        Public Sub New(ByVal owner As BacnetSchedule, ByVal value() As Byte, ByVal offset As Integer)
            Me.New(owner)
            ReadData(value, offset)
            ' Reset after ReadData, so any weekday read from the bytes is replaced by 255.
            StartWeekDay = 255
        End Sub

        Protected Overrides Sub WriteNumericValue(ByVal writer As XmlWriter)
            Text.WriteNumericValueFromBacnet(writer, Value)
        End Sub

        ''' <summary>
        ''' Prefers the BacnetNumeric attribute, falls back to Numeric, and returns an empty string
        ''' if neither is present.
        ''' </summary>
        Protected Overrides Function ReadNumericValue(ByVal root As XmlElement) As String
            Return Text.ReadXmlAttribute(root, "BacnetNumeric", Text.ReadXmlAttribute(root, "Numeric", String.Empty))
        End Function

    End Class
End Namespace
