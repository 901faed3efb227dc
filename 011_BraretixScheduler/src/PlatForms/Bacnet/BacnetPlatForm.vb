' Adapts the scheduler's platform layer to BACnet devices: it creates BACnet data managers,
' schedules, calendars and time values, converts UI appointments and special-day items into BACnet
' structures, and stores XML documents through the device's database file service. Online state
' comes from two paths. DeviceIsOnline() combines connection, database and BACnet state while
' starting a throttled background refresh. DeviceIsOnline(fresh) reports the cached configuration
' state and refreshes it synchronously on request. Nearly every member resolves services from
' Device on each call, so Device must be set before they run, and the constructor's connection
' subscription is undone by Dispose.
Imports System.Threading.Tasks
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool.Convert
Imports Braretix.Scheduler.Tool.Generic
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Items

Namespace PlatForms.Bacnet
    Public Class BacnetPlatForm
        Inherits PlatForm

#Region "Private Fields"
        ''' <summary>
        ''' Time the last background refresh was started; it begins at the default Date value, so
        ''' the first DeviceIsOnline() call always launches a refresh.
        ''' </summary>
        Private m_DateOfLastStateRefresh As Date
        ''' <summary>
        ''' Background refresh started by DeviceIsOnline(); a new one starts only after this one has
        ''' completed, so at most one refresh runs at a time.
        ''' </summary>
        Private m_CurrentRefreshStateTask As Task
#End Region

#Region "Properties"
        ''' <summary>
        ''' Re-declares the base Device with a protected setter; both accessors go straight to
        ''' MyBase.Device, so there is no separate storage here.
        ''' </summary>
        Public Shadows Property Device() As IDevice
            Get
                Return MyBase.Device
            End Get
            Protected Set(ByVal value As IDevice)
                MyBase.Device = value
            End Set
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Device must be usable as soon as the base constructor returns, since the BACnet service
        ''' and the root connection service are read from it here.
        ''' </summary>
        Sub New(ByVal owner As SchedulerApplication)
            MyBase.New(owner)
            Dim backnetService = Device.GetService(Of IBacnetService)()
            AddHandler Device.GetRoot().GetService(Of IConnectionService)().ConnectionStateChanged, AddressOf OnNetworkDeviceConnectionStateChanged
            ' Any exception while reading the state is swallowed and DeviceIsConfigOnline keeps
            ' its prior value, so construction still succeeds when the device cannot be queried.
            Try
                DeviceIsConfigOnline = backnetService.State = DeviceStatus.Online
            Catch ex As Exception
                'ignore
            End Try

        End Sub
#End Region

#Region "Dispose"
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Device IsNot Nothing Then
                ' Detaches the same handler added in the constructor, so the connection service
                ' stops holding a reference to this platform after disposal.
                RemoveHandler Device.GetRoot().GetService(Of IConnectionService)().ConnectionStateChanged, AddressOf OnNetworkDeviceConnectionStateChanged
            End If
            MyBase.Dispose(disposing)
        End Sub
#End Region

#Region "Private Methods"
#Region "Event Handlers"
        Private Sub OnNetworkDeviceConnectionStateChanged(sender As Object, e As ConnectionStateChangedEventArgs)
            ' Forwards connection changes from the root device to the base class handling.
            OnDeviceConnectionStateChanged(e)
        End Sub
#End Region
#End Region

#Region "Public Methods"
#Region "Constructors"
        Public Overrides Function GetDataManager(ByVal device As IDevice, ByVal format As String) As Model.Data.DataManager
            Return New BacnetDataManager(device, format)
        End Function

        Public Overrides Sub AddSchedule(ByVal index As Integer)
            DataManager.Schedules.Add(index, New BacnetSchedule(index))
        End Sub

        Public Overrides Sub AddCalendar(ByVal index As Integer)
            DataManager.Calendars.Add(index, New BacnetCalendar(index))
        End Sub
