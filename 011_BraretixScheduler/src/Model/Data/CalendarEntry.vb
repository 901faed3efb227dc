' Holds one calendar entry as a 9-byte binary record: byte 0 is a type code, and bytes 1 to 8 hold
' the payload for whichever of a single date, a date range or a week-and-day pattern DataType
' selects. DataType drives every operation. Binary and XML reads and writes, day selection, date
' status and error checks each dispatch on it to one payload object. Date and DateRange live in
' the inherited network entry, while WeekNDay copies its values into the inherited WeekAndDay.
' EnumToBinary and BinaryToEnum translate between the binary DataChoice codes and RecurringType.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.Tool
Imports NLog
Namespace Model.Data
    <Model.Enums.Type(GetType(Bacnet.BacnetCalendarEntry), GetType(Lon.LonCalendarEntry), GetType(IP.BacnetIPCalendarEntry))> _
    Public MustInherit Class CalendarEntry
        Inherits Network.Data.Bacnet.CalendarEntry
        Implements IBinaryData

        Protected Property Logger As Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Model)
        ''' <summary>
        ''' A record is one type byte at TypeOffset followed by 8 payload bytes from DataOffset;
        ''' Calendar steps through its slots by this length.
        ''' </summary>
        Friend Const BinaryArrayLength As Integer = 9
        Friend Const TypeOffset As Integer = 0
        Friend Const DataOffset As Integer = 1

        ''' <summary>
        ''' Binary type codes; BinaryToEnum treats any byte other than 0, 1 or 2, including 0xFF
        ''' from an unwritten slot, as unconfigured.
        ''' </summary>
        Friend Enum DataChoice
            [Date] = 0
            DateRange = 1
            WeekAndDay = 2
            Unconfigured = 255
        End Enum

        ''' <summary>
        ''' New entries default to the Date type, so an entry with no date counts as empty in
        ''' IsEmpty.
        ''' </summary>
        Dim m_DataType As RecurringType = Enums.RecurringType.Date
        Dim m_Name As String
        Dim m_Offset As Integer

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public Property DataType As RecurringType
            Get
                Return m_DataType
            End Get
            Set(value As RecurringType)
                m_DataType = value
            End Set
        End Property

        Public ReadOnly Property Length() As Integer Implements IBinaryData.Length
            Get
                Return CalendarEntry.BinaryArrayLength
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the inherited Date directly, so no separate copy is kept here.
        ''' </summary>
        Public Shadows Property [Date] As DateInfo
            Get
                Return MyBase.Date
            End Get
            Set(ByVal value As DateInfo)
                MyBase.Date = value
            End Set
        End Property
        Public Shadows Property DateRange As DateRange
            Get
                Return MyBase.DateRange
            End Get
            Set(ByVal value As DateRange)
                MyBase.DateRange = value
            End Set
        End Property
        Dim m_WeekAndDayInfo As WeekAndDayInfo

        ''' <summary>
        ''' Keeps the WeekAndDayInfo and copies its month, week and day of week into a new inherited
        ''' WeekAndDay, while Nothing clears both. Later changes made inside the WeekAndDayInfo
        ''' object are not copied.
        ''' </summary>
        Public Property WeekNDay As WeekAndDayInfo
            Get
                Return m_WeekAndDayInfo
            End Get
            Set(value As WeekAndDayInfo)
                m_WeekAndDayInfo = value
                If (value IsNot Nothing) Then
                    MyBase.WeekAndDay = New Network.Data.Bacnet.WeekAndDay()
                    MyBase.WeekAndDay.DayOfWeek = m_WeekAndDayInfo.DayOfWeek
                    MyBase.WeekAndDay.Month = m_WeekAndDayInfo.Month
                    MyBase.WeekAndDay.Week = m_WeekAndDayInfo.Week
                Else
                    MyBase.WeekAndDay = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clears all three payloads while DataType stays at its Date default. Because this sets
        ''' the inherited WeekAndDay directly, m_WeekAndDayInfo stays Nothing.
        ''' </summary>
        Public Sub New()
            Me.DateRange = Nothing
            Me.Date = Nothing
            Me.WeekAndDay = Nothing
        End Sub
        ''' <summary>
        ''' The date-range and date constructors set only their own payload and DataType.
        ''' </summary>
        Public Sub New(ByVal value As DateRange)
            Me.DateRange = value
            Me.DataType = RecurringType.DateRange
        End Sub

        Public Sub New(ByVal value As DateInfo)
            Me.Date = value
            Me.DataType = RecurringType.Date
        End Sub

        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            Dim buffer As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Me.Length, &HFF)

            WriteData(buffer, 0)
            Return buffer
        End Function

        Public Sub ReadData(ByVal value() As Byte, ByVal offset As Integer) Implements IBinaryData.ReadData
            ' The type byte is converted to RecurringType. For Unconfigure no case matches, so the
            ' payload objects keep whatever they held before.
            Me.DataType = BinaryToEnum(CType(value(offset), DataChoice))
            Select Case Me.DataType
                Case RecurringType.Date
                    ' Payloads are read from offset + 1, just after the type byte; e.g. a record
                    ' at offset 18 has its payload at 19.
                    Me.Date = DataManager.Instance.GetObjectInstance(Of DateInfo)(value, offset + DataOffset)
                Case RecurringType.DateRange
                    Me.DateRange = DataManager.Instance.GetObjectInstance(Of DateRange)(value, offset + DataOffset)
                Case RecurringType.WeekAndDay
                    Me.WeekNDay = DataManager.Instance.GetObjectInstance(Of WeekAndDayInfo)(value, offset + DataOffset)
            End Select
        End Sub
        ''' <summary>
        ''' Writes only the type byte and the payload of the current type; for an unconfigured entry
        ''' only the byte 255 is written and the payload bytes keep their previous content.
        ''' </summary>
        Public Sub WriteData(ByRef value() As Byte, ByVal offset As Integer) Implements IBinaryData.WriteData
            value(CalendarEntry.TypeOffset + offset) = EnumToBinary(Me)

            Select Case Me.DataType
                Case RecurringType.Date
                    ' Only Date is checked for Nothing here; DateRange and WeekNDay must be set
                    ' whenever DataType selects them.
                    If Me.Date IsNot Nothing Then Me.Date.WriteData(value, offset + DataOffset)
                Case RecurringType.DateRange
                    Me.DateRange.WriteData(value, offset + DataOffset)
                Case RecurringType.WeekAndDay
                    Me.WeekNDay.WriteData(value, offset + DataOffset)
            End Select
        End Sub

        Protected Function IsArrayCompatible(ByVal value() As Byte, ByVal offset As Integer) As Boolean
            Return (value IsNot Nothing _
                AndAlso (Not value.Length < (Me.Length + offset)))
        End Function

        ''' <summary>
        ''' An unconfigured entry is rejected. Otherwise every payload object that is set must be
        ''' valid whatever DataType is, and an entry with no payload at all counts as valid.
        ''' </summary>
        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            If Me.DataType = RecurringType.Unconfigure Then
                Return False
            End If

            Dim result As Boolean = True

            If (Me.Date IsNot Nothing) Then
                result = (result And Me.Date.IsValidData)
            End If

            If (Me.DateRange IsNot Nothing) Then
                result = (result And Me.DateRange.IsValidData)
            End If

            If (Me.WeekNDay IsNot Nothing) Then
                result = (result And Me.WeekNDay.IsValidData)
            End If

            Return result
        End Function

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)

            ' The element carries both the type name and its numeric value, but ReadXml uses only
            ' the numeric Index attribute.
            writer.WriteStartElement("DataType")
            Text.WriteXmlAttribute(writer, "Name", Me.DataType.ToString)
            Text.WriteXmlAttribute(writer, "Index", System.Convert.ToInt32(Me.DataType))
            writer.WriteEndElement()

            writer.WriteStartElement("Name")
            Text.WriteXmlAttribute(writer, "Value", Me.Name)
            writer.WriteEndElement()

            ' An unconfigured entry gets no Data element.
            Select Case Me.DataType
                Case RecurringType.Date
                    Me.Date.WriteXml(writer, "Data")
                Case RecurringType.DateRange
                    Me.DateRange.WriteXml(writer, "Data")
                Case RecurringType.WeekAndDay
                    Me.WeekNDay.WriteXml(writer, "Data")
            End Select

            writer.WriteEndElement()
        End Sub

        Public Sub ReadXml(ByVal root As System.Xml.XmlElement) Implements IBinaryData.ReadXml
            ' Clearing all payloads first keeps a payload of a previous type from lingering, where
            ' it would still count in IsValidData.
            Me.Date = Nothing
            Me.DateRange = Nothing
            Me.WeekNDay = Nothing

            Dim DataTypeElement As System.Xml.XmlElement = root.SelectSingleNode("DataType")
            Me.DataType = System.Convert.ToInt32(Text.ReadXmlAttribute(DataTypeElement, "Index"))

            Dim NameElement As System.Xml.XmlElement = root.SelectSingleNode("Name")
            ' When the Name element is missing, the current name is kept.
            If NameElement IsNot Nothing Then
                Me.Name = Text.ReadXmlAttribute(NameElement, "Value")
            End If

            Dim dataElement As System.Xml.XmlElement = root.SelectSingleNode("Data")

            Select Case Me.DataType
                Case RecurringType.Date
                    ' The constructor arguments are only placeholders, such as a range from now to
                    ' now; the Data element read right after replaces them.
                    Me.Date = Me.GetBinaryPropertyInstance(Of DateInfo)(dataElement, New Object() {StaticYearMenu.Any, StaticMonthMenu.Any, StaticDayMenu.Any, StaticWeekDayMenu.Any})
                Case RecurringType.DateRange
                    Me.DateRange = Me.GetBinaryPropertyInstance(Of DateRange)(dataElement, New Object() {System.DateTime.Now, System.DateTime.Now})
                Case RecurringType.WeekAndDay
                    Me.WeekNDay = Me.GetBinaryPropertyInstance(Of WeekAndDayInfo)(dataElement, New Object() {StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any})
            End Select
        End Sub

        ''' <summary>
        ''' Creates T through DataManager with the given constructor arguments and then loads it
        ''' from the node, so every payload type is built the same way.
        ''' </summary>
        Private Function GetBinaryPropertyInstance(Of T As {IBinaryData})(ByVal node As System.Xml.XmlElement, ByVal ParamArray args As Object()) As T
            Dim instance As IBinaryData = DataManager.Instance.GetObjectInstance(Of T)(args)

            instance.ReadXml(node)
            Return CType(instance, T)
        End Function

        ''' <summary>
        ''' Example: DataType WeekAndDay gives byte 2, and Unconfigure or any other value gives 255.
        ''' </summary>
        Friend Shared Function EnumToBinary(ByVal value As CalendarEntry) As Byte
            Select Case value.DataType
                Case RecurringType.Date
                    Return CByte(CalendarEntry.DataChoice.Date)

                Case RecurringType.DateRange
                    Return CByte(CalendarEntry.DataChoice.DateRange)

                Case RecurringType.WeekAndDay
                    Return CByte(CalendarEntry.DataChoice.WeekAndDay)

                Case Else
                    Return CByte(CalendarEntry.DataChoice.Unconfigured)
            End Select
        End Function

        ''' <summary>
        ''' Example: byte 1 gives DateRange, and an unexpected byte such as 7 gives Unconfigure.
        ''' ReadData assigns the Byte result to DataType.
        ''' </summary>
        Friend Shared Function BinaryToEnum(ByVal value As CalendarEntry.DataChoice) As Byte
            Select Case value
                Case CalendarEntry.DataChoice.Date
                    Return RecurringType.Date

                Case CalendarEntry.DataChoice.DateRange
                    Return RecurringType.DateRange

                Case CalendarEntry.DataChoice.WeekAndDay
                    Return RecurringType.WeekAndDay

                Case Else
                    Return RecurringType.Unconfigure
            End Select
        End Function

        ''' <summary>
        ''' For an unconfigured entry no case sets DataString, so the text ends with "value " and
        ''' has no brackets.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim DataString As String = String.Empty

            Select Case Me.DataType
                Case RecurringType.Date
                    DataString = String.Format("[{0}]", Me.Date.ToString)

                Case RecurringType.DateRange
                    DataString = String.Format("[{0}]", Me.DateRange.ToString)

                Case RecurringType.WeekAndDay
                    DataString = String.Format("[{0}]", Me.WeekNDay.ToString)
            End Select

            Return String.Format("{0}: type {1} : value {2}", TypeName(Me), Me.DataType.ToString, DataString)
        End Function

        ''' <summary>
        ''' Only the payload that matches DataType is asked, and an unconfigured entry never selects
        ''' a day.
        ''' </summary>
        Public Function IsDaySelected(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Select Case Me.DataType
                Case RecurringType.Date
                    Return Me.Date.IsDaySelected(value)

                Case RecurringType.DateRange
                    Return Me.DateRange.IsDaySelected(value)

                Case RecurringType.WeekAndDay
                    Return Me.WeekNDay.IsDaySelected(value)

                Case Else
                    Return False
            End Select
        End Function

        Public Function GetDateStatus(ByVal day As Date) As ItemStats
            ' The date is turned into a Day through the application's week view calendar info. A
            ' selected day is active whatever the entry type.
            If Me.IsDaySelected(SchedulerApplication.Instance.ScheduleManager.WeekViewManager.DayView.CalendarInfo.GetDay(day, False)) Then
                Return ItemStats.DateActivate
            End If

            ' For a day that is not selected, the Date or DateRange payload decides the status, a
            ' week-and-day pattern is always inactive, and an unconfigured entry is invalid.
            Select Case Me.DataType
                Case RecurringType.Date
                    Return Me.Date.GetDateStatus(day)
                Case RecurringType.DateRange
                    Return Me.DateRange.GetDateStatus(day)
                Case RecurringType.WeekAndDay
                    Return ItemStats.DateInactivate
                Case Else
                    Return ItemStats.DateInvalid
            End Select
        End Function

        ''' <summary>
        ''' Only date and date-range payloads are checked, so week-and-day and unconfigured entries
        ''' never raise an error here.
        ''' </summary>
        Public Sub CheckError()
            Select Case Me.DataType
                Case Enums.RecurringType.Date
                    Me.Date.CheckError()
                Case Enums.RecurringType.DateRange
                    Me.DateRange.CheckError()
            End Select
        End Sub

        ' utility Methods
        ''' <summary>
        ''' Gets a value indicating whether the calendar entry is empty or not.
        ''' </summary>
        ''' <returns>boolean value</returns>
        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            ' Only a Date-type entry can be empty, when no date is set or IsDateAny holds;
            ' date-range and week-and-day entries are never empty.
            Return (Me.DataType = RecurringType.Date AndAlso (Me.Date Is Nothing OrElse Me.Date.IsDateAny))
        End Function
    End Class
End Namespace
