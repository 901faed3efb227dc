Option Strict On


Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Utils
Imports NLog
Imports System.Xml

Namespace Model.Data



    ''' <summary>
    ''' A scheduler object handler.
    ''' </summary>
    ''' <remarks>
    ''' This class handles DailySchedule instances during command channel instantiation : conversion to byte array or instance creation 
    ''' by reading byte array.
    ''' </remarks>
    <Braretix.Scheduler.Model.Enums.Type(GetType(Braretix.Scheduler.Model.Data.Bacnet.BacnetDailySchedule), GetType(Braretix.Scheduler.Model.Data.Lon.LonDailySchedule), GetType(Braretix.Scheduler.Model.Data.IP.BacnetIPDailySchedule))>
    Public MustInherit Class DailySchedule
        Inherits Braretix.Network.Data.Bacnet.DailySchedule
        Implements IBinaryData

#Region "Private Shared Globals"

        ''' <summary>
        ''' Number of 9-byte time/value slots in one day's binary block. ReadData and WriteData
        ''' never go past this many.
        ''' </summary>
        Friend Const MaxNumberOfTimeValues As Integer = 6

        ''' <summary>
        ''' Six slots of 9 bytes each, so one day takes 54 bytes. Slot n starts at offset + 9 * n;
        ''' for example, slot 3 starts at offset + 27.
        ''' </summary>
        Friend Const BinaryArrayLength As Integer = 9 * 6

#End Region

        Private _Logger As Logger


#Region "Constructors"

        ''' <summary>
        ''' Intializes a new DailySchedule (.NET API level).
        ''' </summary>
        ''' <param name="owner">The parent scehdule of the current day schedule.</param>
        ''' <remarks>
        ''' This constructor is provided for flexibility since the DailySchedule type is mostly a scheduler model object.
        ''' </remarks>
        Public Sub New(owner As Schedule, index As DayOfWeek)
            Logger = LogManager.GetLogger(LoggerNameProvider.Model)
            Schedule = owner
            Me.Index = index
        End Sub

        Public Sub New(owner As Schedule, value As Braretix.Network.Data.Bacnet.DailySchedule, index As DayOfWeek)
            ' Chained first so that Schedule and Index are set before the loop creates time values
            ' against Schedule.
            Me.New(owner, index)

            For Each item In value.DaySchedule
                DaySchedule.Add(CType(DataManager.Instance.GetObjectInstance(Of TimeValue)(Schedule, item), TimeValue))
            Next
        End Sub

#End Region

