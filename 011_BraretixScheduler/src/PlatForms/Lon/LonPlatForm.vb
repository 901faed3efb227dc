' Provides the Lon platform. It tracks whether the device is online through Lon service events and
' throttled background refreshes, builds Lon schedules, calendars and special events from UI
' items, and keeps XML in device database files. Online checks come in two forms. DeviceIsOnline()
' combines connection, database and Lon state and starts at most one background refresh per
' throttle interval. DeviceIsOnline(fresh) returns the cached DeviceIsConfigOnline flag and
' refreshes it synchronously when asked. The constructor subscribes to DeviceStateChanged and
' seeds that flag. The shared GetOccupancy is also used by LonObjectCreator.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.EventLogs
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Network.Data.Services
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Data.Lon
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool.Generic
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Items

Namespace PlatForms.Lon
Public Class LonPlatForm
    Inherits PlatForm

    ''' <summary>
    ''' Time at which the last background refresh was started; its default of DateTime.MinValue
    ''' makes the elapsed time on the first check very large, so that check starts a refresh.
    ''' </summary>
    Private m_DateOfLastStateRefresh As DateTime
    ''' <summary>
    ''' The single refresh task in flight; it is replaced only once it has completed.
    ''' </summary>
    Private m_CurrentRefreshStateTask As Task

    Public Overrides ReadOnly Property RemovableFromDevice As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets the platform device.
    ''' </summary>
    ''' <value>The platform device.</value>
    Public Shadows Property Device As IDevice
        Get
            Return MyBase.Device
        End Get
        Protected Set(value As IDevice)
            MyBase.Device = value
        End Set
    End Property

    ''' <inheritdoc />
    Public Overrides ReadOnly Property SupportsBackgroundOperations As Boolean
        Get
            ' Background operations depend on the server reporting the BACKGROUND_TASK feature.
            Return Device.GetService(Of ILonService)().IsFeatureSupported(ServerFeature.BACKGROUND_TASK)
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LonPlatForm" /> class.
    ''' </summary>
    ''' <param name="owner">The owner.</param>
    Public Sub New(owner As SchedulerApplication)
        MyBase.New(owner)
        ' Device is read right after the base constructor, so it must already be set by then.
        Dim service As ILonService = Device.GetService(Of ILonService)()
        AddHandler service.DeviceStateChanged, AddressOf OnDeviceStatusChanged

        ' If reading State throws, DeviceIsConfigOnline keeps its default until a later refresh or
        ' state event.
        Try
            DeviceIsConfigOnline = service.State = DeviceState.Configured
        Catch ex As Exception
        End Try
    End Sub


