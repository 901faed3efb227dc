' Represents a special-day event as a period, a list of time values and a priority, and moves it
' between a 65-byte device buffer and XML. The buffer holds the period at byte 0, up to six 9-byte
' time values from byte 10, and the priority byte at 64. In memory, ReadData expands the stored
' switch points into alternating start and end-of-period entries, and WriteData collapses them
' back into one entry per distinct time. CheckError validates the count, the intervals, each time
' value and then the period.
Imports System.Xml
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI
Imports Braretix.Network.Data.Bacnet
Imports System.Collections.Generic
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace Model.Data
	''' <summary>
	''' Each SpecialEvent binary encoding consists of an octet-aligned byte sequence that is logically comprised of
	'''     1. a Period field denoting the SpecialEventPeriod of the SpecialEvent,
	'''     2. a TimeValues field denoting the set of (time, value) tuples that compose the SpecialEvent and
	'''     3. a Priority field denoting the priority of the SpecialEvent (valid only for DatePattern or DateRange SpecialEventPriorities
	''' </summary>
	<Enums.Type(GetType(Bacnet.BacnetSpecialEvent), GetType(Lon.LonSpecialEvent), New Type() {GetType(IP.BacnetIPSpecialEvent)})> _
	Public MustInherit Class SpecialEvent
        Inherits Braretix.Network.Data.Bacnet.SpecialEvent
	    Implements IBinaryData


		Private m_Offset As Integer
		' The SpecialEvent <Period, TimeValues, Priority> was encoded (if structured) or concatenated (if constructed) and 
		' appended to the octet string beginning at the offset defined as:

		Friend Const MaxNumberOfTimeValues As Integer = 6  ' Normally equal to Weekschedule Maximum Day Schedules


		Friend Const PeriodOffset As Integer = 0
		''' <summary>
		''' The period region is bytes 0 to 9, and the time values begin right after it.
		''' </summary>
		Friend Const TimeValuesOffset As Integer = 10 ' Maximum Special event period length
		''' <summary>
		''' 10 + 6 × 9 = 64, so the priority byte follows the last time-value slot and gives the
		''' 65-byte total.
		''' </summary>
		Friend Const PriorityOffset As Integer = 64 ' Total length of both binary data
        Friend Const BinaryArrayLength As Integer = 65

        Public Const DefaultPriority As Integer = 16

        Protected Property Logger() As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

        ''' <summary>
        ''' Shared by all instances and set to 6 at start. CheckError tests against this value, not
        ''' the fixed constant, so raising it does not change the binary layout.
        ''' </summary>
        Private Shared _MaxLimitNumberOfTimeValues As Integer = MaxNumberOfTimeValues
        Friend Shared Property MaxLimitNumberOfTimeValues() As Integer
            Get
                Return _MaxLimitNumberOfTimeValues
            End Get
            Set(value As Integer)
                _MaxLimitNumberOfTimeValues = value
            End Set
        End Property

        Public Property Schedule() As Schedule

        Public ReadOnly Property Length() As Integer Implements IBinaryData.Length
            Get
                Return BinaryArrayLength
            End Get
        End Property

        Public Shadows Property Period() As SpecialEventPeriod
            Get
                ' Created on first access, so ReadData, WriteData and IsEmpty can use the period
                ' without a null check.
                If MyBase.Period Is Nothing Then
                    MyBase.Period = DataManager.Instance.GetObjectInstance(Of SpecialEventPeriod)(Nothing)
                End If
                Return MyBase.Period
            End Get
            Set(value As SpecialEventPeriod)
                MyBase.Period = value
            End Set
        End Property

        Public Shadows ReadOnly Property ListOfTimeValues() As Braretix.Shared.Properties.ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.TimeValue)
            Get
                Return MyBase.ListOfTimeValues
            End Get
        End Property

        Public Shadows Property EventPriority() As UInteger
            Get
                Return MyBase.EventPriority
            End Get
            Set(value As UInteger)
                MyBase.EventPriority = value
            End Set
        End Property

        Public Sub New(ByVal owner As Schedule)
            Schedule = owner
            EventPriority = DefaultPriority
        End Sub

        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            Dim arr As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Length, 255)
            WriteData(arr, 0)
            Return arr
        End Function

        Public Sub ReadData(ByVal value() As Byte, ByVal offset As Integer) Implements IBinaryData.ReadData
            ' Time values are read from byte 10 onward, however many bytes the period actually
            ' used.
            Dim currentOffset As Integer = offset + TimeValuesOffset
            ' Reference date whose weekday is stamped on each entry read below.
            Dim currentDate As Date = DataManager.Instance.SpecialDayDate
            Period.ReadData(value, offset + SpecialEvent.PeriodOffset)
            ListOfTimeValues.Clear()
            ' The list is cleared before this check, so an invalid period leaves the event with no
            ' time values and leaves EventPriority unchanged.
            If Not Period.IsValidData() Then
                Exit Sub
            End If
            For i As Integer = 0 To SpecialEvent.MaxNumberOfTimeValues - 1
                Dim tv As TimeValue = DataManager.Instance.GetObjectInstance(Of TimeValue)(Schedule, value, currentOffset)
                ' The first invalid slot ends the list, and later slots are not examined.
                If Not tv.IsValidData() Then
                    Exit For
                End If
                tv.StartWeekDay = currentDate.DayOfWeek
                ' An even list size expects a start entry and an odd size an end. Example: stored
                ' 08:00 A, 12:00 B and 17:00 empty give 08:00 A, then a 12:00 end plus a new 12:00
                ' B start, then a 17:00 end, four entries in all.
                Select Case ListOfTimeValues.Count Mod 2
                    Case 0
                        If tv.IsValidData() Then
                            ListOfTimeValues.Add(tv)
                        End If
                    Case 1
                        ' A value in an end position means the stored point both ends the previous
                        ' period and starts the next one. The entry becomes an end marker, and a
                        ' fresh copy read from the same bytes becomes the next start.
                        If Not String.IsNullOrEmpty(tv.Value) Then
                            tv.Value = ""
                            tv.EndOfPeriod = True
                            ListOfTimeValues.Add(tv)
                            tv = DataManager.Instance.GetObjectInstance(Of TimeValue)(Schedule, value, currentOffset)
                            tv.StartWeekDay = currentDate.DayOfWeek
                        Else
                            If Not tv.IsValidData Then
                                tv = DataManager.Instance.GetObjectInstance(Of TimeValue)(Schedule, Tool.Date.BegainningOfDay(ListOfTimeValues.Item(0).Time.ToSystemDate(), 1), "")
                                tv.StartWeekDay = currentDate.AddDays(1).DayOfWeek
                            End If
                            ' An entry with an empty value is itself the end of the current
                            ' period.
                            tv.EndOfPeriod = True
                        End If
                        ' Adds the new start from the value branch, or the end marker from the
                        ' empty branch.
                        ListOfTimeValues.Add(tv)
                End Select
                ' Each stored time value takes 9 bytes.
                currentOffset += 9
            Next
            ' The priority byte is read only when the period was valid.
            EventPriority = value(offset + SpecialEvent.PriorityOffset)
        End Sub

        Public Sub WriteData(ByRef value() As Byte, ByVal offset As Integer) Implements IBinaryData.WriteData
            Dim OffsetValue As Integer = 0 + offset
            Period.WriteData(value, OffsetValue)
            Dim currentOffset As Integer = TimeValuesOffset + offset

            ' Keys are HH:mm:ss text, which sorts in time order, so entries are written
            ' chronologically with one entry per time.
            Dim realTime As New SortedDictionary(Of String, TimeValue)
            For Each tv As TimeValue In ListOfTimeValues
                Dim mKey As String = tv.Time.ToSystemDate().ToString("HH:mm:ss")
                ' End markers at midnight are not written.
                If tv.EndOfPeriod AndAlso mKey = "00:00:00" Then
                    Continue For
                End If
                ' When two entries share a time, a start replaces an earlier end but an end never
                ' replaces anything. This undoes the pairing from ReadData, so the 12:00 end and
                ' the 12:00 B start become one 12:00 B entry.
                If realTime.ContainsKey(mKey) Then
                    If tv.EndOfPeriod Then
                        Continue For
                    Else
                        realTime.Remove(mKey)
                    End If
                End If
                realTime.Add(mKey, tv)
            Next

            Dim i As Integer = 0
            For Each tv As TimeValue In realTime.Values
                tv.WriteData(value, currentOffset)
                currentOffset += 9
                i += 1
                ' Entries beyond six are dropped. Unused slots keep whatever the buffer held,
                ' which is 255 when the buffer comes from GetBuffer.
                If i >= SpecialEvent.MaxNumberOfTimeValues Then
                    Exit For
                End If
            Next
            ' The priority is narrowed to a single byte at offset + 64.
            value(SpecialEvent.PriorityOffset + offset) = CType(EventPriority, Byte)
        End Sub

        Protected Function IsArrayCompatible(ByVal value() As Byte, ByVal offset As Integer) As Boolean
            Return (value Is Nothing = False AndAlso (value.Length >= Length + offset))
        End Function

        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            ' Validity depends only on the period; the time values are not checked.
            Return (Period IsNot Nothing AndAlso Period.IsValidData)
        End Function

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)

            Period.WriteXml(writer, "Period")

            writer.WriteStartElement("EventPriority")
            Tool.Text.WriteXmlAttribute(writer, "Value", EventPriority.ToString)
            writer.WriteEndElement()

            writer.WriteStartElement("TimeValues")
            If ListOfTimeValues.Count > 0 Then
                ' An entry is tagged 1 when its StartWeekDay is not later than the first entry's
                ' and 2 otherwise; for example, with a first entry on Tuesday, a Wednesday entry
                ' gets 2.
                Dim startday As DayOfWeek = CType(ListOfTimeValues(0), TimeValue).StartWeekDay
                For Each tv As TimeValue In ListOfTimeValues
                    If tv.IsValidData Then
                        tv.WriteXml(writer, "TimeValue", If(tv.StartWeekDay <= startday, 1, 2))
                    End If
                Next
            End If
            writer.WriteEndElement()

            writer.WriteEndElement()

        End Sub

        Public Sub ReadXml(ByVal root As System.Xml.XmlElement) Implements IBinaryData.ReadXml
            ' A fresh period is created before reading, so no earlier period values carry over.
            Me.Period = DataManager.Instance.GetObjectInstance(Of SpecialEventPeriod)(Nothing)
            Me.Period.ReadXml(root.SelectSingleNode("Period"))

            Me.EventPriority = System.Convert.ToUInt32(Tool.Text.ReadXmlAttribute(root.SelectSingleNode("EventPriority"), "Value"))

            ' DataManager fills the existing time-value list from the XML.
            DataManager.Instance.ReadTimeValues(Me.Schedule, root, ListOfTimeValues)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}: [{1}], TimeValuesCount: {2}, Priority: {3}", TypeName(Me), Period.ToString(), ListOfTimeValues.Count, EventPriority)
        End Function

        Public Sub ConvertValue(ByVal value As UI.ScheduleManager)
            For Each tv As TimeValue In ListOfTimeValues
                tv.ConvertValue(value)
            Next
        End Sub

        Public Sub ChangeType(ByVal newType As Type)
            For Each tv As TimeValue In ListOfTimeValues
                tv.ChangeType(newType)
            Next
        End Sub

        Public Sub CheckError()
            ' The event count from DataManager is checked against the shared limit before any
            ' interval checks.
            If DataManager.GetEventNumber(ListOfTimeValues) > MaxLimitNumberOfTimeValues Then
                Throw New ScheduleException(String.Format("Special day event with maximum number ({0}) of events exceeded error", MaxLimitNumberOfTimeValues))
            End If
            ' The whole list is checked as intervals first, then each entry, then the period.
            Tool.Date.CheckError(Tool.Convert.ToListIntervals(ListOfTimeValues.ToArray()), "Special day event")
            For Each tv As TimeValue In ListOfTimeValues
                tv.CheckError()
            Next
            Me.Period.CheckError()
        End Sub

        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            ' The event is empty only when the period is empty and there are no time values; a
            ' period with no times does not count as empty.
            Return Period.IsEmpty AndAlso (ListOfTimeValues Is Nothing OrElse ListOfTimeValues.Count = 0)
        End Function

    End Class
End Namespace
