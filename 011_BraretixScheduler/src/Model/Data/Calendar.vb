' Keeps a calendar as an ordered list of CalendarEntry records and converts it between three
' forms: a fixed-size binary block of consecutive 9-byte entry slots, an XML element, and a pair
' of CRC32 checksums over both. Binary reads fill the list from the block and set FlashLoaded. XML
' reads fill it from the element and set DatabaseLoaded. Both clear the list first, so each load
' replaces the entries rather than merging them. Sizes and entry caps come from
' DataManager.Instance.SchedulerDimension at call time, and day-selection and date-status queries
' combine the answers of the individual entries.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.UI.Enums
Imports NLog
Imports System.Text
Imports Infragistics.Win.UltraWinSchedule

Namespace Model.Data
    <Model.Enums.Type(GetType(Bacnet.BacnetCalendar), GetType(Lon.LonCalendar), GetType(IP.BacnetIPCalendar))>
    Public MustInherit Class Calendar
        Implements ISchedulerBinaryObject

        ''' <summary>
        ''' Raised only from OnPropertyChanging, and only when RunTime.OnPropertyChanging accepts
        ''' the change.
        ''' </summary>
        Public Event PropertyChanged(ByVal sender As Object, ByVal e As Events.PropertyChangedArgs)

        ''' <summary>
        ''' Used as the XML root element name by ToXml and LoadXml and as the prefix of default
        ''' names.
        ''' </summary>
        Friend Const CalendarKey As String = "Calendar"

        Protected Property Logger As Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Model)

        Dim m_Offset As Integer
        Private m_CalendarEntries As New List(Of CalendarEntry)


        ''' <summary>
        ''' The block size is the same for every calendar. WriteData writes up to
        ''' MaxNumberOfCalendarEntries slots of 9 bytes from the given offset, so GetBuffer needs
        ''' this length to cover that many slots.
        ''' </summary>
        Public ReadOnly Property Length As Integer Implements IBinaryData.Length
            Get
                Return DataManager.Instance.SchedulerDimension.CalendarLength
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list, so callers that add or remove entries change this calendar
        ''' directly, and no PropertyChanged is raised for those changes.
        ''' </summary>
        Public ReadOnly Property CalendarEntries As List(Of CalendarEntry)
            Get
                Return Me.m_CalendarEntries
            End Get
        End Property


        Dim m_Index As Integer
        ''' <summary>
        ''' Zero-based position of the calendar; it is set in the constructor, and ReadXml sets it
        ''' only while it is still negative.
        ''' </summary>
        Public Property Index As Integer Implements ISchedulerBinaryObject.Index
            Get
                Return Me.m_Index
            End Get
            Protected Set(value As Integer)
                Me.m_Index = value
            End Set
        End Property
        Dim m_DatabaseLoaded As Boolean = False
        Dim m_FlashLoaded As Boolean = False
        Dim m_Modified As Boolean = False

        ''' <summary>
        ''' Index is set before Name because the default name is derived from it.
        ''' </summary>
        Public Sub New(index As Integer)
            Me.Index = index
            Me.Name = GetDefaultName(Me.Index)
        End Sub

        ''' <summary>
        ''' Example: index 0 gives "Calendar 1", index 4 gives "Calendar 5".
        ''' </summary>
        Protected Function GetDefaultName(index As Integer) As String
            Return (String.Format("{0} {1}", CalendarKey, index + 1))
        End Function

        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            ' The buffer starts filled with 0xFF, so slots that WriteData skips and any bytes past
            ' the last entry stay at 0xFF; through CalendarEntry.BinaryToEnum a 0xFF type byte
            ' reads as Unconfigure.
            Dim buffer As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Me.Length, &HFF)

            WriteData(buffer, 0)
            Return buffer
        End Function

        Public Overridable Sub ReadData(ByVal value() As Byte, ByVal offset As Integer) Implements IBinaryData.ReadData
            Me.CalendarEntries.Clear()

            ' Entry slots are packed back to back: with offset 0 the first entry is read at byte
            ' 0, the second at 9 and the third at 18.
            Dim loopedOffset = offset
            For counter = 0 To DataManager.Instance.SchedulerDimension.MaxNumberOfCalendarEntries - 1
                Dim entry = DataManager.Instance.GetObjectInstance(Of CalendarEntry)(value, loopedOffset)

                'Checks whether data is valid
                If Not entry.IsValidData Then
                    Exit For
                End If

                Me.CalendarEntries.Add(entry)
                ' Binary data carries no entry names, so entries are named by their one-based
                ' position, e.g. "Item1", "Item2".
                entry.Name = "Item" & (counter + 1)
                loopedOffset += CalendarEntry.BinaryArrayLength
            Next counter

            ' Marks the content as coming from the binary source; this is set even when no entry
            ' was read.
            FlashLoaded = True
        End Sub
        ''' <summary>
        ''' Writes only entry slots. Bytes of invalid entries and of unused slots are left as the
        ''' caller supplied them, and GetBuffer supplies them as 0xFF.
        ''' </summary>
        Public Overridable Sub WriteData(ByRef Value() As Byte, ByVal Offset As Integer) Implements IBinaryData.WriteData
            Dim loopedOffset = Offset
            Dim Counter As Integer = 0

            For Each entry In Me.CalendarEntries
                If entry.IsValidData Then
                    entry.WriteData(Value, loopedOffset)
                End If
                ' The offset advances even for an invalid entry, so each list position keeps its
                ' own slot. Because ReadData stops at the first invalid slot, entries listed after
                ' an invalid one are not read back.
                loopedOffset += CalendarEntry.BinaryArrayLength
                Counter += 1
                ' Entries beyond MaxNumberOfCalendarEntries are not written, so the binary form
                ' can hold fewer entries than XML, which is capped by
                ' MaxLimitNumberOfCalendarEntries.
                If (Counter >= DataManager.Instance.SchedulerDimension.MaxNumberOfCalendarEntries) Then
                    Exit For
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns True for a missing or empty list and for a list in which every entry fails
        ''' IsValidData; one valid entry is enough to return False.
        ''' </summary>
        Protected Overridable Function IsDataNull() As Boolean
            If Me.CalendarEntries Is Nothing OrElse (Me.CalendarEntries.Count = 0) Then
                Return True
            End If

            For Each entry In Me.CalendarEntries
                If entry.IsValidData Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Checks the validity of the calendar : at least
        ''' one calendar entry should be present otherwise calendar is not ok.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ContainsValidCalendarEntry() As Boolean
            Return Not (Me.IsDataNull)
        End Function

        ''' <summary>
        ''' The block fits when the array holds at least Length bytes starting at offset; e.g. with
        ''' Length 100 and offset 20 the array needs 120 bytes or more.
        ''' </summary>
        Protected Function IsArrayCompatible(ByVal value() As Byte, ByVal offset As Integer) As Boolean
            Return (value IsNot Nothing _
                AndAlso (Not value.Length < (Me.Length + offset)))
        End Function

        ''' <summary>
        ''' Checks only that the list exists; whether the entries are valid is judged by IsDataNull
        ''' and ContainsValidCalendarEntry.
        ''' </summary>
        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            Return Me.m_CalendarEntries IsNot Nothing
        End Function

        ''' <summary>
        ''' The interface form writes no Date or Version attributes and leaves Version unchanged.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            WriteXml(writer, name, False)
        End Sub
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String, ByVal withVersion As Boolean)
            writer.WriteStartElement(name)
            ' A versioned write increments Version before writing it, so each versioned export
            ' carries the next number; the Date attribute is UTC, formatted in the invariant
            ' culture.
            If withVersion Then
                Text.WriteXmlAttribute(writer, "Date", Date.UtcNow.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))

                Me.Version += 1

                Text.WriteXmlAttribute(writer, "Version", Me.Version)
            End If
            Text.WriteXmlAttribute(writer, "Name", Me.Name)
            Text.WriteXmlAttribute(writer, "Index", Me.Index)
            ' IsEmpty is true only when the list has no entries at all, counting invalid ones.
            Text.WriteXmlAttribute(writer, "IsEmpty", Me.IsEmpty)

            ' The ReferredBy attribute is written only when the list is set, because
            ' ReferredByStringRepresentation iterates it.
            If ReferredBy Is Nothing = False Then
                Text.WriteXmlAttribute(writer, "ReferredBy", Me.ReferredByStringRepresentation)
            End If
            writer.WriteStartElement("CalendarEntries")
            For Each entry In Me.CalendarEntries
                ' Invalid entries are left out of the XML, so an XML round trip can drop entries
                ' that a binary round trip keeps in their slots.
                If entry.IsValidData Then
                    entry.WriteXml(writer, "CalendarEntry")
                End If
            Next
            writer.WriteEndElement()
            writer.WriteEndElement()
        End Sub

        Public Sub ReadXml(ByVal root As System.Xml.XmlElement) Implements IBinaryData.ReadXml
            Try
                Me.Logger.Trace("Tries to read version from Xml element.")

                ' Math.Max keeps the higher of the current and stored versions, so loading older
                ' XML never lowers Version; a missing or unconvertible attribute is logged and
                ' Version stays as it was.
                Me.Version = Math.Max(Me.Version, System.Convert.ToInt64(Text.ReadXmlAttribute(root, "Version")))
            Catch ex As Exception
                Me.Logger.Trace(String.Format("Error found while reading version from Xml element."), ex)
            End Try

            ' A negative index means none has been assigned yet, and a calendar that already has
            ' an index keeps it whatever the XML says.
            If Me.Index < 0 Then
                Me.Index = System.Convert.ToInt64(Text.ReadXmlAttribute(root, "Index"))
            End If

            Me.Logger.Trace("Reads calendar's name from Xml element.")

            ' The current name is the fallback when the Name attribute is missing.
            Me.Name = Text.ReadXmlAttribute(root, "Name", Me.Name)

            Me.CalendarEntries.Clear()

            Dim xmlCalendarEntries As System.Xml.XmlNodeList = Me.GetCalendarEntries(root)

            If Me.Logger.IsTraceEnabled Then
                Me.Logger.Trace("Reads calendar's name from Xml element.")
            End If

            For Each xmlCalendarEntry As System.Xml.XmlElement In xmlCalendarEntries
                ' Elements beyond MaxLimitNumberOfCalendarEntries are ignored without an error, so
                ' the list read here never exceeds the limit that CheckError tests.
                If Me.CalendarEntries.Count >= DataManager.Instance.SchedulerDimension.MaxLimitNumberOfCalendarEntries Then Exit For

                ' The Any values only seed a new entry; its ReadXml then replaces the type and
                ' payload from the element.
                Dim entry As CalendarEntry = DataManager.Instance.GetObjectInstance(Of CalendarEntry)(StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any)
                entry.ReadXml(xmlCalendarEntry)

                Me.CalendarEntries.Add(entry)
            Next

            Me.DatabaseLoaded = True
        End Sub

        ''' <summary>
        ''' Accepts both "CalendarEntries" and the older "CalendarEntrys" element name, so XML with
        ''' either spelling loads; WriteXml always writes the first.
        ''' </summary>
        Private Function GetCalendarEntries(ByVal root As System.Xml.XmlElement) As System.Xml.XmlNodeList
            Dim CalendarEntriesElement As System.Xml.XmlElement = root.SelectSingleNode("CalendarEntries")
            'Calendar compatibility change
            If CalendarEntriesElement Is Nothing Then
                CalendarEntriesElement = root.SelectSingleNode("CalendarEntrys")
            End If
            Return CalendarEntriesElement.SelectNodes("CalendarEntry")
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function

        ''' <summary>
        ''' Only when RunTime.OnPropertyChanging accepts the change does this raise PropertyChanged
        ''' with the new value, the old value and the property name and return True; otherwise
        ''' nothing is raised and False is returned.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
            If RunTime.OnPropertyChanging(Of Calendar)(Me, reference, value, name) Then

                RaiseEvent PropertyChanged(Me, New Events.PropertyChangedArgs(Me, value, reference, name))
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns an XML representation of this object, with or without the version attribute, based
        ''' on the given parameter
        ''' </summary>
        ''' <param name="withVersion"></param>
        ''' <returns></returns>
        Public Function ToXml(ByVal withVersion As Boolean) As String Implements ISchedulerBinaryObject.ToXml
            Dim sb As New StringBuilder

            ' Disposing the writer at End Using flushes it, so the builder holds the complete XML
            ' only after the Using block.
            Using writer As System.Xml.XmlWriter = Text.GetXmlWriter(sb)
                Me.WriteXml(writer, Calendar.CalendarKey, withVersion)
            End Using

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Loads the object based on the xml parameter
        ''' </summary>
        ''' <param name="xml"></param>
        ''' <param name="withoutname"></param>
        ''' <param name="withException"></param>
        Public Sub LoadXml(ByVal xml As String, ByVal withoutname As Boolean, ByVal withException As Boolean) Implements ISchedulerBinaryObject.LoadXml
            ' readd the name (to overcome the renaming issue)
            Dim currentName As String = Me.Name
            ' A null or empty string resets the calendar through Clear instead of reading XML,
            ' leaving no entries and the default name.
            If Not String.IsNullOrEmpty(xml) Then
                Dim doc As New Xml.XmlDocument
                doc.LoadXml(xml)
                ReadXml(doc.SelectSingleNode(Calendar.CalendarKey))
            Else
                Clear()
            End If
            ' Restores the name captured before loading, so the XML can replace the content
            ' without renaming this calendar.
            If withoutname Then
                Me.Name = currentName
            End If
            ' When requested, the loaded content is validated and a ScheduleException reaches the
            ' caller.
            If withException Then
                Me.CheckError()
            End If
        End Sub

        Public Sub CheckError() Implements ISchedulerBinaryObject.CheckError
            ' The count can exceed the limit only through entries added outside ReadXml, which
            ' already stops at the limit.
            If (Me.CalendarEntries.Count() > DataManager.Instance.SchedulerDimension.MaxLimitNumberOfCalendarEntries) Then
                Throw New ScheduleException(String.Format("Maximum number of events ({0}) exceeded error", DataManager.Instance.SchedulerDimension.MaxLimitNumberOfCalendarEntries))
            End If

            For Each calEntry In Me.CalendarEntries
                calEntry.CheckError()
            Next
        End Sub
        ''' <summary>
        ''' Initializes the object.
        ''' </summary>
        Public Sub Clear() Implements ISchedulerBinaryObject.Clear
            ' Index, Version, the loaded flags and ReferredBy are kept; only the entries and the
            ' name are reset.
            Me.CalendarEntries.Clear()
            Me.Name = Me.GetDefaultName(Me.Index)
        End Sub

        Public Function IsDaySelected(ByVal day As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Dim result As Boolean = False
            ' A day counts as selected when at least one valid entry selects it; once one does,
            ' OrElse skips calling the remaining entries.
            For Each entry In Me.CalendarEntries
                If entry.IsValidData Then
                    result = (result OrElse entry.IsDaySelected(day))
                End If
            Next
            Return result
        End Function

        Public Sub CalculateCrc32(ByVal binaryValue() As Byte, ByVal xmlValue() As Byte, ByVal offset As Integer)
            ' The XML is taken without version so that computing checksums does not increment
            ' Version.
            Dim xmlSource As String = Me.ToXml(False)

            Me.BinaryCrc32 = Text.GetCrc32(Me.GetBuffer)
            Me.XmlCrc32 = Text.GetCrc32(Convert.ToByteArray(xmlSource))

            ' Both checksums are copied to the same offset in their target arrays, so a calendar's
            ' binary and XML checksums sit at matching positions; each array needs room from that
            ' offset.
            System.Array.Copy(Me.BinaryCrc32, 0, binaryValue, offset, Me.BinaryCrc32.Length)
            System.Array.Copy(Me.XmlCrc32, 0, xmlValue, offset, Me.XmlCrc32.Length)
        End Sub

        ''' <summary>
        ''' Entry statuses are OR-ed as flags and the strongest wins in the order DateActivate,
        ''' DateInactivate, DateExpired; e.g. one expired entry and one active entry give
        ''' DateActivate. When none of these is set DateInvalid is returned, while a calendar with
        ''' no entries returns NoError.
        ''' </summary>
        Public Function GetDateStatus(ByVal day As Date) As ItemStats
            Dim result As ItemStats = ItemStats.NoError

            If Me.CalendarEntries.Count = 0 Then Return result

            For Each entry In Me.CalendarEntries
                result = (result Or entry.GetDateStatus(day))
            Next

            If (result And ItemStats.DateActivate) > 0 Then
                Return ItemStats.DateActivate
            End If

            If (result And ItemStats.DateInactivate) > 0 Then
                Return ItemStats.DateInactivate
            End If

            If (result And ItemStats.DateExpired) > 0 Then
                Return ItemStats.DateExpired
            End If

            Return ItemStats.DateInvalid
        End Function

        Public Overridable Function IsValidBinaryName(ByVal value() As Byte) As Boolean
            Return Text.IsValidName(value)
        End Function
        ''' <summary>
        ''' Gets a value indicating if the object does not have entry and only default data values.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            ' Counts all entries, valid or not, unlike IsDataNull, which ignores invalid ones.
            Return Me.CalendarEntries Is Nothing OrElse Me.CalendarEntries.Count = 0
        End Function
        Dim m_Version As Long

        Public Property Version() As Long
            Get
                Return Me.m_Version
            End Get
            Set(ByVal value As Long)
                Me.m_Version = value
            End Set
        End Property

        Dim m_Name As String
        Public Property Name() As String
            Get
                Return Me.m_Name
            End Get
            Set(ByVal value As String)
                ' The setter passes the old and new value to OnPropertyChanging rather than
                ' assigning m_Name here.
                Me.OnPropertyChanging(Me.m_Name, value, "Name")
            End Set
        End Property

        ''' <summary>
        ''' Set to True by ReadXml; FlashLoaded is set only by ReadData through its protected
        ''' setter.
        ''' </summary>
        Public Property DatabaseLoaded As Boolean
            Get
                Return Me.m_DatabaseLoaded
            End Get
            Set(value As Boolean)
                Me.m_DatabaseLoaded = value
            End Set
        End Property

        Public Property FlashLoaded As Boolean
            Get
                Return Me.m_FlashLoaded
            End Get
            Protected Set(value As Boolean)
                Me.m_FlashLoaded = value
            End Set
        End Property

        Public Property Modified As Boolean
            Get
                Return Me.m_Modified
            End Get
            Set(value As Boolean)
                Me.m_Modified = value
            End Set
        End Property

        Dim m_BinaryCrc32 As Byte()
        ''' <summary>
        ''' Filled by CalculateCrc32 together with XmlCrc32, and Nothing before the first call.
        ''' </summary>
        Public Property BinaryCrc32 As Byte() Implements ISchedulerBinaryObject.BinaryCrc32
            Get
                Return Me.m_BinaryCrc32
            End Get
            Protected Set(value As Byte())
                Me.m_BinaryCrc32 = value
            End Set
        End Property

        Dim m_XmlCrc32 As Byte()
        Public Property XmlCrc32 As Byte() Implements ISchedulerBinaryObject.XmlCrc32
            Get
                Return Me.m_XmlCrc32
            End Get
            Protected Set(value As Byte())
                Me.m_XmlCrc32 = value
            End Set
        End Property

        Public ReadOnly Property ObjectType As ControlType Implements ISchedulerBinaryObject.ObjectType
            Get
                Return ControlType.CalendarType
            End Get
        End Property

        Dim m_ReferredBy As List(Of Schedule)

        ''Schedules referring to this calendar.
        Public Property ReferredBy As List(Of Schedule)
            Get
                Return Me.m_ReferredBy
            End Get
            Set(value As List(Of Schedule))
                Me.m_ReferredBy = value
            End Set
        End Property

        '// displays the referred schedules as string.
        Public ReadOnly Property ReferredByStringRepresentation As String
            Get
                ' Example: schedules with Index 0 and 2 give "Schedule1|Schedule3", and an empty
                ' list gives an empty string.
                Dim result As String = String.Empty

                For Each referrer In Me.ReferredBy
                    If (String.IsNullOrEmpty(result) = False) Then
                        result &= "|"
                    End If

                    result &= "Schedule" & (referrer.Index + 1)
                Next

                Return result
            End Get
        End Property
    End Class
End Namespace
