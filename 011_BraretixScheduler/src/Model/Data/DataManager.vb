' Holds one scheduler data set of calendars and schedules, and moves it between byte images laid
' out like the device flash, binary files, XML files and strings, and the device itself. In a full
' image, calendars sit at CalendarsFlashOffset and schedules at SchedulesFlashOffset, and
' unwritten bytes stay 255. Calendars and Schedules are Shared, so every DataManager instance
' reads, writes, clears and checks the same two collections. Subclasses supply device I/O, the
' online check and object construction through the MustOverride members. DateFormat and
' SelectedDataObject changes go through OnPropertyChanging, which raises PropertyChanged, and
' changes to a few schedule properties are forwarded through the same event.
Imports System.IO
Imports System.Xml

Namespace Model.Data
    Public MustInherit Class DataManager
        Implements IDisposable, IDataCreator

        ''' <summary>
        ''' Little-endian byte order for binary data.
        ''' </summary>
        Public Const BinaryMode As Braretix.[Shared].Tools.Endianness = Braretix.[Shared].Tools.Endianness.LittleEndian
        ''' <summary>
        ''' Priority bounds; PriorityHigh is the smaller number.
        ''' </summary>
        Public Const PriorityHigh As Integer = 1
        Public Const PriorityLow As Integer = 16
        Public Const DefaultEnumerationTypeName As String = "Occupancy"
        Public Const BooleanTypeName As String = "Boolean"

        ''' <summary>
        ''' Shared by all instances and created once in the shared constructor, so data loaded
        ''' through one DataManager is seen by all of them.
        ''' </summary>
        Friend Shared m_Calendars As Calendars
        Friend Shared m_Schedules As Schedules
        ''' <summary>
        ''' Process-wide creator; ReadDataFromBinaryFile and ReadSchedulesFromBinaryFile take
        ''' dimensions from it, and Dispose clears its Device.
        ''' </summary>
        Private Shared m_Instance As IDataCreator
        Private m_Device As Braretix.Network.Data.IDevice
        Private m_SelectedDataObject As ISchedulerBinaryObject
        Private m_Disposed As Boolean
        ''' <summary>
        ''' Set by CalculateCrc32 from the whole binary range.
        ''' </summary>
        Private m_BinaryCrc32 As Byte()
        Private m_XmlCrc32 As Byte()
        Private m_DateFormat As String
        Private m_SpecialDayDate As DateTime
        Private m_SchedulerDimension As SchedulerDimension

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As Braretix.Scheduler.Model.Events.PropertyChangedArgs)

        Public MustOverride Function ReadBinaryArrayFromDevice(ByVal offset As Integer, ByVal length As Integer) As Byte() Implements IDataCreator.ReadBinaryArrayFromDevice
        Public MustOverride Sub WriteBinaryArrayToDevice(ByVal value As Byte(), ByVal offset As Integer) Implements IDataCreator.WriteBinaryArrayToDevice
        Public MustOverride Function GetAtributeNumericValueName() As String Implements IDataCreator.GetAtributeNumericValueName
        Public MustOverride Function IsDeviceOnline(ByVal fresh As Boolean) As Boolean Implements IDataCreator.IsDeviceOnline
        Friend MustOverride Function GetObjectInstance(Of T)(ByVal ParamArray args() As Object) As T Implements IDataCreator.GetObjectInstance

        ''' <summary>
        ''' Runs once, before the type is first used, so Logger and the shared collections exist
        ''' before any instance constructor runs.
        ''' </summary>
        Shared Sub New()
            Logger = NLog.LogManager.GetLogger(Braretix.Scheduler.Utils.LoggerNameProvider.Model)
            m_Calendars = New Calendars()
            m_Schedules = New Schedules()
        End Sub

        Protected Shared Property Logger As NLog.Logger

        Public Property SpecialDayDate() As DateTime Implements IDataCreator.SpecialDayDate
            Get
                Return m_SpecialDayDate
            End Get
            Set(ByVal value As DateTime)
                m_SpecialDayDate = value
            End Set
        End Property

        Public Property Device() As Braretix.Network.Data.IDevice Implements IDataCreator.Device
            Get
                Return m_Device
            End Get
            Set(ByVal value As Braretix.Network.Data.IDevice)
                m_Device = value
            End Set
        End Property

        Public Property XmlCrc32() As Byte()
            Get
                Return m_XmlCrc32
            End Get
            Protected Set(ByVal value As Byte())
                m_XmlCrc32 = value
            End Set
        End Property

        Public Property BinaryCrc32() As Byte()
            Get
                Return m_BinaryCrc32
            End Get
            Protected Set(ByVal value As Byte())
                m_BinaryCrc32 = value
            End Set
        End Property

        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

        Public Property SelectedDataObject() As ISchedulerBinaryObject
            Get
                Return m_SelectedDataObject
            End Get
            Set(ByVal value As ISchedulerBinaryObject)
                ' The setter does no assignment here. It passes the current field and the new
                ' value to OnPropertyChanging, which raises PropertyChanged only when
                ' Tool.RunTime.OnPropertyChanging returns True.
                OnPropertyChanging(m_SelectedDataObject, value, "SelectedDataObject")
            End Set
        End Property

        Public Property SchedulerDimension() As SchedulerDimension Implements IDataCreator.SchedulerDimension
            Get
                Return m_SchedulerDimension
            End Get
            Set(ByVal value As SchedulerDimension)
                m_SchedulerDimension = value
            End Set
        End Property

        ''' <summary>
        ''' Shared across the process and set from outside this class.
        ''' </summary>
        Friend Shared Property Instance() As IDataCreator
            Get
                Return m_Instance
            End Get
            Set(ByVal value As IDataCreator)
                m_Instance = value
            End Set
        End Property

        Public ReadOnly Property Calendars() As Calendars Implements IDataCreator.Calendars
            Get
                Return m_Calendars
            End Get
        End Property

        Public ReadOnly Property Schedules() As Schedules Implements IDataCreator.Schedules
            Get
                Return m_Schedules
            End Get
        End Property

        Public Property DateFormat() As String Implements IDataCreator.DateFormat
            Get
                Return m_DateFormat
            End Get
            Set(ByVal value As String)
                ' Goes through OnPropertyChanging like SelectedDataObject, so the constructor's
                ' assignment also passes through it.
                OnPropertyChanging(m_DateFormat, value, "DateFormat")
            End Set
        End Property

        Public ReadOnly Property OnlineOperation() As Boolean Implements IDataCreator.OnlineOperation
            Get
                ' Fixed True for every DataManager.
                Return True
            End Get
        End Property

        Protected Sub New(ByVal newDevice As Braretix.Network.Data.IDevice, ByVal newDateFormat As String)
            Device = newDevice
            DateFormat = newDateFormat
            ' Each new instance copies the application-wide special day date at construction time.
            SpecialDayDate = SchedulerApplication.SpecialDayDate
        End Sub

        ''' <summary>
        ''' FlashLoaded is set only after ReadData returns, so a read that throws leaves it
        ''' unchanged.
        ''' </summary>
        Friend Sub LoadSchedules(ByVal value As Byte(), ByVal offset As Integer)
            Me.Schedules.ReadData(value, offset)
            Me.Schedules.FlashLoaded = True
        End Sub

        Friend Sub LoadCalendars(ByVal value As Byte(), ByVal offset As Integer)
            Me.Calendars.ReadData(value, offset)
            Me.Calendars.FlashLoaded = True
        End Sub

        ''' <summary>
        ''' The buffer ends where the schedules end, so the calendar region must lie below that
        ''' point. With offsets 19914 and 20814, bytes 0 to 19913 remain 255.
        ''' </summary>
        Public Function GetFlashArray() As Byte()
            Dim buffer As Byte() = Braretix.Scheduler.Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.SchedulesFlashOffset + Me.SchedulerDimension.SchedulesLength, 255)
            WriteData(buffer, 0)
            Return buffer
        End Function

        ''' <summary>
        ''' offset is where the flash image starts inside value. Each region is read at its flash
        ''' offset plus that base. With offset 0 and SchedulesFlashOffset 20814, schedules are read
        ''' from byte 20814.
        ''' </summary>
        Public Sub ReadData(ByVal value As Byte(), ByVal offset As Integer)
            Me.Schedules.ReadData(value, Me.SchedulerDimension.SchedulesFlashOffset + offset)
            Me.Calendars.ReadData(value, Me.SchedulerDimension.CalendarsFlashOffset + offset)
        End Sub

        ''' <summary>
        ''' This is the write counterpart of ReadData and uses the same offset rule. GetFlashArray
        ''' calls it with 0.
        ''' </summary>
        Public Sub WriteData(ByRef value As Byte(), ByVal offset As Integer)
            Me.Schedules.WriteData(value, Me.SchedulerDimension.SchedulesFlashOffset + offset)
            Me.Calendars.WriteData(value, Me.SchedulerDimension.CalendarsFlashOffset + offset)
        End Sub

        ''' <summary>
        ''' Writes calendars alone, starting at byte 0 rather than at their flash offset. An empty
        ''' or Nothing filename does nothing.
        ''' </summary>
        Public Sub WriteCalendarsToBinaryFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                Dim buffer As Byte() = Braretix.Scheduler.Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.CalendarsLength, 255)
                Me.Calendars.WriteData(buffer, 0)
                SaveBinaryFile(filename, buffer)
            End If
        End Sub

        Public Sub WriteSchedulesToBinaryFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                ' Schedules also start at byte 0 here, which is not the layout
                ' ReadSchedulesFromBinaryFile reads from.
                Dim buffer As Byte() = Braretix.Scheduler.Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.SchedulesLength, 255)
                Me.Schedules.WriteData(buffer, 0)
                SaveBinaryFile(filename, buffer)
            End If
        End Sub

        Public Sub WriteDataToBinaryFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                ' Sized to whichever region ends later, so the buffer fits either layout order.
                ' Gaps between the regions stay 255.
                Dim buffer As Byte() = Braretix.Scheduler.Tool.Array.GetArrayInitializedByValue(Of Byte)(Math.Max(Me.SchedulerDimension.CalendarsFlashOffset + Me.SchedulerDimension.CalendarsLength, Me.SchedulerDimension.SchedulesFlashOffset + Me.SchedulerDimension.SchedulesLength), 255)
                Me.Calendars.WriteData(buffer, Me.SchedulerDimension.CalendarsFlashOffset)
                ' Schedules are written second, so any byte both regions touch ends up with
                ' schedule data.
                Me.Schedules.WriteData(buffer, Me.SchedulerDimension.SchedulesFlashOffset)
                SaveBinaryFile(filename, buffer)
            End If
        End Sub

        Public Sub SaveBinaryFile(ByVal filename As String, ByVal buffer As Byte())
            ' FileMode.Create replaces an existing file's contents.
            Dim stream As New FileStream(filename, FileMode.Create)
            stream.Write(buffer, 0, buffer.Length)
            stream.Close()
        End Sub

        ''' <summary>
        ''' data is parsed before anything is written, so malformed XML throws and no file is
        ''' created. The saved text is the XmlDocument form of data, not the string as given.
        ''' </summary>
        Public Sub SaveFile(ByVal filename As String, ByVal data As String)
            Dim document As New XmlDocument()
            document.LoadXml(data)
            document.Save(filename)
        End Sub

        ''' <summary>
        ''' Returns Nothing for a zero-length file; callers test for that. A missing file throws
        ''' from OpenRead.
        ''' </summary>
        Public Function OpenBinaryFile(ByVal filename As String) As Byte()
            Dim info As New FileInfo(filename)
            Using stream As FileStream = info.OpenRead()
                If stream.Length > 0 Then
                    ' Upper bound is Length - 1, so the array holds exactly Length bytes.
                    Dim data(CInt(stream.Length - 1)) As Byte
                    stream.Read(data, 0, CInt(stream.Length))
                    Return data
                Else
                    Return Nothing
                End If
            End Using
        End Function

        Public Sub WriteSchedulesToXmlFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                ' ReadSchedulesFromXmlFile looks for a root element named Schedules in the file it
                ' reads.
                Dim document As New XmlDocument()
                document.LoadXml(Me.Schedules.ToXml())
                document.Save(filename)
            End If
        End Sub

        Public Sub WriteDataToXmlFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                Dim document As New XmlDocument()
                document.LoadXml(DataToXml())
                document.Save(filename)
            End If
        End Sub

        ''' <summary>
        ''' Expects the Scheduler/Calendars and Scheduler/Schedules layout that WriteXml produces. A
        ''' missing child element passes Nothing to ReadXml.
        ''' </summary>
        Public Sub LoadXml(ByVal xml As String)
            Dim document As New XmlDocument()
            document.LoadXml(xml)
            Me.Calendars.ReadXml(CType(document.SelectSingleNode("Scheduler/Calendars"), XmlElement))
            Me.Schedules.ReadXml(CType(document.SelectSingleNode("Scheduler/Schedules"), XmlElement))
        End Sub

        Public Function DataToXml() As String
            Dim builder As New System.Text.StringBuilder()
            ' The writer is closed at End Using before builder is read, so output it still holds
            ' in its buffer reaches the string.
            Using writer As XmlWriter = Braretix.Scheduler.Tool.Text.GetXmlWriter(builder)
                WriteXml(writer, "Scheduler")
            End Using
            Return builder.ToString()
        End Function

        Public Sub WriteXml(ByVal writer As XmlWriter, ByVal name As String)
            writer.WriteStartElement(name)
            ' Stamped with the current UTC time, so two exports of unchanged data differ in this
            ' attribute.
            Braretix.Scheduler.Tool.Text.WriteXmlAttribute(writer, "Date", DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss"))
            Me.Calendars.WriteXml(writer, "Calendars")
            Me.Schedules.WriteXml(writer, "Schedules")
            writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' An empty filename returns silently, but a named file that does not exist throws.
        ''' </summary>
        Public Sub ReadDataFromXmlFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                If Not File.Exists(filename) Then
                    Throw New Exception(String.Format("The file {0} does not exist", filename))
                End If
                Dim document As New XmlDocument()
                document.Load(filename)
                Me.Calendars.ReadXml(CType(document.SelectSingleNode("Scheduler/Calendars"), XmlElement))
                Me.Schedules.ReadXml(CType(document.SelectSingleNode("Scheduler/Schedules"), XmlElement))
            End If
        End Sub

        Public Sub ReadSchedulesFromXmlFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                If Not File.Exists(filename) Then
                    Throw New Exception(String.Format("The file {0} does not exist", filename))
                End If
                Dim document As New XmlDocument()
                document.Load(filename)
                Me.Schedules.ReadXml(CType(document.SelectSingleNode("Schedules"), XmlElement))
            End If
        End Sub

        Public Sub ReadDataFromBinaryFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                If Not File.Exists(filename) Then
                    Throw New Exception(String.Format("The file {0} does not exist", filename))
                End If
                Dim buffer As Byte() = OpenBinaryFile(filename)
                ' The file must reach at least the end of the schedules region. Shorter or empty
                ' files load nothing, without an error. The length bound comes from Instance,
                ' while the offsets below come from this object's dimension.
                If buffer IsNot Nothing AndAlso buffer.Length >= Instance.SchedulerDimension.SchedulesFlashOffset + Instance.SchedulerDimension.SchedulesLength Then
                    ' Calendars are loaded first, then schedules, and each marks its collection
                    ' FlashLoaded.
                    LoadCalendars(buffer, Me.SchedulerDimension.CalendarsFlashOffset)
                    LoadSchedules(buffer, Me.SchedulerDimension.SchedulesFlashOffset)
                End If
            End If
        End Sub

        Public Sub ReadSchedulesFromBinaryFile(ByVal filename As String)
            If Not String.IsNullOrEmpty(filename) Then
                If Not File.Exists(filename) Then
                    Throw New Exception(String.Format("The file {0} does not exist", filename))
                End If
                Dim data As Byte() = OpenBinaryFile(filename)
                If data IsNot Nothing Then
                    ' Reads schedules at their full-image offset, so the file is treated as a
                    ' whole flash image.
                    LoadSchedules(data, Instance.SchedulerDimension.SchedulesFlashOffset)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The device data is the flash image from CalendarsFlashOffset on: calendars start at 0 and
        ''' schedules at SchedulesFlashOffset - CalendarsFlashOffset, 900 with offsets 19914 and 20814.
        ''' </summary>
        Public Sub ReadDataFromDevice(ByVal value As Byte())
            Me.Calendars.ReadData(value, 0)
            Me.Schedules.ReadData(value, Me.SchedulerDimension.SchedulesFlashOffset - Me.SchedulerDimension.CalendarsFlashOffset)
        End Sub

        ''' <summary>
        ''' Only Schedule values are wired, and any other value is ignored. Each AddHandler adds one
        ''' more subscription, so calls must be paired with RemoveScheduleHandler to avoid
        ''' forwarding the same change twice.
        ''' </summary>
        Private Sub AddScheduleHandler(ByVal value As Object)
            If TypeOf value Is Schedule Then
                AddHandler DirectCast(value, Schedule).PropertyChanged, AddressOf Schedule_PropertyChanged
            End If
        End Sub

        Private Sub RemoveScheduleHandler(ByVal value As Object)
            If TypeOf value Is Schedule Then
                RemoveHandler DirectCast(value, Schedule).PropertyChanged, AddressOf Schedule_PropertyChanged
            End If
        End Sub

        ''' <summary>
        ''' Checks every schedule, then every calendar, and stops at the first CheckError that
        ''' throws. item keeps the element being checked, so the error names it by its 1-based
        ''' number: Index 4 is reported as "Schedule 5". When no element has been reached yet, the
        ''' original exception is logged and rethrown.
        ''' </summary>
        Public Sub ChecksErrorInDatabase()
            Dim item As ISchedulerBinaryObject = Nothing
            Try
                For Each item In Me.Schedules.Values
                    item.CheckError()
                Next
            Catch ex As Exception
                If item IsNot Nothing Then
                    Logger.Error(String.Format("Error found in schedule {0}.", item.Index), ex)
                    Throw New ScheduleException("Schedule " & CStr(item.Index + 1), ex)
                End If
                Logger.Error(String.Format("Error found while checking schedule error in database."), ex)
                Throw ex
            End Try

            ' Reset so that a failure before the first calendar is not reported against the last
            ' schedule checked.
            item = Nothing
            Try
                For Each item In Me.Calendars.Values
                    item.CheckError()
                Next
            Catch ex As Exception
                If item IsNot Nothing Then
                    Logger.Error(String.Format("Error found in calendar {0}.", item.Index), ex)
                    Throw New ScheduleException("Calendar " & CStr(item.Index + 1), ex)
                End If
                Logger.Error(String.Format("Error found while checking calendar error in database."), ex)
                Throw ex
            End Try
        End Sub

        Protected Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
            If Braretix.Scheduler.Tool.RunTime.OnPropertyChanging(Of DataManager)(Me, reference, value, name) Then
                ' The event args receive the new value before the old one. The method returns
                ' whether the change was accepted.
                RaiseEvent PropertyChanged(Me, New Braretix.Scheduler.Model.Events.PropertyChangedArgs(Me, value, reference, name))
                Return True
            Else
                Return False
            End If
        End Function

        Private Sub DataManager_PropertyChanged(ByVal sender As Object, ByVal e As Braretix.Scheduler.Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged
        End Sub

        ''' <summary>
        ''' Forwards only the three listed property names from a schedule, reusing the schedule's
        ''' own args. All other schedule changes are dropped.
        ''' </summary>
        Private Sub Schedule_PropertyChanged(ByVal sender As Object, ByVal e As Braretix.Scheduler.Model.Events.PropertyChangedArgs)
            Select Case e.PropertyName
                Case "EventAgentKey", "Type", "TypeCode"
                    RaiseEvent PropertyChanged(Me, e)
            End Select
        End Sub

        ''' <summary>
        ''' Copies the selected calendar's XML into every other calendar. Nothing happens unless the
        ''' selection is a Calendar. Targets are not cleared first, unlike in SaveToAllSchedules.
        ''' </summary>
        Public Sub SaveToAllCalendars()
            Dim selected As Calendar = TryCast(SelectedDataObject, Calendar)
            Dim xml As String
            If selected IsNot Nothing Then
                xml = selected.ToXml(True)
                For Each current As Calendar In Me.Calendars.Values
                    If Not current.Equals(selected) Then
                        current.LoadXml(xml, True, False)
                    End If
                Next
            End If
        End Sub

        Public Sub SaveToAllSchedules()
            Dim selected As Schedule = TryCast(SelectedDataObject, Schedule)
            Dim xml As String
            If selected IsNot Nothing Then
                ' The XML is built once and reused for every target. Equals keeps the source from
                ' being overwritten by itself.
                xml = selected.ToXml(True)
                For Each current As Schedule In Me.Schedules.Values
                    If Not current.Equals(selected) Then
                        current.Clear()
                        current.LoadXml(xml, True, False)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Empties each object's contents but keeps the objects in the collections. ClearObjects is
        ''' the call that removes the objects.
        ''' </summary>
        Public Sub Clear()
            For Each currentSchedule As Schedule In Me.Schedules.Values
                currentSchedule.Clear()
            Next
            For Each currentCalendar As Calendar In Me.Calendars.Values
                currentCalendar.Clear()
            Next
        End Sub

        Public Sub ClearObjects()
            Me.Schedules.Clear()
            Me.Calendars.Clear()
        End Sub

        Public Sub ChangeType(ByVal oldType As Type, ByVal newType As Type)
            For Each current As Schedule In Me.Schedules.Values
                ' Schedules with no Type are skipped, as are those whose Type does not equal
                ' oldType.
                If current.Type IsNot Nothing AndAlso current.Type.Equals(oldType) Then
                    current.ChangeType(newType)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only a call with disposing True does any work, and only once. Because the collections
        ''' are Shared, disposing one instance clears the data that every instance sees, and it also
        ''' detaches the Device of the shared Instance.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Disposed Then
                If disposing Then
                    Clear()
                    ClearObjects()
                    If m_Instance IsNot Nothing Then
                        m_Instance.Device = Nothing
                    End If
                    m_Device = Nothing
                    Disposed = True
                End If
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Sub CalculateCrc32(ByVal binaryValue As Byte(), ByVal xmlValue As Byte(), ByVal offset As Integer)
            Me.Calendars.CalculateCrc32(binaryValue, xmlValue, offset)
            ' Schedule CRCs start after GetCalendarsRcr32Length bytes of calendar CRCs.
            Me.Schedules.CalculateCrc32(binaryValue, xmlValue, offset + Me.SchedulerDimension.GetCalendarsRcr32Length())
            ' Both overall CRCs are taken after the per-collection calls, over GetCrc32Length
            ' bytes from offset. Anything those calls place in the two buffers is therefore
            ' included.
            BinaryCrc32 = Braretix.Scheduler.Tool.Text.GetCrc32(binaryValue, offset, Me.SchedulerDimension.GetCrc32Length())
            XmlCrc32 = Braretix.Scheduler.Tool.Text.GetCrc32(xmlValue, offset, Me.SchedulerDimension.GetCrc32Length())
        End Sub

        ''' <summary>
        ''' A new list is built on each call, so adding to it or removing from it leaves Calendars
        ''' unchanged.
        ''' </summary>
        Public Function GetCalendarList() As List(Of ISchedulerBinaryObject)
            Dim list As New List(Of ISchedulerBinaryObject)()
            For Each item As ISchedulerBinaryObject In Me.Calendars.Values
                list.Add(item)
            Next
            Return list
        End Function

        Public Function GetScheduleList() As List(Of ISchedulerBinaryObject)
            Dim list As New List(Of ISchedulerBinaryObject)()
            For Each item As ISchedulerBinaryObject In Me.Schedules.Values
                list.Add(item)
            Next
            Return list
        End Function

        ''' <summary>
        ''' items is emptied first. Valid entries get EndOfPeriod alternating False, True, False,
        ''' starting at False, and invalid ones are skipped without flipping the toggle. For valid,
        ''' invalid, valid, the kept pair is False then True. Every element is logged, kept or not.
        ''' </summary>
        Public Sub ReadTimeValues(ByVal owner As Schedule, ByVal root As XmlElement, ByVal items As Braretix.[Shared].Properties.ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.TimeValue)) Implements IDataCreator.ReadTimeValues
            items.Clear()
            Dim endOfPeriod As Boolean = False
            For Each element As XmlElement In root.SelectNodes("TimeValues/TimeValue")
                Dim value As TimeValue = Me.GetObjectInstance(Of TimeValue)(New Object() {owner})
                value.ReadXml(element)
                If value.IsValidData() Then
                    value.EndOfPeriod = endOfPeriod
                    endOfPeriod = Not endOfPeriod
                    items.Add(value)
                End If
                DailySchedule.PrintTimeValue(value, Logger)
            Next
        End Sub

        Public Function GetCurrentCrc32(ByVal binary As Boolean) As Byte()
            ' Zero-filled and sized for both CRC sets. Calendar CRCs go at byte 0 and schedule
            ' CRCs right after them. binary is passed through to choose which stored set CopyCrc32
            ' copies.
            Dim buffer As Byte() = Braretix.Scheduler.Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.GetCalendarsRcr32Length() + Me.SchedulerDimension.GetSchedulesRcr32Length(), 0)
            Me.Calendars.CopyCrc32(buffer, 0, binary)
            Me.Schedules.CopyCrc32(buffer, Me.SchedulerDimension.GetCalendarsRcr32Length(), binary)
            Return buffer
        End Function

        ''' <summary>
        ''' Counts distinct times of day at second precision. An end-of-period entry at 00:00:00 is
        ''' not counted. Starts at 08:00 and 08:00 with ends at 17:00 and 00:00 give 2 keys:
        ''' 08:00:00 and 17:00:00.
        ''' </summary>
        Public Shared Function GetEventNumber(ByVal items As Braretix.[Shared].Properties.ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.TimeValue)) As Integer
            Dim keys As New List(Of String)()
            For Each current As TimeValue In items
                AddKey(keys, current.Time.ToSystemDate().ToString("HH:mm:ss"), current.EndOfPeriod)
            Next
            Return keys.Count
        End Function

        Private Shared Sub AddKey(ByVal items As List(Of String), ByVal key As String, ByVal endOfPeriod As Boolean)
            ' A 00:00:00 start still counts.
            If Not endOfPeriod OrElse key <> "00:00:00" Then
                If Not items.Contains(key) Then
                    items.Add(key)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Any type other than CalendarType is looked up among schedules. An index with no entry
        ''' leaves the selection as it was.
        ''' </summary>
        Public Sub ResetSelectedObject(ByVal type As Braretix.Scheduler.UI.Enums.ControlType, ByVal index As Integer)
            If type = Braretix.Scheduler.UI.Enums.ControlType.CalendarType Then
                Dim calendarValue As Calendar = Nothing
                If Me.Calendars.TryGetValue(index, calendarValue) Then
                    SelectedDataObject = calendarValue
                    Return
                End If
            Else
                Dim scheduleValue As Schedule = Nothing
                If Me.Schedules.TryGetValue(index, scheduleValue) Then
                    SelectedDataObject = scheduleValue
                End If
            End If
        End Sub

        ''' <summary>
        ''' With calendars loaded, only an existing key counts. With none loaded, any index from 0
        ''' to MaxNumberOfCalendars - 1 is accepted.
        ''' </summary>
        Protected Overridable Function CalendarExists(ByVal index As Integer) As Boolean Implements IDataCreator.CalendarExists
            If Me.Calendars IsNot Nothing AndAlso Me.Calendars.Count > 0 Then
                For Each key As Integer In Me.Calendars.Keys
                    If key = index Then
                        Return True
                    End If
                Next
            ElseIf index < Me.SchedulerDimension.MaxNumberOfCalendars AndAlso index >= 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' No-op in this class; subclasses can override it.
        ''' </summary>
        Protected Overridable Sub SetResourceReferences(ByVal list As List(Of Braretix.Gpl.Model.Configuration.ResourceUsageInfo)) Implements IDataCreator.SetResourceReferences
        End Sub
    End Class
End Namespace