#End Region


        Public Overrides Function GetSupportScheduleTypes() As Dictionary(Of String, ScheduleType)
            ' Keys are the enum names from ToString, so display text can be mapped back to a
            ' ScheduleType; two items with the same name would make Add throw.
            Dim types = BacnetSchedule.GetSupportScheduleTypes()
            Dim dic As New Dictionary(Of String, ScheduleType)
            For Each item In types
                dic.Add(item.ToString(), item)
            Next
            Return dic
        End Function

        ''' <summary>
        ''' Get Network Interface type(BACnet/IP) info.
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
            Return False
        End Function

        Protected Overrides Function GetDeviceTemplate() As DeviceTemplate
            ' The model id comes from live device information first and falls back to database
            ' information; with neither, an empty id is still passed to the template lookup.
            Dim deviceInfoService = Device.GetService(Of IDeviceInformationService)()
            Dim dbDevInfoService = Device.GetService(Of IDatabaseDeviceInformationService)()
            Dim modelId = String.Empty
            If deviceInfoService IsNot Nothing Then
                modelId = deviceInfoService.ModelId
            ElseIf dbDevInfoService IsNot Nothing Then
                modelId = dbDevInfoService.ModelId
            End If

            Return BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(modelId)

        End Function

#Region "Properties"
        Public Overrides Function GetOccupancyList() As EnumEditorList
            Return GetOccupancy()
        End Function

        Friend Shared Function GetOccupancy() As EnumEditorList
            Dim objects As New EnumEditorList
            For Each item In [Enum].GetValues(GetType(OccupancySource))
                Dim source As OccupancySource = CInt(item)
                ' Shifts each enum value up by one, so a value of 0 becomes item 1; a member whose
                ' value is -1 or lower ends at 0 or below and is left out. The shifted number
                ' serves as both numeric fields of the item.
                Dim occupancy As Integer = Convert.ToInt32(CInt(source)) + 1 '(0-N)-> (1-N+1)
                If occupancy > 0 Then
                    objects.Add(New EnumEditorItem(occupancy, source.ToString, occupancy, source.ToString))
                End If
            Next
            Return objects
        End Function

