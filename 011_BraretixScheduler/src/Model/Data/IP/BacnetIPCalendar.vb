' Adapts a scheduler calendar to a BACnet/IP device. It packs the calendar name into the shared
' binary image after the base calendar data. It mirrors a device Calendar object: its name, its
' date list and a separate property that holds one name per entry. It also renders the calendar as
' device XML or JSON. The shared transform functions build a throwaway instance, load database
' XML, run CheckError and then serialize. SetObject must attach the device object before Save can
' write the name, date list and entry names back.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.PlatForms.IP
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Text
Imports System.Xml
Namespace Model.Data.IP
Public Class BacnetIPCalendar
    Inherits Calendar

#Region "Defines"
    'length
    ''' <summary>
    ''' Specifies length.
    ''' </summary>
    Friend Const NameLength As Integer = 32

    Friend Const ObjectTypeLength As Integer = 1

    ''' <summary>
    ''' Property identifier used both to read and to write the list of entry names; the names travel
    ''' apart from the date list and are matched to entries only by position.
    ''' </summary>
    Private Const CalendarEntryNamesIdentifier As Integer = 1032
#End Region

#Region "Static methods"

    ''' <summary>
    ''' Returns the default Database (cif file) Xml text for a calendar instance identified by its index.
    ''' </summary>
    ''' <param name="index">index of the calendar instance to create.</param>
    ''' <returns>The default Xml text.</returns>
    Public Shared Function GetDefaultDatabaseXml(ByVal index As Integer) As String

        ' The index given here is the one the default text is built for, unlike the transform
        ' functions below, which always use 0.
        Dim calendarIns As BacnetIPCalendar = New BacnetIPCalendar(index)
        ' Loading from an empty string means ToXml emits only what LoadXml sets up without input
        ' for this index.
        calendarIns.LoadXml(String.Empty, False, False)
        Return calendarIns.ToXml(True)
    End Function

    ''' <summary>
    ''' Transform the database calendar xml to xml for device send (in *.cif files, the xml walue of DateList property isn't directly usable)
    ''' </summary>
    ''' <param name="xml">the database xml.</param>
    ''' <returns>the xml usable for device send.</returns>
    Public Shared Function TransformDatabaseXmlToDeviceXml(ByVal xml As String) As String
        ' Index 0 is enough because the device XML written by WriteBacnetIPCalendarXml holds only
        ' the date list and entry names, never the index.
        Dim calendarIns As BacnetIPCalendar = New BacnetIPCalendar(0)
        calendarIns.LoadXml(xml, False, True)
        calendarIns.CheckError()
        Return calendarIns.WriteBacnetIPCalendarXml()

    End Function

    ''' <summary>
    ''' JSON counterpart of TransformDatabaseXmlToDeviceXml, with the same load and check; each JSON
    ''' entry carries its own name, so no separate name list is written.
    ''' </summary>
    Public Shared Function TransformDatabaseXmlToDeviceJson(ByVal xml As String) As String

        Dim calendarObject As BacnetIPCalendar = New BacnetIPCalendar(0)
        calendarObject.LoadXml(xml, False, True)
        calendarObject.CheckError()
        Return calendarObject.ToJson()
    End Function

#End Region

#Region "Properties"


    ''' <summary>
    ''' Device Calendar object attached by SetObject; it is Nothing until then, and Save throws
    ''' while it is Nothing.
    ''' </summary>
    Private m_BacnetObject As Network.Data.Bacnet.Calendar

    Public Shadows ReadOnly Property BacnetObject As Network.Data.Bacnet.Calendar
        Get
            Return m_BacnetObject
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds the calendar for the given index, then decodes its slot from the binary image at
    ''' offset.
    ''' </summary>
    Public Sub New(ByVal value As Byte(), ByVal offset As Integer, ByVal index As Integer)
        Me.New(index)
        ReadData(value, offset)
    End Sub

    Public Sub New(ByVal index As Integer)
        MyBase.New(index)
    End Sub

    Public Sub New(ByVal value As Enums.ScheduleType, ByVal index As Integer)
        Me.New(index)
    End Sub

#End Region

#Region "Methods"
#Region "IBinaryData"
    ''' <summary>
    ''' Reads data from specific offset of specific byte array.
    ''' </summary>
    ''' <param name="value">The byte array.</param>
    ''' <param name="offset">The offset to start analysing.</param>
    Public Overrides Sub ReadData(ByVal value As Byte(), ByVal offset As Integer)
        ' The base reads the calendar entries first; the name area in the same slot is NameLength
        ' UTF-8 bytes followed by one flag byte.
        MyBase.ReadData(value, offset)
        Dim nameOffset As Integer = DataManager.Instance.SchedulerDimension.GetCalendarNameOffset
        ' WriteData stores 1 here when it writes a name, and 255 for an empty or default calendar
        ' while offline, which this check sends to the default name.
        Dim nameType As Byte = value(offset + nameOffset + NameLength)
        'The value is store into database and database store 'n' field for each calendar entry
        'The solid convention informs each calendar has a name by default. This name is defined as "Calendar @Index".
        'The value of @Index is the field value. If field value greater than 2 then nameType data will be set to 2. (Calendar 3).
        'In this case, name field is defined as default name.
        If (nameType > 2) Then
            'Default name
            Me.Name = GetDefaultName(Me.Index)
        Else
            ' For flag values 0 to 2 the 32 name bytes are copied out before being decoded.
            Dim nameBuffer As Byte() = New Byte(NameLength - 1) {}
            Array.Copy(value, offset + nameOffset, nameBuffer, 0, NameLength)

            ' If IsValidBinaryName rejects the bytes, Name keeps whatever value it had before this
            ' call.
            If (IsValidBinaryName(nameBuffer)) Then
                ' NUL padding is stripped, so "Boiler" followed by 26 zero bytes reads back as
                ' "Boiler".
                Name = Encoding.UTF8.GetString(nameBuffer).Trim(Chr(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes data into specific offset of specific byte array.
    ''' </summary>
    ''' <param name="value">The byte array.</param>
    ''' <param name="offset">The offset to start writing.</param>
    Public Overrides Sub WriteData(ByRef value As Byte(), ByVal offset As Integer)
        ' Same slot-relative name offset that ReadData uses, so a round trip lands on the same
        ' bytes.
        Dim nameOffset As Integer = DataManager.Instance.SchedulerDimension.GetCalendarNameOffset
        'check if acntn and name fields is to be filled with 255
        If IsDataNull() OrElse IsEmpty() Then
            ' Only the flag byte is written in this branch; the base data and the 32 name bytes
            ' keep what the buffer already held, such as the 255 fill from the collection's
            ' GetBuffer.
            value(offset + nameOffset + NameLength) = GetVisibleByte()
        Else
            'Name
            MyBase.WriteData(value, offset)
            'default ipp convention
            Dim arrayBuffer As Byte() = Tool.Array.GetArrayInitializedByValue(Of Byte)(NameLength, 0)
            ' Both limits apply: at most 32 characters, then at most 32 bytes ending on a whole
            ' character. For example, 20 two-byte characters encode to 40 bytes, and only 32 are
            ' kept. A shorter name is zero-padded.
            Dim temp As String = Name.Substring(0, Math.Min(NameLength, Name.Length))
            Dim nameBytes As Byte() = Encoding.UTF8.GetBytes(temp)
            Dim copyLength As Integer = Tool.Convert.GetUtf8CutLength(nameBytes, NameLength)
            Array.Copy(nameBytes, 0, arrayBuffer, 0, copyLength)
            ' The whole 32-byte buffer is copied, so bytes past the new name are zeroed and
            ' nothing is left over from a longer earlier name.
            Array.Copy(arrayBuffer, 0, value, offset + nameOffset, arrayBuffer.Length)
            ' Flag 1 marks a stored name; ReadData decodes the name bytes for any flag from 0 to
            ' 2.
            value(offset + nameOffset + NameLength) = CType(1, Byte)
        End If
    End Sub

    ''' <summary>
    ''' Only while the device is online and an online operation is running does the flag come from
    ''' the data manager for this index; every other case yields 255, which ReadData turns into the
    ''' default name.
    ''' </summary>
    Private Function GetVisibleByte() As Byte
        If DataManager.Instance.IsDeviceOnline(False) AndAlso DataManager.Instance.OnlineOperation Then
            If TypeOf DataManager.Instance Is BacnetIPDataManager Then
                Return CType(DataManager.Instance, BacnetIPDataManager).GetCalendarVisibleByte(Me.Index)
            ElseIf TypeOf DataManager.Instance Is BacnetIPObjectCreator Then
                Return CType(DataManager.Instance, BacnetIPObjectCreator).GetCalendarVisibleByte(Me.Index)
            Else
                Return CType(255, Byte)
            End If
        Else
            Return CType(255, Byte)
        End If
    End Function

    ''' <summary>
    ''' A renamed calendar never counts as null, even with no entries, so this half of WriteData's
    ''' test keeps its name; with the default name the base rule decides.
    ''' </summary>
    Protected Overrides Function IsDataNull() As Boolean
        If Not Name.Equals(GetDefaultName(Index)) Then
            'name file has been modified by user
            Return False
        End If
        Return MyBase.IsDataNull()
    End Function

    ''' <summary>
    ''' The object is stored even when it is Nothing; with Nothing or loadData False, the local name
    ''' and entries are left unchanged.
    ''' </summary>
    Friend Sub SetObject(bacnetObject As Network.Data.Bacnet.Calendar, loadData As Boolean)
        Me.m_BacnetObject = bacnetObject
        If Me.m_BacnetObject Is Nothing Then Return
        If loadData Then
            Me.Name = Me.m_BacnetObject.Name
            ' Entries are rebuilt from the device date list rather than merged, so local entries
            ' not on the device are dropped.
            Me.CalendarEntries.Clear()
            For Each entry As Network.Data.Bacnet.CalendarEntry In Me.m_BacnetObject.DateList
                Me.CalendarEntries.Add(New BacnetIPCalendarEntry(entry))
            Next

            ' Must follow the rebuild because names are assigned to the fresh entries by position.
            ReadCalendarEntryNames()

        End If
    End Sub
    ''' <summary>
    ''' Saves the modified BacnetObject.
    ''' </summary>
    Friend Sub Save()

        If (Me.m_BacnetObject Is Nothing) Then
            ' The message counts from one, so the calendar at index 0 is reported as "Calendar 1".
            Throw New InvalidOperationException(String.Format("Calendar {0} is missing from device", Index + 1))
        End If
        Me.m_BacnetObject.Name = Me.Name
        ' The name goes both to the object and to its object-name property value.
        Me.m_BacnetObject.ObjectNameProperty.Value = Me.Name

        ' The device date list is replaced wholesale with the local entries, so entries deleted
        ' locally vanish from the device list.
        Me.m_BacnetObject.DateList.Clear()
        Me.m_BacnetObject.DateList.AddRange(Me.CalendarEntries.ToArray())

        Me.m_BacnetObject.DateListProperty.Save(True)

        ' Names are written after the date list so that their positions match the list just saved;
        ' a failure inside is swallowed, so Save does not report it.
        WriteCalendarEntryNames()

    End Sub

#End Region

#Region "GetDeviceXml"
    ''' <summary>
    ''' Builds a Root element holding a DateList and, when there are entries, a DateListName list in
    ''' the same order.
    ''' </summary>
    Private Function WriteBacnetIPCalendarXml() As String
        Dim strDeviceXml As String

        Dim doc As XmlDocument = New XmlDocument()
        Dim root As XmlElement = doc.CreateElement("Root")

        doc.AppendChild(root)

        ' Errors while building nodes are printed to the console, and the partly built document is
        ' still serialized and returned.
        Try
            'Write special events
            WriteSpecialEventXmlNodes(root, Me)
            WriteSpecialEventNamesXmlNodes(root, GetCalendarEntryNames())
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try


        Using sw As StringWriter = New StringWriter()
            Using writer As XmlTextWriter = New XmlTextWriter(sw)
                writer.Formatting = Formatting.Indented
                doc.WriteTo(writer)
                strDeviceXml = sw.ToString()
            End Using
        End Using

        Return strDeviceXml

    End Function


    Private Sub WriteSpecialEventXmlNodes(ByVal rootNode As System.Xml.XmlNode, ByVal obj As BacnetIPCalendar)
        Dim dateListNode As System.Xml.XmlElement = Tool.Text.AddXmlNode(rootNode, "DateList", Nothing)
        For Each bacnetIpDateInfo As CalendarEntry In obj.CalendarEntries
            Dim dateNode As System.Xml.XmlElement = Tool.Text.AddXmlNode(dateListNode, "CalendarEntry", Nothing)

            ' Select Case True takes the first of Date, DateRange and WeekNDay that is set; an
            ' entry with none of them still gets an empty CalendarEntry node.
            Select Case True
                Case Not bacnetIpDateInfo.Date Is Nothing
                    Tool.Text.AddXmlNode(dateNode, "Date", DateInfo.GetDeviceFormatDateText(bacnetIpDateInfo.Date))
                Case Not bacnetIpDateInfo.DateRange Is Nothing
                    DateRange.WriteDeviceFormatDateRangeXmlNode(bacnetIpDateInfo.DateRange, dateNode, "DateRange")

                Case Not bacnetIpDateInfo.WeekNDay Is Nothing
                    bacnetIpDateInfo.WeekNDay = bacnetIpDateInfo.WeekNDay
                    ' The month and day-of-week texts are cut to three characters after "Any"
                    ' becomes "***", which already has three; the week text is kept whole.
                    Tool.Text.AddXmlNode(dateNode, "WeekNday", String.Format("{0},{1},{2}", Me.GetAnyDeviceFormatText(bacnetIpDateInfo.WeekAndDay.Month.ToString()).Substring(0, 3), Me.GetAnyDeviceFormatText(bacnetIpDateInfo.WeekAndDay.Week.ToString()), Me.GetAnyDeviceFormatText(bacnetIpDateInfo.WeekAndDay.DayOfWeek.ToString()).Substring(0, 3)))

            End Select


        Next
    End Sub

    ''' <summary>
    ''' Only the exact text "Any" is mapped; every other value passes through unchanged.
    ''' </summary>
    Private Function GetAnyDeviceFormatText(ByVal value As String) As String
        If value = "Any" Then
            Return "***"
        End If

        Return value

    End Function

#End Region

#Region "GetDeviceJson"
    ''' <summary>
    ''' Produces an object with a single "date-list" property.
    ''' </summary>
    Public Function ToJson() As String
        Dim it As JObject = New JObject()
        Me.WriteToJsonNode(it)
        Return it.ToString()
    End Function

    Public Sub WriteToJsonNode(ByVal node As JObject)
        Me.WriteSpecialEventsJsonNode(node)


    End Sub


    Private Sub WriteSpecialEventsJsonNode(ByVal calendarValueNode As JObject)
        Dim node As JObject = New JObject()
        Dim objectProperty As JProperty = New JProperty("date-list", node)

        ' Entries are keyed 1, 2, 3 in list order, so the keys follow position rather than any
        ' stored identifier.
        Dim entryIndex As Integer = 1
        For Each bacnetIpDateInfo As CalendarEntry In Me.CalendarEntries
            Dim specialEventNode As JObject = New JObject()
            ' The property is added even when no case below matches, leaving an empty object under
            ' that key.
            Dim [property] As JProperty = New JProperty(entryIndex, specialEventNode)

            Select Case True
                Case Not bacnetIpDateInfo.Date Is Nothing
                    specialEventNode.Add(New JProperty("type", "Date"))
                    specialEventNode.Add(New JProperty("name", bacnetIpDateInfo.Name))
                    Dim dateNode As JObject = New JObject()
                    DateInfo.WriteDeviceFormatDateJsonNode(dateNode, bacnetIpDateInfo.Date)
                    specialEventNode.Add(New JProperty("date", dateNode))

                Case Not bacnetIpDateInfo.DateRange Is Nothing
                    specialEventNode.Add(New JProperty("type", "DateRange"))
                    specialEventNode.Add(New JProperty("name", bacnetIpDateInfo.Name))
                    Dim dateRangeNode As JObject = New JObject()
                    DateRange.WriteDeviceFormatDateRangeJsonNode(dateRangeNode, bacnetIpDateInfo.DateRange)
                    specialEventNode.Add(New JProperty("date-range", dateRangeNode))

                Case Not bacnetIpDateInfo.WeekNDay Is Nothing
                    specialEventNode.Add(New JProperty("type", "WeekAndDay"))
                    specialEventNode.Add(New JProperty("name", bacnetIpDateInfo.Name))
                    Dim weekAndDayNode As JObject = New JObject()
                    WeekAndDayInfo.WriteDeviceFormatWeekAndDayJsonNode(weekAndDayNode, bacnetIpDateInfo.WeekNDay)
                    specialEventNode.Add(New JProperty("week-and-day", weekAndDayNode))

            End Select

            node.Add([property])
            entryIndex += 1
        Next
        ' The "date-list" property is added even with no entries, as an empty object.
        calendarValueNode.Add(objectProperty)

    End Sub

#End Region

#Region "Calendar Name"
    Private Sub ReadCalendarEntryNames()
        ' The service comes from the device that owns the attached object, so SetObject must
        ' already have set a non-null object.
        Dim service As Network.Data.Bacnet.Services.IBacnetService = DirectCast(Me.m_BacnetObject.Device, Network.Data.INetworkObject).GetService(Of Network.Data.Bacnet.Services.IBacnetService)()
        Dim values As ObjectPropertyCollection(Of String) = Nothing
        Try
            values = CType(service.ReadObjectProperty(Me.m_BacnetObject.ObjectIdentifier, CType(CalendarEntryNamesIdentifier, PropertyIdentifier), GetType(ObjectPropertyCollection(Of String))), ObjectPropertyCollection(Of String))
        Catch ex As Exception
            ' Any read failure leaves the entry names as they were built from the date list.
            Return
        End Try

        SetCalendarEntryNames(values)
    End Sub

    Private Sub WriteCalendarEntryNames()
        Dim service As Network.Data.Bacnet.Services.IBacnetService = DirectCast(Me.m_BacnetObject.Device, Network.Data.INetworkObject).GetService(Of Network.Data.Bacnet.Services.IBacnetService)()
        Try
            service.WriteObjectProperty(Me.m_BacnetObject.ObjectIdentifier, CType(CalendarEntryNamesIdentifier, PropertyIdentifier), GetCalendarEntryNames())
        Catch ex As Exception
            ' Write failures are ignored, so callers cannot tell whether the names reached the
            ' device.
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Names are collected in entry order; each entry is cast to BacnetIPCalendarEntry by the loop.
    ''' </summary>
    Private Function GetCalendarEntryNames() As ObjectPropertyCollection(Of String)

        Dim values As ObjectPropertyCollection(Of String) = New ObjectPropertyCollection(Of String)()
        For Each ipCalendarEntry As BacnetIPCalendarEntry In Me.CalendarEntries
            values.Add(ipCalendarEntry.Name)
        Next
        Return values

    End Function

    Private Sub SetCalendarEntryNames(value As ObjectPropertyCollection(Of String))
        If value Is Nothing OrElse value.Count = 0 Then Return
        ' Only the overlapping count is applied: 3 names for 5 entries set the first 3, and 5
        ' names for 3 entries ignore the last 2.
        For entryIndex As Integer = 0 To Math.Min(value.Count, Me.CalendarEntries.Count) - 1
            DirectCast(Me.CalendarEntries(entryIndex), BacnetIPCalendarEntry).Name = value(entryIndex)
        Next
    End Sub


    Private Sub WriteSpecialEventNamesXmlNodes(ByVal node As XmlNode, ByVal values As ObjectPropertyCollection(Of String))
        ' No DateListName element is written when there are no entries.
        If values Is Nothing OrElse values.Count = 0 Then Return
        Dim dateListNameNode As XmlElement = Tool.Text.AddXmlNode(node, "DateListName", Nothing)
        For Each value As String In values
            Tool.Text.AddXmlNode(dateListNameNode, "CharacterString", value)
        Next
    End Sub
#End Region
#End Region

End Class
End Namespace