#Region "Overrides"
    ''' <summary>
    ''' Check if the current device is online and if database is present.
    ''' </summary>
    ''' <returns><c>true</c> if the device is online and if database is present.</returns>
    Public Overrides Function DeviceIsOnline() As Boolean
        ' Any of these services may be Nothing; each check below tolerates that.
        Dim connectionservice As IConnectionService = Device.GetService(Of IConnectionService)()
        Dim databaseService As IDatabaseDeviceInformationService = Device.GetService(Of IDatabaseDeviceInformationService)()
        Dim service As ILonService = Device.GetService(Of ILonService)()

        ' If the time elapsed between the last device state refresh action is larger than a
        ' given threshold, we run a new refresh in the background. 
        If DateTime.Now.Subtract(m_DateOfLastStateRefresh).TotalMilliseconds > DeviceStateRefreshThrottleInterval Then
            ' First make sure that we do not set up another refresh task if one is currently
            ' running.
            If m_CurrentRefreshStateTask Is Nothing OrElse m_CurrentRefreshStateTask.IsCompleted Then
                ' This branch is reached only with no task or a completed one, so Dispose never
                ' runs on a running task.
                If (m_CurrentRefreshStateTask IsNot Nothing) Then
                    m_CurrentRefreshStateTask.Dispose()
                End If

                ' Set up the task that will refresh the device info.
                m_CurrentRefreshStateTask = Task.Run(Sub()
                                                         ' Database information is refreshed first, and the
                                                         ' Lon state is refreshed only when there is no
                                                         ' database service or the database is online, so an
                                                         ' offline database skips the Lon call.
                                                         If databaseService IsNot Nothing Then
                                                             databaseService.RefreshInformation()
                                                         End If

                                                         If databaseService Is Nothing OrElse databaseService.Online Then
                                                             If service IsNot Nothing Then
                                                                 service.RefreshState()
                                                             End If
                                                         End If
                                                     End Sub)

                ' Record the moment at which we added a refresh state task for the device.
                m_DateOfLastStateRefresh = DateTime.Now
            End If
        End If

        ' The checks run in order: closed connection, then offline database, then Lon state. They
        ' read the state as last refreshed, so the result of a refresh just started shows up only
        ' on a later call.
        If (Not connectionservice Is Nothing AndAlso Not connectionservice.IsOpen) Then
            Return False
        ElseIf databaseService IsNot Nothing AndAlso Not databaseService.Online Then
            Return False
        ElseIf Not service Is Nothing Then
            Return service.State = DeviceState.Configured
        Else
            Return False
        End If
    End Function

    ''' <inheritdoc />
    Public Overrides Function DeviceIsOnline(fresh As Boolean) As Boolean
        ' Returns the cached flag and refreshes it first only when fresh is True.
        Return IsDeviceConfigOnline(fresh)
    End Function


    ''' <summary>
    ''' Check if the current device is online.
    ''' </summary>
    ''' <returns><c>true</c> if the device is online, <c>false</c> if it is offline.</returns>
    Private Function IsDeviceConfigOnline(refresh As Boolean) As Boolean
        Dim service As ILonService = Device.GetService(Of ILonService)()

        If refresh Then
            Try
                ' If RefreshState throws, the method returns False without touching the cached
                ' flag.
                service.RefreshState()
            Catch ex As Exception
                Return False
            End Try
            DeviceIsConfigOnline = service.State = DeviceState.Configured
        End If

        ' Without a refresh, this is the value from the constructor or from the last successful
        ' refresh.
        Return DeviceIsConfigOnline
    End Function


    ''' <summary>
    ''' Handles the <see cref="ILonService.DeviceStateChanged"/> event.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="DeviceStateChangedEventArgs"/> instance containing the event data.</param>
    Private Sub OnDeviceStatusChanged(sender As Object, e As DeviceStateChangedEventArgs)
        ' State changes from the Lon service are forwarded to the base class's connection-state
        ' handling.
        OnDeviceConnectionStateChanged(e)
    End Sub

    ''' <inheritdoc />
    Public Overrides Function GetDataManager(device As IDevice, format As String) As DataManager
        Return New LonDataManager(device, format)
    End Function

    ''' <inheritdoc />
    Public Overrides Sub AddSchedule(index As Integer)
        Me.DataManager.Schedules.Add(index, New LonSchedule(index))
    End Sub

    ''' <inheritdoc />
    Public Overrides Sub AddCalendar(index As Integer)
        Me.DataManager.Calendars.Add(index, New LonCalendar(index))
    End Sub

    ''' <inheritdoc />
    Public Overrides Function GetSupportScheduleTypes() As Dictionary(Of String, ScheduleType)
        Dim values = LonSchedule.GetSupportScheduleTypes()
        Dim result = New Dictionary(Of String, ScheduleType)()

        For Each value In values
            ' Keys are the enum names; a type repeated in the list would make Dictionary.Add
            ' throw.
            result.Add(value.ToString(), value)
        Next

        Return result
    End Function

    Friend Overrides Function SpecialDayEventItemToSpecialEvent(owner As Schedule, value As SpecialDayEventItem, defaultValue As Object, valueType As Type, referenceDay As Date, bound As MultipleItems(Of Interval, DateTime)) As SpecialEvent
        Dim spe = New LonSpecialEvent(CType(owner, LonSchedule))

        ' Each recurring type maps to a different LonCalendarEntry form: a single date,
        ' month/week/weekday, a date range, or a reference to a calendar.
        Select Case value.DataType
            Case RecurringType.Date
                spe.Period = New LonSpecialEventPeriod(New LonCalendarEntry(New LonDateInfo(value.Year, value.Month, value.Day, value.WeekDay)))
            Case RecurringType.WeekAndDay
                spe.Period = New LonSpecialEventPeriod(New LonCalendarEntry(value.Month, value.Week, value.WeekDay))
            Case RecurringType.DateRange
                spe.Period = New LonSpecialEventPeriod(New LonCalendarEntry(New LonDateRange(value.DateRangeDayStart, value.DateRangeMonthStart, value.DateRangeYearStart, value.DateRangeDayEnd, value.DateRangeMonthEnd, value.DateRangeYearEnd)))
            Case RecurringType.Reference
                ' The item's reference index is offset by one; for example, ReferenceIndex 0
                ' becomes reference 1.
                spe.Period = New LonSpecialEventPeriod(New LonCalendarReference(CUInt(value.ReferenceIndex + 1), value.Name))
        End Select

        ' Reference periods get their name through the constructor above, so only the other kinds
        ' set it on the calendar entry.
        If Not value.DataType = RecurringType.Reference Then
            spe.Period.CalendarEntry.Name = value.Name
        End If

        SetTimeValues(spe, owner, value.Appointments, defaultValue, valueType, referenceDay, bound)
        ' CUInt throws OverflowException for a negative priority.
        spe.EventPriority = CUInt(value.Priority)

        Return spe
    End Function

    Friend Overrides Function AppointmentToTimeValues(owner As Schedule, item As DCAppointment, defaultValue As Object, valueType As Type, referenceDay As Date, bound As MultipleItems(Of Interval, DateTime)) As MultipleItems(Of Interval, TimeValue)
        Dim value = Tool.Convert.ToValue(item.Subject, valueType)
        CheckDateIntervalInDay(item, referenceDay, bound)
        ' Start and end each pair an Interval marker with a LonTimeValue carrying the same
        ' converted subject value.
        Dim result = New MultipleItems(Of Interval, TimeValue)(Parameters(Of Interval)(Interval.Start, Interval.End), Parameters(Of TimeValue)(New LonTimeValue(CType(owner, LonSchedule), item.StartDateTime, value), New LonTimeValue(CType(owner, LonSchedule), item.EndDateTime, value)))

        ' The default value is applied after the start and end pair is built.
        SetDefaultValue(result, defaultValue, valueType)
        Return result
    End Function

    ''' <inheritdoc />
    Public Overrides Function GetNetwrokInterfaceInfo() As String
        Dim configuration As LnsNetwork = Nothing
        If Device IsNot Nothing Then configuration = Device.GetOwnerOfType(Of LnsNetwork)()

        If Device IsNot Nothing AndAlso configuration IsNot Nothing Then
            If configuration.NetworkInterface Is Nothing Then
                ' An LNS network with no network interface is reported as "Unattached".
                Return "Unattached"
            End If

            ' Array covariance lets the String() act as the ParamArray, giving text of the form
            ' "<interface name> / <management mode>".
            Return String.Format("{0} / {1}", New String() {configuration.NetworkInterface.Name, configuration.ManagementMode.ToString()})
        Else
            ' Returns an empty string when there is no device or the device is not owned by an
            ' LnsNetwork.
            Return String.Empty
        End If
    End Function

    ''' <inheritdoc />
    Public Overrides Function IsNetworkInterfaceSupported() As Boolean
        ' Supported only when the device is owned by an LnsNetwork, the same condition
        ' GetNetwrokInterfaceInfo uses.
        Return (Device IsNot Nothing) AndAlso Device.GetOwnerOfType(Of LnsNetwork)() IsNot Nothing
    End Function

    ''' <inheritdoc />
    Protected Overrides Sub PreLoadDevice()

    End Sub

    ''' <inheritdoc />
    Public Overrides Function IsEnumModiable() As Boolean
        Return False
    End Function

    ''' <inheritdoc />
    Public Overrides Function IsBooleanEnumModiable() As Boolean
        Return False
    End Function

    ''' <inheritdoc />
    Protected Overrides Function GetDeviceTemplate() As DeviceTemplate
        Dim service As ILonService = Me.Device.GetService(Of ILonService)()
        Return ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(service.ProgramId.ToString())
    End Function

    Public Overrides Function GetOccupancyList() As EnumEditorList
        Return GetOccupancy()
    End Function

    Friend Shared Function GetOccupancy() As EnumEditorList
        Dim result = New EnumEditorList()

        ' Values come in the order GetSortedValues gives; each item uses the enum's integer as
        ' both its id and value and its name as both texts.
        For Each enumValue As OccupancySource In Tool.[Enum].GetSortedValues(GetType(OccupancySource))
            Dim id = Convert.ToInt32(enumValue)
            result.Add(New EnumEditorItem(id, enumValue.ToString(), id, enumValue.ToString()))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Gets a value indicating whether this is a valid Lon platform device.
    ''' </summary>
    ''' <param name="device">The device to check.</param>
    ''' <returns><c>true</c> if the device is a valid platform device, <c>false</c> otherwise.</returns>
    Public Shared Function IsDeviceSupported(device As IDevice) As Boolean
        Dim service As ILonService = device.GetService(Of ILonService)()
        ' A missing service or program id is reported as unsupported rather than throwing; the
        ' lookup key here is ProgramId.ProgramId, not the ToString form that GetDeviceTemplate
        ' uses.
        If service Is Nothing OrElse service.ProgramId Is Nothing Then
            Return False
        End If

        Return ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(service.ProgramId.ProgramId) IsNot Nothing
    End Function

    ''' <summary>
    ''' Gets the local date from the device.
    ''' </summary>
    ''' <returns>DateTime.</returns>
    Public Overrides Function GetDeviceDateTime() As Date
        ' The date is the device's own clock as read through the Lon service.
        Return Device.GetService(Of ILonService)().GetDateTime()
    End Function

    ''' <inheritdoc />
    Public Overrides Sub WriteXmlToDatabase(xml As String, name As String)
        Dim service As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()

        ' Empty or Nothing XML deletes the stored file, so saving nothing clears the entry; the
        ' log line is written either way.
        If String.IsNullOrEmpty(xml) Then
            If (service.FileExists(Device, name)) Then
                service.DeleteFile(Device, name)
            End If
        Else
            service.WriteFile(Device, name, System.Text.Encoding.UTF8.GetBytes(xml))
        End If

        Logger.Info("Saved xml {0} to database.", name)
    End Sub

    ''' <inheritdoc />
    Public Overrides Function ReadXmlFromDatabase(name As String) As String
        Dim service As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()

        ' A missing file reads back as an empty string, so XML saved as empty (and therefore
        ' deleted) comes back empty.
        If Not service.FileExists(Device, name) Then
            Return String.Empty
        Else
            Return System.Text.Encoding.UTF8.GetString(service.ReadFile(Device, name))
        End If
    End Function

    ''' <inheritdoc />
    Protected Overrides Function IsDeviceDatabaseContains(key As String) As Boolean
        Return Device.GetService(Of IDatabaseFileService)().FileExists(Device, key)
    End Function

    ''' <inheritdoc />
    Protected Overrides Sub RemoveDatabase(name As String)
        Dim service As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()

        ' Deleting a name that is not stored does nothing.
        If service.FileExists(Device, name) Then service.DeleteFile(Device, name)
    End Sub

#End Region

End Class
End Namespace