#End Region
#End Region

        ''' <summary>
        ''' Check whether a device is supported.
        ''' </summary>
        Public Overloads Shared Function IsDeviceSupported(ByVal device As Braretix.Network.Data.IDevice) As Boolean

            ' Checks run in order: no BACnet service, a database record flagged ThirdParty, or a
            ' known model id without a BACnet template each mean unsupported; an empty model id is
            ' accepted.
            Dim bacnetService = device.GetService(Of IBacnetService)()
            If bacnetService Is Nothing Then
                Return False
            End If
            Dim deviceInfoService = device.GetService(Of IDeviceInformationService)()
            Dim dbDevInfoService = device.GetService(Of IDatabaseDeviceInformationService)()
            If dbDevInfoService IsNot Nothing AndAlso dbDevInfoService.ThirdParty Then
                Return False
            End If

            Dim modelId = String.Empty
            If deviceInfoService IsNot Nothing Then
                modelId = deviceInfoService.ModelId
            ElseIf dbDevInfoService IsNot Nothing Then
                modelId = dbDevInfoService.ModelId
            End If

            If Not String.IsNullOrEmpty(modelId) Then
                Dim template = BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(modelId)
                If template Is Nothing Then
                    Return False
                End If
            End If
            Return True
        End Function

#Region "Internal Methods"
        ''' <summary>
        ''' Convert appointment item to bacnet time values.
        ''' </summary>
        Friend Overrides Function AppointmentToTimeValues(ByVal owner As Model.Data.Schedule, ByVal item As DCAppointment, ByVal defaultValue As Object, valueType As Type, ByVal referenceDay As Date, ByVal bound As MultipleItems(Of Interval, Date)) As MultipleItems(Of Interval, Model.Data.TimeValue)
            ' Both ends of the appointment carry the same converted subject value, and the
            ' interval check runs before the pair is built.
            Dim objValue = ToValue(item.Subject, valueType)
            CheckDateIntervalInDay(item, referenceDay, bound)

            ' Keys Start and End map to time values at the appointment's start and end times.
            Dim bacnetTimeValues As New MultipleItems(Of Interval, Model.Data.TimeValue)(Parameters(Interval.Start, Interval.End), Parameters(Of Model.Data.TimeValue)(
                    New BacnetTimeValue(owner, item.StartDateTime, objValue),
                    New BacnetTimeValue(owner, item.EndDateTime, objValue)))
            ' The default is applied only after both points exist, using the same value type as
            ' the subject conversion.
            SetDefaultValue(bacnetTimeValues, defaultValue, valueType)
            Return bacnetTimeValues
        End Function


        Friend Overrides Function SpecialDayEventItemToSpecialEvent(ByVal owner As Model.Data.Schedule, ByVal value As SpecialDayEventItem, ByVal defaultValue As Object, valueType As Type, ByVal referenceDay As Date, ByVal bound As MultipleItems(Of Interval, Date)) As Model.Data.SpecialEvent
            Dim bacnetEvent As New BacnetSpecialEvent(owner)
            ' Each recurrence kind maps to its own BACnet period form: a single date, a
            ' month/week/weekday pattern, a date range, or a reference to a calendar.
            Select Case value.DataType
                Case RecurringType.Date
                    bacnetEvent.Period = New BacnetSpecialEventPeriod(
                        New BacnetCalendarEntry(New BacnetDateInfo(value.Year, value.Month, value.Day, value.WeekDay)))
                Case RecurringType.WeekAndDay '(week,month,weekdaymask)
                    bacnetEvent.Period = New BacnetSpecialEventPeriod(
                New BacnetCalendarEntry(value.Month, value.Week, value.WeekDay))
                Case RecurringType.DateRange
                    bacnetEvent.Period = New BacnetSpecialEventPeriod(
                        New BacnetCalendarEntry(New BacnetDateRange(value.DateRangeDayStart, value.DateRangeMonthStart, value.DateRangeYearStart, value.DateRangeDayEnd, value.DateRangeMonthEnd, value.DateRangeYearEnd)))
                Case RecurringType.Reference
                    ' The reference index is shifted up by one, so ReferenceIndex 0 becomes
                    ' calendar reference 1.
                    bacnetEvent.Period = New BacnetSpecialEventPeriod(New BacnetCalendarReference(CUInt(value.ReferenceIndex + 1), value.Name))
            End Select
            SetTimeValues(bacnetEvent, owner, value.Appointments, defaultValue, valueType, referenceDay, bound)
            ' CUInt throws OverflowException for a negative priority.
            bacnetEvent.EventPriority = CUInt(value.Priority)

            ' Reference periods get the name through their constructor; the other kinds get it on
            ' their calendar entry here.
            If value.DataType <> RecurringType.Reference Then
                bacnetEvent.Period.CalendarEntry.Name = value.Name
            End If

            Return bacnetEvent
        End Function

#End Region