#Region "Implementation of IBinaryData"

        Private m_Offset As Integer

        Private m_Index As DayOfWeek

        Private m_Schedule As Schedule

        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            Dim result As Byte()

            ' We initialize every byte with FF.
            result = Tool.Array.GetArrayInitializedByValue(Of Byte)(Length, 255)
            ' WriteData fills one 9-byte slot per distinct time, at most six. Every slot it leaves
            ' unwritten keeps the 255 fill.
            WriteData(result, 0)

            Return result
        End Function

        Public Sub ReadData(value As Byte(), offset As Integer) Implements IBinaryData.ReadData
            Dim localData As TimeValue = Nothing
            Dim currentOffset As Integer = offset

            ' Only used to give a synthesized next-day end its week day, which is midnight plus
            ' one day.
            Dim midnight = Tool.[Date].GetDate(Date.Now, Date.Now, Index, True)

            ' A dirty hack to avoid deep refactoring
            DaySchedule.Clear()

            ' Read all time values of current DailySchedule.
            For i As Integer = 0 To MaxNumberOfTimeValues - 1
                ' Slots are read in order and reading stops at the first invalid one, so anything
                ' stored after it is ignored.
                localData = DataManager.Instance.GetObjectInstance(Of TimeValue)(Schedule, value, currentOffset)

                localData.StartWeekDay = Index

                If Not localData.IsValidData() Then
                    Exit For
                End If

                ' An even count means this slot opens a period and an odd count means it closes
                ' one. Slots 08:00 A, 12:00 B, 18:00 empty give 08:00 A; 12:00 end, 12:00 B; 18:00
                ' end.
                Select Case DaySchedule.Count Mod 2
                    Case 0
                        ' Even: we are reading a start time of a period
                        If localData.IsValidData() Then
                            DaySchedule.Add(CType(localData, Braretix.Network.Data.Bacnet.TimeValue))
                        End If

                    Case 1
                        ' Odd: we are reading an end time for a period

                        If Not String.IsNullOrEmpty(CStr(localData.Value)) Then
                            ' If there is a value, and we are on an ending time, then in the model we fill up DaySchedule with two values: one ending, one restarting

                            ' Add the end value (DaySchedule.Count is even, so previous item is an odd one)
                            localData.Value = ""
                            localData.EndOfPeriod = True
                            DaySchedule.Add(CType(localData, Braretix.Network.Data.Bacnet.TimeValue))

                            ' Then add the restart value (the next value in the context of the scheduler model)
                            localData = DataManager.Instance.GetObjectInstance(Of TimeValue)(Schedule, value, currentOffset)
                            localData.StartWeekDay = Index
                        Else
                            ' If no value, we mark that up to the next event, the time value is actually the end time of previous value => it is a flag not a time
                            If Not localData.IsValidData() Then
                                ' And if there is no following time value, then it was actually a value reset knowing that its second element was missing (MaxDay)
                                ' Actually it happens only when the dayschedule is needed for BacnetTypes generation (purpose to create a PresentValue object)
                                localData = DataManager.Instance.GetObjectInstance(Of TimeValue)(Schedule, Tool.[Date].BegainningOfDay(DaySchedule(0).Time.ToSystemDate(), 1), "")
                                localData.StartWeekDay = midnight.AddDays(1).DayOfWeek
                            End If
                            localData.EndOfPeriod = True
                        End If

                        DaySchedule.Add(CType(localData, Braretix.Network.Data.Bacnet.TimeValue))

                End Select

                PrintTimeValue(localData, Logger)

                ' Move to the next 9-byte slot.
                currentOffset += 9
            Next
        End Sub

        Friend Shared Sub PrintTimeValue(item As TimeValue, logger As Logger)
            If item.IsValidData() Then
                Dim value As String = String.Empty
                If item.Value IsNot Nothing Then
                    value = item.Value.ToString()
                End If

                logger.Debug(String.Format("   Item: time {0} value {1}", item.Time.ToString(), value))
            End If
        End Sub

        Public Sub WriteData(ByRef value As Byte(), offset As Integer) Implements IBinaryData.WriteData

            ' Keyed by zero-padded 24-hour "HH:mm:ss", so string order matches time-of-day order,
            ' and slots are written in that order.
            Dim timeValues As New SortedDictionary(Of String, TimeValue)
            Dim currentOffset As Integer = offset

            ' Filter the time values.
            For Each item As TimeValue In DaySchedule
                Dim systemDate As Date = item.Time.ToSystemDate()

                Dim timeString As String = systemDate.ToString("HH:mm:ss")

                ' An end of period at 00:00:00 is never written.
                If item.EndOfPeriod AndAlso (timeString = "00:00:00") Then
                    Continue For
                End If

                ' When two entries share a time, a start replaces the earlier entry and an end is
                ' dropped. A start therefore always wins over an end, and between two starts the
                ' later one is kept.
                If timeValues.ContainsKey(timeString) Then
                    If item.EndOfPeriod Then
                        Continue For
                    Else
                        timeValues.Remove(timeString)
                    End If
                End If

                timeValues.Add(timeString, item)
            Next

            Dim count As Integer = 0

            For Each item As TimeValue In timeValues.Values
                item.WriteData(value, currentOffset)

                currentOffset += 9

                count += 1
                ' Entries after the sixth sorted time are dropped without error.
                If count >= MaxNumberOfTimeValues Then
                    Exit Sub
                End If
            Next
        End Sub

        Public Function IsNull() As Boolean
            Return DaySchedule.Count <= 0
        End Function

        Protected Function IsArrayCompatible(value As Byte(), offset As Integer) As Boolean
            ' True only if value holds Length bytes from offset; for example, offset 10 needs at
            ' least 64 bytes.
            Return Not (value Is Nothing OrElse value.Length < Length + offset)
        End Function
        ''' <summary>
        ''' True as soon as one time value is valid. An empty or Nothing list gives False.
        ''' </summary>
        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            If DaySchedule Is Nothing Then Return False

            For Each item As TimeValue In DaySchedule
                If item.IsValidData() Then
                    Return True
                End If
            Next
            Return False
        End Function

        Public Sub WriteXml(writer As XmlWriter, name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)

            Tool.Text.WriteXmlAttribute(writer, "Name", Index.ToString())
            ' ReadXml reads back only Index and never reads Name. Monday, for example, is written
            ' as Name="Monday" Index="1".
            Tool.Text.WriteXmlAttribute(writer, "Index", CStr(Convert.ToInt32(Index)))

            writer.WriteStartElement("TimeValues")

            ' Invalid time values are left out of the XML, so they are lost on a write/read round
            ' trip.
            For Each item As TimeValue In DaySchedule
                If item.IsValidData() Then
                    item.WriteXml(writer, "TimeValue")
                End If
            Next

            writer.WriteEndElement()
            writer.WriteEndElement()
        End Sub

        Public Sub ReadXml(root As XmlElement) Implements IBinaryData.ReadXml
            Index = CType(Convert.ToInt32(Tool.Text.ReadXmlAttribute(root, "Index")), DayOfWeek)

            DataManager.Instance.ReadTimeValues(Schedule, root, DaySchedule)
        End Sub

#End Region

#Region "Overriden Object Members"
        Public Overrides Function ToString() As String
            ' The placeholders are out of order: {1} is the type name, {2} the index and {0} the
            ' item count.
            Return String.Format("{1}: Position '{2}' items Count : {0} ",
                                 DaySchedule.Count,
                                 TypeName(Me),
                                 Index.ToString())
        End Function

        Protected Property Logger As Logger
            Get
                Return _Logger
            End Get
            Set(value As Logger)
                _Logger = value
            End Set
        End Property

#End Region

#Region "Implementation of IValueConversion"
        Public Sub ConvertValue(value As UI.ScheduleManager)

            For Each item As TimeValue In DaySchedule
                item.ConvertValue(value)
            Next
        End Sub
#End Region

        ''' <summary>
        ''' The maximum number of time values (defaut = 6) per day during decoding operation.
        ''' </summary>
        Friend Shared Property MaxLimitNumberOfTimeValues As Integer = MaxNumberOfTimeValues


