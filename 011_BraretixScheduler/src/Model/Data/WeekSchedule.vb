' Holds seven daily schedules for a week and maps them onto a 378-byte device buffer and onto XML.
' Each day owns a 54-byte block located from its weekday, and ReadData, WriteData and GetBuffer
' all use that same offset calculation. The day objects come from the base DaySchedules
' collection. This class iterates them for conversion, type changes, error checks and the empty
' and null tests, and each of these applies its result per day.
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI
Imports Braretix.Network.Data.Bacnet
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace Model.Data
    ''' <summary>
    ''' represents an offset vector binary encoding
    ''' The WeekSchedule Binary encoding consists of a sequence of 7 DailySchedules represents the Week Schedule
    ''' that are logically composed of a sequence of 6 TimeValues. Specifically, ScheduleTimeValue[0][0:5] represent the
    ''' DailySchedule for Schedule, the second DailySchedule is encoded, etc.
    ''' </summary>
    <Enums.Type(GetType(Bacnet.BacnetWeekSchedule), GetType(Lon.LonWeekSchedule), New Type() {GetType(IP.BacnetIPWeekSchedule)})> _
    Public MustInherit Class WeekSchedule
        Inherits Braretix.Network.Data.Bacnet.WeekSchedule
		Implements IBinaryData

		Private m_Offset As Integer

		''' <summary>
		''' IsValidData requires exactly this many day schedules, and 7 × 54 gives the 378-byte
		''' length.
		''' </summary>
		Friend Const NumberOfDailySchedules As Integer = 7

		' Library should create a NumberOfWeeks day schedules, each one filled with 255 value, the default values
		Friend Const BinaryArrayLength As Integer = 378

        Protected Property Logger() As Logger = LogManager.GetLogger(LoggerNameProvider.Model)
        Public Property Schedule() As Schedule

        Public ReadOnly Property Length() As Integer Implements IBinaryData.Length
            Get
                Return BinaryArrayLength
            End Get
        End Property

        Public Sub New(ByVal owner As Schedule)
            Schedule = owner
        End Sub

        ' Gets the byte array buffer for the "Standard Device Format".
        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            ' Prefilled with 255 so that bytes the day schedules leave unwritten keep that value.
            Dim arr As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Length, 255)
            WriteData(arr, 0)
            Return arr
        End Function

		Public Sub ReadData(ByVal value() As Byte, ByVal offset As Integer) Implements IBinaryData.ReadData
			For Each ds As DailySchedule In DaySchedules
                ' Each day reads from its own block, so the order of DaySchedules does not affect
                ' placement.
                ds.ReadData(value, offset + Me.GetDayScheduleOffset(ds.Index))
                If ds.IsValidData AndAlso Logger.IsTraceEnabled Then
                    Logger.Trace(String.Format(" Readed Daily Schedule {0}", ds.Index.ToString))
                End If
			Next
		End Sub

		Public Sub WriteData(ByRef value() As Byte, ByVal offset As Integer) Implements IBinaryData.WriteData
			For Each ds As DailySchedule In DaySchedules
                ' Writes each day into the same block that ReadData reads it from.
                ds.WriteData(value, offset + Me.GetDayScheduleOffset(ds.Index))
			Next
		End Sub

		Private Function GetDayScheduleOffset(index As System.DayOfWeek) As Object

            ' Weekday value 1 maps to byte 0 and value 7 to byte 324, one 54-byte block per day.
            Return (WeekAndDayInfo.ToWeekDayValue(CType(index, UI.Enums.StaticWeekDayMenu)) - 1) * 54

		End Function

		Protected Function IsArrayCompatible(ByVal value() As Byte, ByVal offset As Integer) As Boolean
			' Requires the whole 378-byte week to fit after the offset.
			Return (value Is Nothing = False AndAlso (value.Length >= Length + offset))
		End Function

        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            ' Checks only the number of days, not their contents.
            Return (DaySchedules IsNot Nothing AndAlso DaySchedules.Count = NumberOfDailySchedules)
        End Function

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)

            writer.WriteStartElement("DailySchedules")
            For Each ds As DailySchedule In DaySchedules
                ds.WriteXml(writer, "Day")
            Next
            writer.WriteEndElement()

            writer.WriteEndElement()
        End Sub

        Public Sub ReadXml(ByVal root As System.Xml.XmlElement) Implements IBinaryData.ReadXml
            For Each childNode As System.Xml.XmlElement In root.SelectNodes("DailySchedules/Day")
                ' The Index attribute selects the day schedule directly, so days absent from the
                ' XML keep their current contents.
                Dim index As Integer = System.Convert.ToInt32(Tool.Text.ReadXmlAttribute(childNode, "Index"))
                Dim ds As DailySchedule = DaySchedules(index)
                ds.ReadXml(childNode)
                If ds.IsValidData AndAlso Logger.IsTraceEnabled Then
                    Logger.Trace(String.Format(" Readed Xml Daily Schedule {0}", ds.Index.ToString))
                End If
            Next
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}:", TypeName(Me))
        End Function

        Public Sub Clear()
            For Each d As DailySchedule In Me.DaySchedules
                ' Empties each day's list but keeps all seven DailySchedule objects.
                d.DaySchedule.Clear()
            Next
        End Sub

        Public Function IsNull() As Boolean
            ' Returns True only when every day reports IsNull; the first day that does not ends
            ' the scan.
            For Each d As DailySchedule In Me.DaySchedules
                If Not d.IsNull Then
                    Return False
                End If
            Next
            Return True
        End Function

        Public Sub ConvertValue(ByVal value As UI.ScheduleManager)
			For Each ds As DailySchedule In DaySchedules
                ds.ConvertValue(value)
            Next
        End Sub

        Public Sub ChangeType(ByVal newType As Type)
			For Each ds As DailySchedule In DaySchedules
                ds.ChangeType(newType)
            Next
        End Sub

        Public Sub CheckError()
            For Each ds As DailySchedule In DaySchedules
                If Logger.IsTraceEnabled Then
                    Logger.Trace(String.Format(" Check Error DaySchedule {0}", ds.Index.ToString))
                End If
                ' Days are checked in collection order, and an exception from one day stops the
                ' check of the remaining days.
                ds.CheckError()
            Next
        End Sub

        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            ' Uses the same all-days rule as IsNull, but with each day's IsEmpty.
            For Each ds As DailySchedule In DaySchedules
                If Not ds.IsEmpty Then
                    Return False
                End If
            Next
            Return True
        End Function

    End Class
End Namespace