#Region "Overriders"

        Public Overrides Function DeviceIsOnline() As Boolean
            Dim connService = Device.GetRoot().GetService(Of IConnectionService)()
            Dim dbInfo = Device.GetService(Of IDatabaseDeviceInformationService)()
            Dim bacService = Device.GetService(Of IBacnetService)()
            ' A refresh starts only when more than DeviceStateRefreshThrottleInterval milliseconds
            ' have passed since the last start and no refresh is still running; otherwise the
            ' checks below use whatever state the services already hold.
            If Date.Now.Subtract(m_DateOfLastStateRefresh).TotalMilliseconds > DeviceStateRefreshThrottleInterval AndAlso (m_CurrentRefreshStateTask Is Nothing OrElse m_CurrentRefreshStateTask.IsCompleted) Then
                If m_CurrentRefreshStateTask IsNot Nothing Then
                    ' The previous task has completed at this point, which Task.Dispose requires.
                    m_CurrentRefreshStateTask.Dispose()
                End If
                ' Database information is refreshed first, so its Online flag is current when
                ' deciding whether a BACnet state refresh is worth doing; devices marked offline
                ' there skip it.
                m_CurrentRefreshStateTask = Task.Run(Sub()
                                                         If dbInfo IsNot Nothing Then
                                                             DirectCast(dbInfo, ISupportCaching).RefreshInformation()
                                                         End If
                                                         If dbInfo Is Nothing OrElse dbInfo.Online Then 'no need to refresh unReachable
                                                             If bacService IsNot Nothing Then
                                                                 bacService.RefreshState()
                                                             End If
                                                         End If
                                                     End Sub)
                ' The time is stamped when the task starts, not when it ends, and the task is not
                ' awaited, so this call reports state from before the refresh.
                m_DateOfLastStateRefresh = Date.Now
            End If
            ' A closed connection, then a database record marked offline, each report offline
            ' before the BACnet state is consulted.
            If connService IsNot Nothing AndAlso connService.IsOpen = False Then
                Return False
            End If
            If dbInfo IsNot Nothing AndAlso dbInfo.Online = False Then
                Return False
            End If
            If bacService IsNot Nothing Then
                ' Only Offline and NoResponse count as offline; any other state counts as online,
                ' a looser rule than the Online-only test in IsDeviceConfigOnline. Without a
                ' BACnet service the result is offline.
                Select Case bacService.State
                    Case DeviceStatus.Offline, DeviceStatus.NoResponse
                        Return False
                    Case Else
                        Return True
                End Select
            End If
            Return False
        End Function

        Public Overrides Function DeviceIsOnline(fresh As Boolean) As Boolean
            Return IsDeviceConfigOnline(fresh)
        End Function

        ''' <summary>
        ''' With refresh set, the BACnet state is refreshed synchronously and the cached
        ''' DeviceIsConfigOnline updated; otherwise the value from the constructor or the last
        ''' refresh is returned.
        ''' </summary>
        Private Function IsDeviceConfigOnline(ByVal refresh As Boolean) As Boolean
            If refresh Then

                Dim service = Device.GetService(Of IBacnetService)()
                service.RefreshState()
                DeviceIsConfigOnline = service.State = DeviceStatus.Online
            End If
            Return DeviceIsConfigOnline
        End Function

        Public Overrides Function GetDeviceDateTime() As Date
            Dim service = Device.GetService(Of IBacnetService)()
            Return service.GetDateTime()
        End Function

        Public Overrides Sub WriteXmlToDatabase(ByVal xml As String, ByVal name As String)
            Dim service = Device.GetService(Of IDatabaseFileService)()
            ' Null or empty XML deletes the stored file instead of writing an empty one;
            ' ReadXmlFromDatabase then returns String.Empty for that name, so both cases read back
            ' the same.
            If String.IsNullOrEmpty(xml) Then
                If service.FileExists(Device, name) Then
                    service.DeleteFile(Device, name)
                End If
            Else
                service.WriteFile(Device, name, System.Text.Encoding.UTF8.GetBytes(xml))
            End If
            ' Logged after either a write or a deletion.
            Logger.Info("Saved xml {0} to database.", name)
        End Sub

        Public Overrides Function ReadXmlFromDatabase(name As String) As String
            Dim service = Device.GetService(Of IDatabaseFileService)()
            If Not service.FileExists(Device, name) Then
                Return String.Empty
            End If

            ' Bytes are decoded as UTF-8, matching the encoding used by WriteXmlToDatabase.
            Return System.Text.Encoding.UTF8.GetString(service.ReadFile(Device, name))
        End Function


        Protected Overrides Function IsDeviceDatabaseContains(ByVal key As String) As Boolean
            Dim service = Device.GetService(Of IDatabaseFileService)()
            Return service.FileExists(Device, key)
        End Function

        Protected Overrides Sub RemoveDatabase(ByVal name As String)
            Dim service = Device.GetService(Of IDatabaseFileService)()
            ' Checking existence first makes removing a name that is not stored a no-op.
            If service.FileExists(Device, name) Then
                service.DeleteFile(Device, name)
            End If
        End Sub
#End Region

    End Class


End Namespace
