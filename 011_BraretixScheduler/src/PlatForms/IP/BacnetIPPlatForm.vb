' Connects the scheduler to a BACnet/IP device. It reads Schedule and Calendar objects from the
' device's BACnet service into the data manager, and converts edited appointments and special days
' back into BACnet time values and special events. Loading uses the database holder when one
' exists and reads the device only when it is online. Enumerated and boolean schedule value types
' travel in an XML file on the device: ReadEnumerations fills m_Enumerations before schedules are
' loaded, and WriteEnumerations rewrites the file before each save this class performs. Device
' instance numbers are one-based while data manager indices are zero-based, so instance N is kept
' at index N-1.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Tool.Generic
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Scheduler.Model
Imports Braretix.Gpl.Model.Configuration.Common

Imports Braretix.Scheduler.Model.Events
Imports Braretix.Network.Data.Services
Imports Braretix.Scheduler.Model.Data.IP

Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.Tool
Imports Braretix.[Shared].Collections
Imports Braretix.[Shared].Runtime
Imports System.Text
Imports System.Xml

Namespace PlatForms.IP

    Public Class BacnetIPPlatForm
        Inherits PlatForm

        ''' <summary>
        ''' Time of the last real state query. It starts at Date.MinValue, so the first throttled
        ''' DeviceIsOnline() call sees a very large elapsed time and queries the device.
        ''' </summary>
        Private m_DateOfLastStateRefresh As Date
        ''' <summary>
        ''' Maps a zero-based schedule index to the enum type named for it in the device's
        ''' schedulesInfo.xml. AddEnumerations fills it, and LoadSchedule and UpdateSchedule read
        ''' it.
        ''' </summary>
        Private m_Enumerations As New Dictionary(Of Integer, Type)

        Public Sub New(ByVal owner As SchedulerApplication, ByVal scheduleCount As Integer, ByVal calendarCount As Integer)
            MyBase.New(owner)
            ' The device is taken from the owning application rather than passed in. The BACnet
            ' and file services used below are fetched from it.
            Device = Application.Device
        End Sub

        ''' <summary>
        ''' Read through the application on each access and may be Nothing. The database wrappers
        ''' below check for Nothing and then do nothing, return an empty string or return False.
        ''' </summary>
        Protected ReadOnly Property Database As IScheduleCalendarDataHolder
            Get
                Return Application.DatabaseHolder
            End Get
        End Property

        Private Sub OnDeviceStatusChanged(ByVal sender As Object, ByVal e As DeviceStatusChangedEventArgs)

            ' Forwards device status changes unchanged to the base connection-state notification.
            Me.OnDeviceConnectionStateChanged(e)
        End Sub

        Public Overrides Function GetDataManager(ByVal device As IDevice, ByVal format As String) As DataManager
            ' Each call creates a new BacnetIPDataManager for the given device and format.
            Return New BacnetIPDataManager(device, format)
        End Function

        Public Overrides Sub AddSchedule(ByVal index As Integer)
            ' Registers an empty BacnetIPSchedule under the zero-based index. LoadSchedule calls
            ' this first and then fills the object from the device.
            Me.DataManager.Schedules.Add(index, New BacnetIPSchedule(index))
        End Sub

        Public Overrides Sub AddCalendar(ByVal index As Integer)
            Me.DataManager.Calendars.Add(index, New BacnetIPCalendar(index))
        End Sub

        ''' <summary>
        ''' Keys each supported type by its ToString() text, so callers can look a type up by name.
        ''' </summary>
        Public Overrides Function GetSupportScheduleTypes() As Dictionary(Of String, ScheduleType)
            Dim types As ScheduleType() = BacnetIPSchedule.GetSupportScheduleTypes()
            Dim dic As New Dictionary(Of String, ScheduleType)
            For Each supportedType As ScheduleType In types
                dic.Add(supportedType.ToString(), supportedType)
            Next
            Return dic
        End Function

        ''' <summary>
        ''' These capability overrides return fixed answers: no network interface text or support,
        ''' enum and boolean-enum values editable, and no device template.
        ''' </summary>
        Public Overrides Function GetNetwrokInterfaceInfo() As String
            Return String.Empty
        End Function

        Public Overrides Function IsNetworkInterfaceSupported() As Boolean
            Return False
        End Function

        Public Overrides Function IsEnumModiable() As Boolean
            Return True
        End Function

        Public Overrides Function IsBooleanEnumModiable() As Boolean
            Return True
        End Function

        Protected Overrides Function GetDeviceTemplate() As Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplate
            Return Nothing
        End Function

        ''' <summary>
        ''' The database takes priority. The device is read only when the cached
        ''' DeviceIsConfigOnline flag is set; no state refresh happens here. The CRC is initialized
        ''' in every case, even when neither source was read.
        ''' </summary>
        Public Overrides Sub Load()
            If Not Database Is Nothing Then

                Me.ReadDataFromDatabase()
            ElseIf Me.DeviceIsConfigOnline Then

                Me.ReadDataFromDevice()
            End If

            Me.InitializeCrc32()
        End Sub

        Public Overrides Function GetOccupancyList() As UI.EnumEditorList
            Return GetOccupancy()
        End Function

        ''' <summary>
        ''' Builds the occupancy editor list with each value shifted up by one. For example, a
        ''' member whose numeric value is 0 becomes item 1. Members with value -1 or below give num
        ''' &lt;= 0 and are left out.
        ''' </summary>
        Friend Shared Function GetOccupancy() As UI.EnumEditorList

            Dim eel As New EnumEditorList
            For Each os As OccupancySource In System.Enum.GetValues(GetType(OccupancySource))
                Dim num = System.Convert.ToInt32(os) + 1
                If num > 0 Then eel.Add(New EnumEditorItem(num, os.ToString, num, os.ToString))
            Next
            Return eel
        End Function

        ''' <summary>
        ''' Accepts any device; the argument is not examined.
        ''' </summary>
        Public Shared Function IsDeviceSupported(ByVal device As IDevice) As Boolean
            Return True
        End Function

        Public Overrides ReadOnly Property RemovableFromDevice As Boolean

            Get

                Return False
            End Get

        End Property

        ''' <summary>
        ''' Turns one appointment into a start/end pair of BACnet time values that both carry the
        ''' appointment's subject, converted to valueType. CheckDateIntervalInDay runs against the
        ''' reference day and bound before the pair is built. owner must be a BacnetIPSchedule, or
        ''' DirectCast throws InvalidCastException.
        ''' </summary>
        Friend Overrides Function AppointmentToTimeValues(ByVal owner As Model.Data.Schedule, ByVal item As DCAppointment, ByVal defaultValue As Object, ByVal valueType As System.Type, ByVal referenceDay As Date, ByVal bound As MultipleItems(Of Interval, Date)) As MultipleItems(Of Interval, Model.Data.TimeValue)

            Dim value As Object = Tool.Convert.ToValue(item.Subject, valueType)

            ' Checked before the time values are created, so the start and end times used below
            ' are the ones it has examined.
            CheckDateIntervalInDay(item, referenceDay, bound)

            Dim timeValues As New MultipleItems(Of Interval, Model.Data.TimeValue)(Parameters(Interval.Start, Interval.End),
                Parameters(Of Model.Data.TimeValue)(New BacnetIPTimeValue(DirectCast(owner, BacnetIPSchedule), item.StartDateTime, value),
                    New BacnetIPTimeValue(DirectCast(owner, BacnetIPSchedule), item.EndDateTime, value)))

            ' The finished pair goes through the base SetDefaultValue with the schedule's default
            ' before it is returned.
            Me.SetDefaultValue(timeValues, defaultValue, valueType)
            Return timeValues
        End Function

        ''' <summary>
        ''' Builds a BACnet special event from a special day. The Period form depends on DataType: a
        ''' single date, a month/week/weekday pattern, a date range, or a reference to a calendar
        ''' object. Any other DataType leaves Period as the constructor set it.
        ''' </summary>
        Friend Overrides Function SpecialDayEventItemToSpecialEvent(ByVal owner As Model.Data.Schedule, ByVal value As SpecialDayEventItem, ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As Date, ByVal bound As MultipleItems(Of Interval, Date)) As Model.Data.SpecialEvent
            Dim ipSpecialEvent As New BacnetIPSpecialEvent(DirectCast(owner, BacnetIPSchedule))

            Select Case value.DataType
                Case RecurringType.Date
                    ipSpecialEvent.Period = New BacnetIPSpecialEventPeriod(New BacnetIPCalendarEntry(New BacnetIPDateInfo(value.Year, value.Month, value.Day, value.WeekDay)))

                Case RecurringType.WeekAndDay
                    ipSpecialEvent.Period = New BacnetIPSpecialEventPeriod(New BacnetIPCalendarEntry(value.Month, value.Week, value.WeekDay))

                Case RecurringType.DateRange
                    ipSpecialEvent.Period = New BacnetIPSpecialEventPeriod(New BacnetIPCalendarEntry(New BacnetIPDateRange(value.DateRangeDayStart, value.DateRangeMonthStart, value.DateRangeYearStart,
                                                                                                value.DateRangeDayEnd, value.DateRangeMonthEnd, value.DateRangeYearEnd)))

                Case RecurringType.Reference
                    ' ReferenceIndex is the zero-based calendar index. Adding 1 gives the
                    ' one-based instance number, the reverse of the InstanceId - 1 used when
                    ' calendars are loaded. For example, index 0 becomes calendar reference 1.
                    ipSpecialEvent.Period = New BacnetIPSpecialEventPeriod(New BacnetIPCalendarReference(CUInt(value.ReferenceIndex + 1), value.Name))

            End Select

            ' Calls this class's SetTimeValues override, so a trailing midnight end-of-period
            ' value is dropped from the event.
            SetTimeValues(ipSpecialEvent, owner, value.Appointments, defaultValue, valueType, referenceDay, bound)

            ' CUInt throws OverflowException if Priority is negative.
            ipSpecialEvent.EventPriority = CUInt(value.Priority)
            ipSpecialEvent.Name = value.Name

            Return ipSpecialEvent
        End Function

        ''' <summary>
        ''' The start value is always added. The end value is skipped when it is the midnight
        ''' end-of-period marker, so an appointment running to the end of the day adds only its
        ''' start entry.
        ''' </summary>
        Public Overrides Sub AddDailyScheduleEvent(ByVal dailySchedule As Model.Data.DailySchedule, ByVal value As DCAppointment, ByVal defaultValue As Object, ByVal valueType As System.Type, ByVal referenceDay As Date, ByVal bound As MultipleItems(Of Interval, Date))
            Dim timeValues As MultipleItems(Of Interval, Model.Data.TimeValue) = Me.AppointmentToTimeValues(dailySchedule.Schedule, value, defaultValue, valueType, referenceDay, bound)
            dailySchedule.DaySchedule.Add(timeValues.Item(Interval.Start))
            If Not IsAtEndOfDay(timeValues.Item(Interval.End)) Then dailySchedule.DaySchedule.Add(timeValues.Item(Interval.End))
        End Sub

        ''' <summary>
        ''' The base fills ListOfTimeValues first. Only the last entry is checked afterwards, so an
        ''' end-of-day marker is removed only when it ends the list.
        ''' </summary>
        Public Overrides Sub SetTimeValues(ByVal specialEvent As Model.Data.SpecialEvent, ByVal owner As Model.Data.Schedule, ByVal items As PowerList(Of DCAppointment), ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As Date, ByVal bound As MultipleItems(Of Interval, Date))
            MyBase.SetTimeValues(specialEvent, owner, items, defaultValue, valueType, referenceDay, bound)

            If specialEvent.ListOfTimeValues.Count > 0 AndAlso IsAtEndOfDay(specialEvent.ListOfTimeValues.Item(specialEvent.ListOfTimeValues.Count - 1)) Then
                specialEvent.ListOfTimeValues.Remove(specialEvent.ListOfTimeValues.Item(specialEvent.ListOfTimeValues.Count - 1))
            End If
        End Sub

        Private Function IsAtEndOfDay(ByVal value As Model.Data.TimeValue) As Boolean
            ' True only for a value flagged EndOfPeriod whose time is exactly 00:00:00. A midnight
            ' start value, with EndOfPeriod False, does not match.
            Return value.EndOfPeriod AndAlso value.Time.Hour = 0 AndAlso value.Time.Minute = 0 AndAlso value.Time.Second = 0
        End Function

        ''' <summary>
        ''' Throttled check. If the throttle interval were 5000 ms and the last refresh was 2 s ago,
        ''' refresh is False and the cached flag is returned without contacting the device. The
        ''' timestamp moves only when a refresh actually happened.
        ''' </summary>
        Public Overrides Function DeviceIsOnline() As Boolean
            Dim refresh As Boolean = (Date.Now.Subtract(m_DateOfLastStateRefresh).TotalMilliseconds > Me.DeviceStateRefreshThrottleInterval)

            Dim isOnline As Boolean = Me.IsDeviceConfigOnline(refresh)

            If refresh Then m_DateOfLastStateRefresh = Date.Now

            Return isOnline
        End Function

        ''' <summary>
        ''' Unthrottled overload. The caller decides whether to refresh, and
        ''' m_DateOfLastStateRefresh is left untouched.
        ''' </summary>
        Public Overrides Function DeviceIsOnline(ByVal refresh As Boolean) As Boolean
            Return Me.IsDeviceConfigOnline(refresh)
        End Function

        ''' <summary>
        ''' On refresh, asks the BACnet service to refresh its state and stores whether that state
        ''' is Running; any other state counts as offline. Without refresh, it returns the last
        ''' stored flag.
        ''' </summary>
        Protected Overridable Function IsDeviceConfigOnline(refresh As Boolean) As Boolean
            If (refresh) Then
                Me.Device.GetService(Of IBacnetService)().RefreshState()
                Me.DeviceIsConfigOnline = Me.Device.GetService(Of IBacnetService)().State = DeviceStatus.Running
            End If

            Return Me.DeviceIsConfigOnline
        End Function

        Public Overrides Function IsOfflineSupported() As Boolean
            Return Not Database Is Nothing
        End Function

        Public Overrides Sub ReadDataFromDevice()
            ' The flag is set for the whole read and cleared in Finally, even when ReadDevice
            ' throws. Errors are logged, not rethrown.
            Me.IsConnectingWithDevice = True
            Try
                ReadDevice(True)
                ' Skipped when the read threw, so the device CRC is kept.
                Me.GetCrc32()
                Me.UpdateDeviceCrc32()

            Catch ex As Exception

                Logger.Error("An error occurred while reading data from device:", ex)

            Finally
                Me.IsConnectingWithDevice = False
            End Try

            ' Runs whether or not the read succeeded. If any schedule or calendar has no BACnet
            ' object, the user is told once and the application is disabled. That also stops the
            ' loops that check Disabled. The Not Disabled test keeps the message from repeating.
            If Me.DoAllObjectsSet = False AndAlso Not Me.Application.Disabled Then
                MessageBox.Show(String.Format("Failed to read schedules and calendars from device '{0}'.", Device.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Application.Disabled = True
            End If

        End Sub

        ''' <summary>
        ''' With reloadObject True, everything is cleared and rebuilt: new objects and combo box
        ''' entries are created. With False, existing objects are refreshed in place, and device
        ''' objects with no matching index are ignored.
        ''' </summary>
        Private Sub ReadDevice(ByVal reloadObject As Boolean)

            Dim currentTick As Long = Date.Now.Ticks
            ' 30*60*1000*1000 = 1,800,000,000 ticks. At 10,000 ticks per millisecond that is
            ' 180,000 ms, so the wait below lasts at most three minutes.
            Dim deviceUpdatingTimeout As Long = 30 * 60 * 1000 * 1000

            'for reset selected device obejct
            Dim selectedObj = Me.DataManager.SelectedDataObject

            If reloadObject Then
                Me.Application.ClearObjects()
            End If

            Application.LoadingData.InitializeValue(ProgressBarStyle.Marquee, 100)

            ' Polls once a second while the device holds fewer objects than the application has
            ' names. Disabling the application leaves ReadDevice entirely. A timeout only ends the
            ' wait, and reading continues with whatever objects exist.
            While Me.IsDeviceUpdating()
                Cursor.Current = Cursors.WaitCursor
                If Me.Application.Disabled Then Exit Sub
                Me.Application.LoadingData.UpdateProgress(String.Format("Waiting the device to finish updating configuration..."))
                Threading.Thread.Sleep(1000)
                If Date.Now.Ticks - currentTick > deviceUpdatingTimeout Then
                    Exit While
                End If
            End While


            Dim service As IBacnetService = Me.Device.GetService(Of IBacnetService)()
            service.Objects.Reinitialize()

            ' Must run before any schedule is loaded, because LoadSchedule and UpdateSchedule look
            ' up m_Enumerations by index.
            ReadEnumerations(service)

            Dim bacnetCalendars As New List(Of Network.Data.Bacnet.StandardBacnetObject)
            Dim bacnetSchedules As New List(Of Network.Data.Bacnet.StandardBacnetObject)
            Application.LoadingData.InitializeValue(ProgressBarStyle.Continuous, service.Objects.Count)
            ' DoEvents lets pending window messages, such as the progress bar repaint, run before
            ' the long loop starts.
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(100)

            Dim num As Integer = 0
            For Each obj As StandardBacnetObject In service.Objects

                If Me.Application.Disabled Then Exit For
                ' num cycles through 0-39. Values 10-19 add one extra dot, 20-29 two and 30-39
                ' three, so num 25 shows two extra dots and then a space.
                Me.Application.LoadingData.UpdateProgress(String.Format("Extracting schedules and calendars from device data..{0}{1}{2}", If(num > 9, ".", " "), If(num > 19, ".", " "), If(num > 29, ".", " ")))
                num = (num + 1) Mod 40

                ' Select Case True takes the first matching TypeOf branch. Objects that are
                ' neither Calendar nor Schedule are skipped.
                Select Case True
                    Case TypeOf obj Is Network.Data.Bacnet.Calendar
                        bacnetCalendars.Add(obj)

                    Case TypeOf obj Is Network.Data.Bacnet.Schedule
                        bacnetSchedules.Add(obj)
                End Select
            Next

            If Not Me.Application.Disabled Then

                Application.LoadingData.InitializeValue(ProgressBarStyle.Continuous, bacnetSchedules.Count + bacnetCalendars.Count)
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(100)

                For Each bacnetSchedule As StandardBacnetObject In bacnetSchedules
                    Dim index As Integer = bacnetSchedule.ObjectIdentifier.InstanceId - 1
                    If Me.Application.Disabled Then Exit For
                    ' With a database, only schedules whose index already exists there are taken;
                    ' without one, every device schedule is taken.
                    If Database Is Nothing OrElse Database.ScheduleExists(index) Then

                        Me.Application.LoadingData.UpdateProgress(String.Format("Loading schedule {0}...", bacnetSchedule.Name))
                        If reloadObject Then
                            Me.LoadSchedule(DirectCast(bacnetSchedule, Network.Data.Bacnet.Schedule), True)
                        Else
                            Me.UpdateSchedule(DirectCast(bacnetSchedule, Network.Data.Bacnet.Schedule), False)
                        End If
                    End If

                Next

                For Each bacnetCalendar As StandardBacnetObject In bacnetCalendars
                    Dim index As Integer = bacnetCalendar.ObjectIdentifier.InstanceId - 1
                    If Me.Application.Disabled Then Exit For
                    If Database Is Nothing OrElse Database.CalendarExists(index) Then

                        Me.Application.LoadingData.UpdateProgress(String.Format("Loading calendar {0}...", bacnetCalendar.Name))
                        If reloadObject Then
                            Me.LoadCalendar(DirectCast(bacnetCalendar, Network.Data.Bacnet.Calendar), True)
                        Else
                            Me.UpdateCalendar(DirectCast(bacnetCalendar, Network.Data.Bacnet.Calendar), False)
                        End If
                    End If
                Next
                ' Both maxima are set to the counts actually held after the read, in update mode
                ' as well as reload mode.
                Me.Application.PlatForm.SchedulerDimension.MaxNumberOfCalendars = Me.DataManager.Calendars.Count
                Me.Application.PlatForm.SchedulerDimension.MaxNumberOfSchedules = Me.DataManager.Schedules.Count

                If reloadObject Then
                    ' The selection is restored only after a reload, because an update keeps the
                    ' same model objects.
                    Me.ResetSelectedObject(CType(selectedObj, Model.Data.ISchedulerBinaryObject))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Counts the Calendar and Schedule objects the device currently exposes. For example, with
        ''' 5 schedule names and 3 device schedules this returns True. Equal or larger counts for
        ''' both kinds end the wait.
        ''' </summary>
        Protected Overridable Function IsDeviceUpdating() As Boolean
            Dim currentScheduleCount As Integer = 0
            Dim currentCalendarCount As Integer = 0

            Dim currentTick As Long = Date.Now.Ticks
            Dim service As IBacnetService = Me.Device.GetService(Of IBacnetService)()
            service.Objects.Reinitialize()
            For Each obj As StandardBacnetObject In service.Objects

                Select Case True
                    Case TypeOf obj Is Network.Data.Bacnet.Calendar
                        currentCalendarCount = currentCalendarCount + 1

                    Case TypeOf obj Is Network.Data.Bacnet.Schedule
                        currentScheduleCount = currentScheduleCount + 1

                End Select
            Next


            Return Me.Application.ScheduleNames.Count > currentScheduleCount OrElse Me.Application.CalendarNames.Count > currentCalendarCount
        End Function

        Protected Overrides Sub LoadCalendard(ByVal calendar As Model.Data.Calendar)
            MyBase.LoadCalendard(calendar)
        End Sub

        Public Overrides Function GetCurrentXml(ByVal name As String) As String
            Return MyBase.GetCurrentXml(name)
        End Function

        Private Sub LoadSchedule(ByVal bacnetSchedule As Network.Data.Bacnet.Schedule, ByVal loadData As Boolean)

            Me.AddSchedule(bacnetSchedule.ObjectIdentifier.InstanceId - 1)
            Dim ipSchedule As BacnetIPSchedule = DirectCast(DataManager.Schedules(bacnetSchedule.ObjectIdentifier.InstanceId - 1), BacnetIPSchedule)
            ' The enum type is passed when m_Enumerations has this index, and Nothing otherwise.
            ipSchedule.SetObject(bacnetSchedule, If(m_Enumerations.ContainsKey(bacnetSchedule.ObjectIdentifier.InstanceId - 1), m_Enumerations(bacnetSchedule.ObjectIdentifier.InstanceId - 1), Nothing), loadData)

            ' Each loaded schedule also gets its own combo box entry, which ResetSelectedObject
            ' later matches by instance.
            Me.Application.ComboBoxCurrentControl.Items.Add(New ComboBoxItem(Application, ipSchedule))
        End Sub

        ''' <summary>
        ''' Refreshes only a schedule already present at InstanceId - 1. Device schedules with no
        ''' matching entry are ignored.
        ''' </summary>
        Private Sub UpdateSchedule(ByVal bacnetSchedule As Network.Data.Bacnet.Schedule, ByVal reloadData As Boolean)
            Dim index As Integer = bacnetSchedule.ObjectIdentifier.InstanceId - 1
            Dim lStchedule As BacnetIPSchedule = Nothing

            If DataManager.Schedules.TryGetValue(index, lStchedule) Then

                Dim enumType As Type = Nothing

                m_Enumerations.TryGetValue(index, enumType)

                lStchedule.SetObject(bacnetSchedule, enumType, reloadData)

            End If
        End Sub

        ''' <summary>
        ''' Same flow as LoadSchedule, except that calendars carry no enum type.
        ''' </summary>
        Private Sub LoadCalendar(ByVal bacnetCalendar As Network.Data.Bacnet.Calendar, ByVal loadData As Boolean)
            Me.AddCalendar(bacnetCalendar.ObjectIdentifier.InstanceId - 1)
            Dim ipCalendar As BacnetIPCalendar = DirectCast(DataManager.Calendars(bacnetCalendar.ObjectIdentifier.InstanceId - 1), BacnetIPCalendar)
            ipCalendar.SetObject(bacnetCalendar, loadData)

            Me.Application.ComboBoxCurrentControl.Items.Add(New ComboBoxItem(Application, ipCalendar))
        End Sub

        ''' <summary>
        ''' Refreshes only a calendar already present at InstanceId - 1.
        ''' </summary>
        Private Sub UpdateCalendar(ByVal bacnetCalendar As Network.Data.Bacnet.Calendar, ByVal reloadData As Boolean)
            Dim index = bacnetCalendar.ObjectIdentifier.InstanceId - 1

            Dim lCalendar As BacnetIPCalendar = Nothing

            If DataManager.Calendars.TryGetValue(index, lCalendar) Then
                lCalendar.SetObject(bacnetCalendar, reloadData)
            End If
        End Sub

        Public Overrides Function GetDeviceDateTime() As Date
            ' Returns the local computer clock; nothing is read from the device.
            Return Date.Now
        End Function

        Public Overrides Sub WriteXmlToDatabase(ByVal xml As String, ByVal name As String)
            If Not Database Is Nothing Then Database.WriteXmlToDatabase(xml, name)
        End Sub

        ''' <summary>
        ''' Returns an empty string when there is no database.
        ''' </summary>
        Public Overrides Function ReadXmlFromDatabase(ByVal name As String) As String
            If Database Is Nothing Then Return String.Empty
            Return Database.ReadXmlFromDatabase(name)
        End Function

        Public Overrides Sub SaveChangedData(ByVal index As DataCheckResults)
            Me.WriteDataToDatabase(index)
        End Sub

        Protected Overrides Function IsDeviceDatabaseContains(ByVal key As String) As Boolean
            If Database Is Nothing Then Return False
            Return Database.IsDeviceDatabaseContains(key)
        End Function

        Protected Overrides Sub RemoveDatabase(ByVal name As String)
            If Not Database Is Nothing Then Database.RemoveDatabase(name)
        End Sub

        ''' <summary>
        ''' The enumeration file is written first, so the device's type file is current before the
        ''' object is saved. The progress text shows the one-based number.
        ''' </summary>
        Protected Overrides Sub SaveCalendarToDevice(ByVal item As Model.Data.Calendar)
            Me.WriteEnumerations()
            CType(item, BacnetIPCalendar).Save()
            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Calendar {0} saved to device", item.Index + 1), "", "ActionProgress"))
        End Sub

        Protected Overrides Sub SaveScheduleToDevice(ByVal item As Model.Data.Schedule)
            Me.WriteEnumerations()
            CType(item, BacnetIPSchedule).Save()
            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Schedule {0} saved to device", item.Index + 1), "", "ActionProgress"))
        End Sub

        Protected Overrides Sub WriteAllDataToDevice()
            ' The cursor is saved so Finally can restore it, and the main control is re-enabled
            ' there even when the write fails.
            Dim previousCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            Try
                Me.Application.MainControl.Enabled = False

                ' If any object lacks its BACnet object, the device is read again in update mode
                ' and the database data is re-read before sending.
                If Me.DoAllObjectsSet() = False Then
                    ReadDevice(False)
                    ReadDataFromDatabase()
                End If

                Logger.Info("Sending data to device.")
                Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Sending calendars and schedules to device {0}", Device.Name), "", "ActionProgress"))
                Cursor.Current = Cursors.WaitCursor

                WriteEnumerations()

                ' Failures are collected per object, so one failing save does not stop the others.
                ' The "Sent" progress message is raised even for objects whose save threw.
                Dim exceptions As New List(Of Exception)

                For Each ipCalendar As BacnetIPCalendar In DataManager.Calendars.Values

                    Try
                        ipCalendar.Save()

                    Catch ex As Exception
                        exceptions.Add(New Exception(String.Format("An error occurred while sending calendar '{0}' to device {1}", ipCalendar.Name, Device.Name), ex))
                    End Try

                    Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Sent calendar '{0}' to device {1}", ipCalendar.Name, Device.Name), "", "ActionProgress"))

                Next

                For Each ipSchedule As BacnetIPSchedule In DataManager.Schedules.Values

                    Try
                        ipSchedule.Save()

                    Catch ex As Exception
                        exceptions.Add(New Exception(String.Format("An error occurred while sending schedule '{0}' to device {1}", ipSchedule.Name, Device.Name), ex))
                    End Try

                    Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Sent schedule '{0}' to device {1}", ipSchedule.Name, Device.Name), "", "ActionProgress"))

                Next

                ' Count is converted to Boolean, so any nonzero count throws one
                ' AggregateException holding every failure after all objects were tried. "Saved
                ' data" is logged only when nothing failed.
                If exceptions.Count Then

                    Throw New AggregateException("Device write error(s)", exceptions)
                End If

                Logger.Info("Saved data to device.")

            Finally
                Me.Application.MainControl.Enabled = True
                Cursor.Current = previousCursor

            End Try
        End Sub

        ''' <summary>
        ''' True only when every calendar and schedule has a BACnet object attached. Empty
        ''' collections give True.
        ''' </summary>
        Private Function DoAllObjectsSet() As Boolean
            For Each ipCalendar As BacnetIPCalendar In DataManager.Calendars.Values
                If ipCalendar.BacnetObject Is Nothing Then Return False
            Next
            For Each ipSchedule As BacnetIPSchedule In DataManager.Schedules.Values
                If ipSchedule.BacnetObject Is Nothing Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' An empty XML string skips the write. A write failure is logged rather than thrown, so
        ''' the calling save continues.
        ''' </summary>
        Protected Overridable Sub WriteEnumerations()
            Dim enumXml As String = Me.GetEnumerationsXml()

            If Not String.IsNullOrEmpty(enumXml) Then

                Dim output(-1) As Byte

                Try

                    output = System.Text.Encoding.UTF8.GetBytes(enumXml)
                    Device.GetService(Of IFileService)().WriteFile("bacnet/configuration/schedules/schedulesInfo.xml", output)

                Catch ex As Exception
                    Logger.Error("An error occurred while sending enumearation data to device:", ex)

                End Try

            End If
        End Sub

        ''' <summary>
        ''' Writes SchedulesInfo in two sections. Schedules lists each enumerated or boolean
        ''' schedule by one-based number and enum display name; the schedule at index 2 gets
        ''' number="3". Enumerations then defines each distinct enum once with its members.
        ''' </summary>
        Private Function GetEnumerationsXml() As String
            Dim sb As New StringBuilder()

            Dim enumTypesByName As New Dictionary(Of String, Type)

            Using writer As XmlWriter = Tool.Text.GetXmlWriter(sb)

                writer.WriteStartElement("SchedulesInfo")

                writer.WriteStartElement("Schedules")

                For Each bSchedule As BacnetIPSchedule In Me.DataManager.Schedules.Values

                    If bSchedule.TypeCode = ScheduleType.Enumerated OrElse bSchedule.TypeCode = ScheduleType.Boolean Then

                        Dim enumName As String = Tool.Attribute.GetTypeDisplayNameAttribute(bSchedule.Type).DisplayName

                        writer.WriteStartElement("Schedule")
                        Tool.Text.WriteXmlAttribute(writer, "number", bSchedule.Index + 1)
                        Tool.Text.WriteXmlAttribute(writer, "enumeration", enumName)
                        writer.WriteEndElement()

                        ' The first type seen under a display name is kept. A later schedule whose
                        ' type shares that name is still listed, but refers to the first
                        ' definition.
                        If Not enumTypesByName.ContainsKey(enumName) Then enumTypesByName.Add(enumName, bSchedule.Type)

                    End If
                Next

                writer.WriteEndElement() 'end schedules

                writer.WriteStartElement("Enumerations")

                For Each enumType As Type In enumTypesByName.Values

                    writer.WriteStartElement("Enumeration")

                    Dim enumName As String = Tool.Attribute.GetTypeDisplayNameAttribute(enumType).DisplayName

                    Tool.Text.WriteXmlAttribute(writer, "name", enumName)

                    writer.WriteStartElement("Members")

                    ' Each member takes its value and text from DisplayNameAttribute when it has
                    ' one, and otherwise from its integer value and member name.
                    For Each o As Object In Tool.Enum.GetSortedValues(enumType)

                        Dim dattr As DisplayNameAttribute = Tool.Attribute.GetDisplayNameAttribute(DirectCast(o, System.Enum))
                        writer.WriteStartElement("Member")
                        If dattr IsNot Nothing Then
                            Tool.Text.WriteXmlAttribute(writer, "value", dattr.NumericValue)
                            Tool.Text.WriteXmlAttribute(writer, "text", dattr.DisplayName)
                        Else
                            Tool.Text.WriteXmlAttribute(writer, "value", CInt(o))
                            Tool.Text.WriteXmlAttribute(writer, "text", o.ToString)
                        End If

                        writer.WriteEndElement() 'end member
                    Next

                    writer.WriteEndElement() 'end members
                    writer.WriteEndElement() 'end enumeration
                Next
                writer.WriteEndElement() 'end enumerations

                writer.WriteEndElement() 'end SchedulesInfo

            End Using


            Return sb.ToString()
        End Function

        ''' <summary>
        ''' A failed file read exits quietly and leaves m_Enumerations unchanged. Decoding or
        ''' parsing errors, including the unknown-enumeration exception from AddEnumerations, are
        ''' logged.
        ''' </summary>
        Protected Overridable Sub ReadEnumerations(ByVal service As IBacnetService)
            Dim enumXml As String = String.Empty
            Dim input(-1) As Byte
            Dim fileService As IFileService = Me.Device.GetService(Of IFileService)()
            Try

                input = fileService.ReadFile("bacnet/configuration/schedules/schedulesInfo.xml")

            Catch ex As Exception
                Exit Sub
            End Try

            Try

                enumXml = System.Text.Encoding.UTF8.GetString(input)

                If Not String.IsNullOrEmpty(enumXml) Then
                    AddEnumerations(enumXml)
                End If

            Catch ex As Exception
                Logger.Error("An error occurred while reading enumeration xml from device:", ex)

            End Try
        End Sub

        ''' <summary>
        ''' Parses in two passes. Enumeration definitions go through Tool.Enum.UpdateEnumeration and
        ''' are kept by name. Schedule entries are then mapped to those types. The map is cleared
        ''' first, so only this file's entries remain.
        ''' </summary>
        Private Sub AddEnumerations(xml As String)
            Dim enumTypesByName As New Dictionary(Of String, Type)
            m_Enumerations.Clear()

            Dim doc As New XmlDocument
            doc.LoadXml(xml)

            For Each element As XmlNode In doc.SelectNodes("SchedulesInfo/Enumerations/Enumeration")

                Dim ename As String = Tool.Text.ReadXmlAttribute(DirectCast(element, XmlElement), "name")
                Dim t As Type = Tool.Enum.UpdateEnumeration(ename, GetEnumListItems(DirectCast(element, XmlElement)), EnumLookupMethod.ByDisplayNameAndMembers)
                ' Duplicate names and a Nothing result from UpdateEnumeration are skipped; the
                ' first definition is kept.
                If Not enumTypesByName.ContainsKey(ename) AndAlso Not t Is Nothing Then

                    enumTypesByName.Add(ename, t)
                End If
            Next

            For Each element As XmlNode In doc.SelectNodes("SchedulesInfo/Schedules/Schedule")
                ' The one-based number attribute becomes the zero-based index, so number 3 maps to
                ' index 2.
                Dim index As Integer = Tool.Text.ReadXmlAttribute(DirectCast(element, XmlElement), "number") - 1
                Dim enumName As String = Tool.Text.ReadXmlAttribute(DirectCast(element, XmlElement), "enumeration")
                ' A repeated index keeps its first mapping. An unknown enumeration name throws,
                ' which ends parsing and leaves only the entries added so far.
                If Not m_Enumerations.ContainsKey(index) AndAlso enumTypesByName.ContainsKey(enumName) Then
                    m_Enumerations.Add(index, enumTypesByName(enumName))
                ElseIf Not enumTypesByName.ContainsKey(enumName) Then
                    Throw New Exception(String.Format("The enumeration '{0}' was not found!", enumName))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each Member element gives an item whose numeric value comes from "value" and whose
        ''' display name and name both come from "text". The list then goes through
        ''' ResetNamesAndIndex before it is returned.
        ''' </summary>
        Private Function GetEnumListItems(root As XmlElement) As EnumEditorList
            Dim list As New EnumEditorList

            For Each member As XmlElement In root.SelectNodes("Members/Member")

                Dim eei As New EnumEditorItem
                eei.NumericValue = System.Convert.ToInt32(Tool.Text.ReadXmlAttribute(member, "value"))
                eei.DisplayName = Tool.Text.ReadXmlAttribute(member, "text")
                eei.Name = eei.DisplayName
                list.Add(eei)
            Next
            Tool.Text.ResetNamesAndIndex(list)

            Return list
        End Function

        ''' <summary>
        ''' Nothing leaves the selection as it is. Otherwise the data manager reselects by object
        ''' type and index, and the combo box entry whose object is that same instance (Is) becomes
        ''' selected.
        ''' </summary>
        Public Overrides Sub ResetSelectedObject(ByVal value As Model.Data.ISchedulerBinaryObject)
            If Not value Is Nothing Then
                Me.DataManager.ResetSelectedObject(value.ObjectType, value.Index)

                For Each cbi As ComboBoxItem In Application.ComboBoxCurrentControl.Items

                    If Me.DataManager.SelectedDataObject Is cbi.GetObject() Then
                        Application.ComboBoxCurrentControl.SelectedItem = cbi
                        Exit For
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' With a database holder, schedules and calendars are created from the database's name
        ''' keys, each with a combo box entry, and Exit Sub skips the base, config-driven creation.
        ''' </summary>
        Public Overrides Sub CreateData(ByVal value As ComboBox, ByVal config As Model.Data.SchedulerDimension)

            If Not Me.Application.DatabaseHolder Is Nothing Then

                For Each scheduleIndex As Integer In Me.Database.GetScheduleNames.Keys
                    Me.DataManager.Schedules.Add(scheduleIndex, Me.DataManager.GetObjectInstance(Of Model.Data.Schedule)(scheduleIndex))

                    value.Items.Add(New ComboBoxItem(Me.Application, Me.DataManager.Schedules(scheduleIndex)))
                Next

                For Each calendarIndex As Integer In Me.Database.GetCalendarNames.Keys

                    Me.DataManager.Calendars.Add(calendarIndex, Me.DataManager.GetObjectInstance(Of Model.Data.Calendar)(calendarIndex))
                    value.Items.Add(New ComboBoxItem(Me.Application, Me.DataManager.Calendars(calendarIndex)))
                Next

                Exit Sub
            End If

            MyBase.CreateData(value, config)
        End Sub

        ''' <summary>
        ''' Pauses 50 ms per calendar only while the application is loading, so 40 calendars add two
        ''' seconds. DatabaseLoaded is set only after every calendar was read.
        ''' </summary>
        Public Overrides Sub ReadCalendarsFromDatabase()

            For Each modelCalendar As Model.Data.Calendar In Me.DataManager.Calendars.Values
                If Application.Loading Then
                    Me.Application.LoadingData.UpdateProgress(String.Format("Loading calendar {0}...", modelCalendar.Index + 1))
                    Threading.Thread.Sleep(50)

                End If
                Me.ReadCalendarFromDatabase(modelCalendar)

            Next

            Me.DataManager.Calendars.DatabaseLoaded = True
            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Calendars loaded from database"), "", "ActionProgress"))
        End Sub

        ''' <summary>
        ''' Same flow as ReadCalendarsFromDatabase, applied to schedules, ending with
        ''' Schedules.DatabaseLoaded set.
        ''' </summary>
        Public Overrides Sub ReadSchedulesFromDatabase()
            For Each modelSchedule As Model.Data.Schedule In Me.DataManager.Schedules.Values
                If Application.Loading Then
                    Me.Application.LoadingData.UpdateProgress(String.Format("Loading schedule {0}...", modelSchedule.Index + 1))
                    Threading.Thread.Sleep(50)

                End If

                Me.ReadScheduleFromDatabase(modelSchedule)
            Next

            Me.DataManager.Schedules.DatabaseLoaded = True
            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Schedules loaded from database"), "", "ActionProgress"))

        End Sub
    End Class

End Namespace