#Region "Implementaion of IChangeType"

        ''' <summary>
        ''' Change the type of the current object to convert it to a new type 
        ''' with compatible attribute values.
        ''' </summary>
        ''' <param name="newType">The type of the new schedule.</param>
        Public Sub ChangeType(newType As Type)
            For Each item As TimeValue In DaySchedule
                item.ChangeType(newType)
            Next
        End Sub

#End Region

        ''' <summary>
        ''' The event count is checked against the shared MaxLimitNumberOfTimeValues, which can
        ''' differ from the fixed six slots used by ReadData and WriteData. Each item is checked
        ''' next, then the intervals as a whole.
        ''' </summary>
        Public Sub CheckError()
            If DataManager.GetEventNumber(DaySchedule) > MaxLimitNumberOfTimeValues Then
                Throw New ScheduleException(String.Format("Weekly schedule with maximum number of events ({0}) exceeded error", MaxLimitNumberOfTimeValues))
            End If

            For Each item As TimeValue In DaySchedule
                PrintTimeValue(item, Logger)
                item.CheckError()
            Next

            Tool.[Date].CheckError(Tool.Convert.ToListIntervals(DaySchedule.ToArray()), "Weekly schedule")
        End Sub

        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            ' Also returns True when DaySchedule is Nothing.
            Return DaySchedule Is Nothing OrElse DaySchedule.Count = 0
        End Function


        Public Property Index As DayOfWeek
            Get
                Return m_Index
            End Get
            Friend Set(value As DayOfWeek)
                m_Index = value
            End Set
        End Property

        Public Property Schedule As Schedule
            Get
                Return m_Schedule
            End Get
            Set(value As Schedule)
                m_Schedule = value
            End Set
        End Property

        ''' <summary>
        ''' Fixed at 54 bytes for every subclass, whatever the number of stored time values.
        ''' </summary>
        Public ReadOnly Property Length As Integer Implements IBinaryData.Length
            Get
                Return BinaryArrayLength
            End Get
        End Property

    End Class

End Namespace
