Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool.Microsoft
Imports System.Collections.Generic
Imports System.IO
Imports System.Drawing
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows.Forms
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Shared.Controls
Imports Braretix.Scheduler.Tool.Generic
Imports Braretix.Scheduler.UI.Items.Microsoft
Imports System.Runtime.InteropServices
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace PlatForms

''' <summary>
''' The PlatForm class aimed to implement different action with the a device
''' and creating the configuration for several devices
''' </summary>
Public MustInherit Class PlatForm
	Implements IDisposable

#Region "Declarations"

	Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Model)

	''' <summary>
	''' The disposed variable handled normally by the Dispose(disposing) override.
	''' </summary>
	Private m_Disposed As Boolean

	''' <summary>
	''' Instance to the scheduler application
	''' </summary>
	Private m_Application As SchedulerApplication

	''' <summary>
	''' The instance of the data manager
	''' </summary>
	Private m_DataManager As DataManager

	''' <summary>
	''' The current monitored <see cref="Device"/>
	''' </summary>
	Private m_Device As IDevice

	''' <summary>
	''' List of the supported schedule typces by this platform
	''' </summary>
	Private m_SupportedScheduleTypes As Dictionary(Of String, ScheduleType)


	''' <summary>
	''' The platform scheduler dimension
	''' </summary>
	Private m_SchedulerDimension As SchedulerDimension

	''' <summary>
	''' Specify if the <see cref="Device "/>is online or not.
	''' </summary>
	Protected m_IsDeviceOnline As Boolean

	''' <summary>
	''' Variable declared to keep the device binary crc32, this variable is set while exporting the device crc32 from xml
	''' </summary>
	Private m_BinaryCrc32() As Byte

	''' <summary>
	''' Variable declared to keep data changed in the binary file
	''' </summary>
	Private m_BinaryChangedItems As New List(Of ComboBoxItem)

	''' <summary>
	''' Variable declared to keep data changed in the xml files
	''' </summary>
	Private m_XmlChangedItems As New List(Of ComboBoxItem)

	''' <summary>
	''' Variable declared to keep data changed in the device
	''' </summary>
	Private m_DeviceChangedItems As New List(Of ComboBoxItem)

	''' <summary>
	''' Variable declared to keep the Crc32 Value calculated from the offline xml file or the data manager
	''' </summary>
	Private m_XmlCrc32() As Byte

	''' <summary>
	''' Variable declared to keep the DataBinary write state
	''' </summary>
	Private m_DataBinarySent As Boolean = False

	''' <summary>
	''' Device Crc32 (binary) 
	''' </summary>
	Private m_DeviceBinaryCrc32() As Byte = Nothing

	''' <summary>
	''' Store the connecting status with the device
	''' </summary>
	Private m_IsConnectingWithDevice As Boolean = False

	Private Delegate Sub InitializeDeviceConfigDelegate()
#End Region

#Region "Properties"

	''' <summary>
	''' The device state refresh interval in milliseconds.
	''' (The device state is only refreshed when the <see cref="SupportsBackgroundOperations">background operations</see> are supported)
	''' </summary>
	Private m_DeviceStateRefreshThrottleInterval As Integer = 15000

	''' <summary>
	''' The timer used to refresh the device state
	''' </summary>
	Private WithEvents m_StateRefreshTimer As System.Timers.Timer

	''' <summary>
	''' True while the state refresh is requested; guarded by m_StateRefreshLock
	''' </summary>
	Private m_StateRefreshActive As Boolean

	''' <summary>
	''' Lock used when stopping the state refresh or device time timer or restarting it after a tick
	''' </summary>
	Private ReadOnly m_StateRefreshLock As New Object

	''' <summary>
	''' The timer used to refresh the device time
	''' </summary>
	Private WithEvents m_DeviceTimeTimer As System.Timers.Timer

	''' <summary>
	''' True while the device time refresh is requested; guarded by m_StateRefreshLock
	''' </summary>
	Private m_DeviceTimeRefreshActive As Boolean

	''' <summary>
	''' True if the device is online
	''' </summary>
	Private m_DeviceIsConfigOnline As Boolean

	''' <summary>
	''' Date on which an error occurred: the next time we read the
	''' Is Online status, we must check if it is greater than <see>m_DeviceStateRefreshThrottle</see>,
	''' otherwise we do not make the call
	''' </summary>
	Private m_DeviceOnErrorDate As Date

	''' <summary>
	''' The device current time
	''' </summary>
	Private m_DeviceTime As String = String.Empty

	Public Event PropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)

	''' <summary>
	''' This event is triggered when a data was changed in the device
	''' </summary>
	Public Event DeviceConnectionStateChanged(ByVal sender As Object, ByVal e As EventArgs)
	Public Event DeviceTimeChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region


#Region "Abstract Methods"

	Public MustOverride Function GetDeviceDateTime() As DateTime
	Public MustOverride Function GetDataManager(ByVal device As IDevice, ByVal format As String) As DataManager
	Public MustOverride Sub WriteXmlToDatabase(ByVal xml As String, ByVal name As String)
	Public MustOverride Function ReadXmlFromDatabase(ByVal name As String) As String
	Protected MustOverride Function IsDeviceDatabaseContains(ByVal key As String) As Boolean
	Public MustOverride Function GetSupportScheduleTypes() As Dictionary(Of String, ScheduleType)
	Public MustOverride Sub AddSchedule(ByVal index As Integer)
	Public MustOverride Sub AddCalendar(ByVal index As Integer)
	Protected MustOverride Sub RemoveDatabase(ByVal name As String)

	''' <summary>
	''' Indicates if the current device is online
	''' </summary>
	''' <returns>
	''' True: Current device online
	''' </returns>
	Public MustOverride Overloads Function DeviceIsOnline(ByVal fresh As Boolean) As Boolean

	''' <summary>
	''' see <see cref="DeviceIsOnline()">DeviceIsOnline() </see>.
	''' </summary>
	Public MustOverride Overloads Function DeviceIsOnline() As Boolean

	''' <summary>
	''' Get puma device network information
	''' </summary>
	Public MustOverride Overloads Function GetNetwrokInterfaceInfo() As String

	''' <summary>
	''' Specifies if the interface returned by <see cref="GetNetwrokInterfaceInfo">GetNetwrokInterfaceInfo</see> is supported.
	''' </summary>
	Public MustOverride Overloads Function IsNetworkInterfaceSupported() As Boolean

	Public MustOverride Function IsEnumModiable() As Boolean
	Public MustOverride Function IsBooleanEnumModiable() As Boolean

	''' <summary>
	''' Gets the <see cref="DeviceTemplate">device template</see> that corresponds to the <see cref="Device">device</see>
	''' </summary>
	Protected MustOverride Function GetDeviceTemplate() As DeviceTemplate

	''' <summary>
	''' Get the occupancy values from the database
	''' </summary>
	Public MustOverride Function GetOccupancyList() As EnumEditorList

	''' <summary>
	''' Convert an <see cref="DCAppointment">appointment</see> to the corresponding <see cref="TimeValue">TimeValue</see> items
	''' </summary>
	''' <param name="owner">Daily schedule owner, used for priority.</param>
	''' <param name="item">The appointment to convert.</param>
	''' <returns>A couple of <see cref="TimeValue">TimeValues</see></returns>
	''' <exception cref="System.ArgumentException">When the value1 or value2 is not valid</exception>
	Friend MustOverride Function AppointmentToTimeValues(ByVal owner As Schedule, ByVal item As DCAppointment, ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As DateTime,
														 ByVal bound As MultipleItems(Of Interval, DateTime)) As MultipleItems(Of Interval, TimeValue)
	''' <summary>
	''' Add a <see cref="SpecialEvent">Special event</see> to a given schedule
	''' </summary>
	''' <param name="owner">The schedule that has the special day event.</param>
	''' <param name="value">The <see cref="SpecialDayEventItem">special day</see> event item to add.</param>
	''' <param name="referenceDay">The reference day from which the relative days are computed.</param>
	''' <param name="bound">The editor bounds.</param>
	Friend MustOverride Function SpecialDayEventItemToSpecialEvent(ByVal owner As Schedule, ByVal value As SpecialDayEventItem, ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As DateTime,
														 ByVal bound As MultipleItems(Of Interval, DateTime)) As SpecialEvent

#End Region

#Region "Properties"


	Public Overridable ReadOnly Property RemovableFromDevice As Boolean
		Get
			Return True
		End Get
	End Property

    Public Property DeviceTime As String
        Get
            Return m_DeviceTime
        End Get
        Protected Set(value As String)
            ' The event fires only on an actual change. A non-empty time also marks the device
            ' online, but an empty time never marks it offline.
            If m_DeviceTime <> value Then
                m_DeviceTime = value
                RaiseEvent DeviceTimeChanged(Me, New EventArgs)

                'update isonline
                If Not String.IsNullOrEmpty(value) Then
                    DeviceIsConfigOnline = True
                End If
            End If
        End Set
    End Property

    Public Property DeviceIsConfigOnline As Boolean
        Get
            Return m_DeviceIsConfigOnline
        End Get
        Protected Set(value As Boolean)
            ' The event fires only on an actual change, so repeated polls with the same result
            ' stay silent.
            If m_DeviceIsConfigOnline <> value Then
                m_DeviceIsConfigOnline = value
                RaiseEvent DeviceConnectionStateChanged(Me, New EventArgs)
            End If

        End Set
    End Property

    ''' <summary>
    ''' The device state refresh interval in milliseconds.
    ''' (The device state is only refreshed when the <see cref="SupportsBackgroundOperations">background operations</see> are supported)
    ''' </summary>
    Public Property DeviceStateRefreshThrottleInterval As Integer
        Get
            Return m_DeviceStateRefreshThrottleInterval
        End Get
        Protected Set(value As Integer)
            m_DeviceStateRefreshThrottleInterval = value
        End Set
    End Property

	''' <summary>
	''' The value that indicate the state of the connection between device and scheduler
	''' </summary>
	Public Property IsConnectingWithDevice As Boolean
		Get
			Return m_IsConnectingWithDevice
		End Get
		Set(ByVal value As Boolean)
			m_IsConnectingWithDevice = value
		End Set
	End Property

	''' <summary>
	''' Device Crc32 (binary) 
	''' </summary>
	Public Property DeviceBinaryCrc32 As Byte()
		Get
			Return m_DeviceBinaryCrc32
		End Get
		Protected Set(value As Byte())
			m_DeviceBinaryCrc32 = value
		End Set
	End Property

	''' <summary>
	''' Variable declared to keep the DataBinary write state
	''' </summary>
	Public Property DataBinarySent As Boolean
		Get
			Return m_DataBinarySent
		End Get
		Friend Set(ByVal value As Boolean)
			m_DataBinarySent = value
		End Set
	End Property

	''' <summary>
	''' The property used to keep the value of the Crc32 calculated from the offline xml file or the  data manager
	''' </summary>
	Public Property XmlCrc32 As Byte()
		Get
			Return m_XmlCrc32
		End Get
		Protected Set(value As Byte())
			m_XmlCrc32 = value
		End Set
	End Property


	''' <summary>
	''' Variable declared to keep changed Crc32 Value
	''' </summary>
	Public Property BinaryCrc32 As Byte()
		Get
			Return m_BinaryCrc32
		End Get
		Protected Set(value As Byte())
			m_BinaryCrc32 = value
		End Set
	End Property

	''' <summary>
	''' The platform scheduler dimension
	''' </summary>
	Public Property SchedulerDimension() As SchedulerDimension
		Get
			Return m_SchedulerDimension
		End Get
		Protected Set(ByVal value As SchedulerDimension)
			OnPropertyChanging(m_SchedulerDimension, value, "SchedulerDimension")
		End Set
	End Property

	''' <summary>
	''' Geth the dictionarry of schedule type key, schedule type pair specific to this platform
	''' </summary>
	Public Property SupportedScheduleTypes As Dictionary(Of String, ScheduleType)
		Get
			Return m_SupportedScheduleTypes
		End Get
		Protected Set(value As Dictionary(Of String, ScheduleType))
			m_SupportedScheduleTypes = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the <see cref="Device"> device</see> that correpond to this platform
	''' </summary>
	Public Property Device As IDevice
		Get
			Return m_Device
		End Get
		Set(ByVal value As IDevice)
			OnPropertyChanging(m_Device, value, "Device")
		End Set
	End Property

	''' <summary>
	''' Gets the datamanager instance of the related platform
	''' </summary>
	Public Property DataManager As DataManager
		Get
			Return m_DataManager

		End Get
		Protected Set(ByVal value As DataManager)
			OnPropertyChanging(m_DataManager, value, "DataManager")
		End Set
	End Property

	''' <summary>
	''' Gets or sets the application instance
	''' </summary>
    Public Property Application As SchedulerApplication
		Get
			Return m_Application
		End Get
		Protected Set(ByVal value As SchedulerApplication)
			OnPropertyChanging(m_Application, value, "Application")
		End Set
	End Property

	''' <summary>
	''' Gets or sets the disposed that indicate if the current object is disposed
	''' </summary>
	Public Property Disposed As Boolean
		Get
			Return m_Disposed
		End Get
		Protected Set(ByVal value As Boolean)

			OnPropertyChanging(m_Disposed, value, "Disposed")
		End Set
	End Property


	''' <summary>
	''' Store the binary data changed
	''' </summary>
	Public ReadOnly Property BinaryChangedItems As List(Of ComboBoxItem)
		Get
			Return m_BinaryChangedItems
		End Get
	End Property

	''' <summary>
	''' Store the xml data changed
	''' </summary>
	Public ReadOnly Property XmlChangedItems As List(Of ComboBoxItem)
		Get
			Return m_XmlChangedItems
		End Get
	End Property

	Public ReadOnly Property DeviceChangedItems As List(Of ComboBoxItem)
		Get
			Return m_DeviceChangedItems
		End Get
	End Property

    ''' <summary>
    ''' True if the user interface should provide background operations
    ''' for this platform
    ''' </summary>
    Public Overridable ReadOnly Property SupportsBackgroundOperations() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Constructor"
	''' <summary>
	''' Create a new instance of the Current PlatForm class and link the application
	''' </summary>
	''' <param name="onwer">The application that will be linked to the current platform</param>
	Public Sub New(ByVal onwer As SchedulerApplication)
		' Tool.Enum holds shared state; it is cleared before GetOccupancyList sets this platform's
		' default enum further down.
		Tool.[Enum].Clear()
		Me.Application = onwer
		' Overridables called from the base constructor run before the derived class's constructor
		' body. GetSupportScheduleTypes, GetDataManager and the overrides reached through
		' InitializeDeviceConfig must not rely on state the derived constructor sets.
		Me.SupportedScheduleTypes = GetSupportScheduleTypes()
		Me.Device = Me.Application.Device
		' GetDataManager receives the device, so Device must be assigned first.
		Me.DataManager = GetDataManager(Me.Device, Me.Application.DateFormat)
		' InitializeDeviceConfig needs DataManager, so it runs last.
		InitializeDeviceConfig()
	End Sub
#End Region

#Region "Private Methods"

	''' <summary>
	''' Thread safe changing of the schedule editor configuration
	''' </summary>
	Private Sub InitializeDeviceConfig()
		' When the constructor runs off the UI thread, initialization is queued with BeginInvoke
		' and this call returns at once. SchedulerDimension, the combo box contents and the timers
		' are then not ready when the constructor returns.
		If Application.ComboBoxCurrentControl.InvokeRequired Then
			Application.ComboBoxCurrentControl.BeginInvoke(New InitializeDeviceConfigDelegate(AddressOf InitializeDeviceConfig))
			Return
		End If
		PreLoadDevice()
		Me.SchedulerDimension = Me.DataManager.GetObjectInstance(Of SchedulerDimension)(GetDeviceTemplate())

		' Platforms without offline support are sized from the application's schedule and calendar
		' name lists instead of the template.
		If (Not SchedulerDimension.OfflineSupported) Then
			Me.SchedulerDimension.SetObjectDimension(Me.Application.ScheduleNames.Count, Me.Application.CalendarNames.Count)
		End If

		' GetChangedData reads the dimension through DataManager, so it must be set here before
		' any CRC comparison.
		Me.DataManager.SchedulerDimension = Me.SchedulerDimension

		' Manual is forced to True while the combo box is cleared and rebuilt, and the previous
		' value is put back afterwards.
		Dim manualState As Boolean = Me.Application.Manual
		Me.Application.Manual = True

		Tool.[Enum].SetDefaultEnum(GetOccupancyList)

		Me.Application.ComboBoxCurrentControl.Items.Clear()


		Me.CreateData(Me.Application.ComboBoxCurrentControl, Me.SchedulerDimension)
		Me.Application.ScheduleManager.ListViewManager.NumberMaximumOfItems =
			Me.SchedulerDimension.MaxLimitNumberOfScheduleSpecialDays

		Me.Application.CalendarManager.ListViewManager.NumberMaximumOfItems =
			Me.SchedulerDimension.MaxLimitNumberOfCalendarEntries

		Me.Application.Manual = manualState
		'make sure the device is online
		Me.AddHandlers()
		Me.StartStateRefresh()
		Me.StartDeviceTimeRefresh()
	End Sub

	Protected Overridable Sub PreLoadDevice()

	End Sub


	''' <summary>
	''' add the event handlers
	''' </summary>
	Private Sub AddHandlers()
		AddHandler Me.m_DataManager.PropertyChanged, AddressOf Me.DataManagerPropertyChanged
	End Sub

	''' <summary>
	''' remove the event handlers
	''' </summary>
	Private Sub RemoveHandlers()
		RemoveHandler Me.m_DataManager.PropertyChanged, AddressOf Me.DataManagerPropertyChanged
	End Sub

	Protected Overridable Sub OnDeviceConnectionStateChanged(ByVal e As EventArgs)
		RaiseEvent DeviceConnectionStateChanged(Me, e)
	End Sub


	''' <summary>
	''' codes to execute when a property is changed on the data manager
	''' </summary>
	Private Sub DataManagerPropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)
		Select Case e.PropertyName
			Case "SelectedDataObject"
				OnSelectedObjectChanged(e)
				RaiseEvent PropertyChanged(Me, e)
			Case "EventAgentKey", "Type", "TypeCode"
				RaiseEvent PropertyChanged(Me, e)
		End Select
	End Sub

	Private Sub OnSelectedObjectChanged(ByVal e As Model.Events.PropertyChangedArgs)
		' The previous object is saved before the new one is loaded into the editors, so the
		' editors still hold the old object's data when it is saved.
		Me.Application.SaveSelectedProject(e.OldPropertyValue)
		LoadSelectedObject(e.NewPropertyValue)
	End Sub

	''' <summary>
	''' Loads the selected object.
	''' </summary>
	''' <param name="value">Thes selected object.</param>
	Private Sub LoadSelectedObject(ByVal value As Object)
		Select Case value Is Nothing
			Case False
				Select Case TypeOf Me.DataManager.SelectedDataObject Is Braretix.Scheduler.Model.Data.Schedule
					Case True
						Me.Application.ScheduleManager.SetEditorDefaultValue(CType(Me.DataManager.SelectedDataObject, Braretix.Scheduler.Model.Data.Schedule))
				End Select
		End Select
	End Sub

	Public Sub CheckScheduleEditorKey(ByVal item As Schedule)
		' Loads the event agent only when the schedule has a non-zero TypeCode and still has no
		' EventAgentKey. A null item is ignored.
		If (item Is Nothing OrElse Not String.IsNullOrEmpty(item.EventAgentKey) OrElse item.TypeCode = ScheduleType.Null) Then
			Exit Sub
		End If

		Me.Application.ScheduleManager.LoadEventAgent(item)

	End Sub

#End Region

#Region "Public Methods"

	''' <summary>
	''' The initialization of the platform should be executed here
	''' </summary>
	''' <param name="value">The combobox control that display the scheduler items</param>
	Public Overridable Sub CreateData(ByVal value As ComboBox, ByVal config As SchedulerDimension)
		Dim index As Integer
		' When the collection is empty, one object per index is created. Otherwise every index
		' from 0 to MaxNumberOfSchedules - 1 is expected to exist already.
		If Me.DataManager.Schedules.Count = 0 Then
			For index = 0 To config.MaxNumberOfSchedules - 1
				Me.DataManager.Schedules.Add(index, Me.DataManager.GetObjectInstance(Of Schedule)(index))
				value.Items.Add(New ComboBoxItem(Me.Application, Me.DataManager.Schedules.Item(index)))
			Next
		Else
			For index = 0 To config.MaxNumberOfSchedules - 1
				value.Items.Add(New ComboBoxItem(Me.Application, Me.DataManager.Schedules.Item(index)))
			Next
		End If
		' Calendar items follow the schedule items in the combo box.
		If Me.DataManager.Calendars.Count = 0 Then
			For index = 0 To config.MaxNumberOfCalendars - 1
				Me.DataManager.Calendars.Add(index, Me.DataManager.GetObjectInstance(Of Calendar)(index))
				value.Items.Add(New ComboBoxItem(Me.Application, Me.DataManager.Calendars.Item(index)))
			Next
		Else
			For index = 0 To config.MaxNumberOfCalendars - 1
				value.Items.Add(New ComboBoxItem(Me.Application, Me.DataManager.Calendars.Item(index)))
			Next
		End If
	End Sub

	''' <summary>
    ''' Save the selected object data. This method will reset the setduling day entries
    ''' </summary>
    ''' <param name="value">The value.</param>
	Public Sub SaveSelectedObject(ByVal value As Object)
		Me.Application.CloseSuspendingChangeOnControl()

		Select Case value IsNot Nothing
			Case True
				Select Case TypeOf value Is Schedule
					Case True

						Dim sch As Model.Data.Schedule = CType(value, Braretix.Scheduler.Model.Data.Schedule)
						' The event agent must be loaded before
						' EventAgents(0).Item(sch.EventAgentKey) is read on the next lines.
						Me.CheckScheduleEditorKey(sch)
                        AddDailyScheduleEvents(CType(value, Braretix.Scheduler.Model.Data.Schedule),
                                            Me.Application.ScheduleManager.WeekViewManager.GetAppointments,
                                            RunTime.EventAgents(0).Item(sch.EventAgentKey).GetValueType(),
                                            GetDateStartDay(Me.Application.ScheduleManager.WeekViewManager.GetFirstDayDate),
                                            Me.Application.ScheduleManager.WeekViewManager.GetDayBound)
                        AddSpecialDayEvents(CType(value, Braretix.Scheduler.Model.Data.Schedule),
                                            Me.Application.ScheduleManager.ListViewManager.GetSpecialDayEventItems,
                                            sch.DefaultValue,
                                            RunTime.EventAgents(0).Item(sch.EventAgentKey).GetValueType(),
                                            GetDateStartDay(Me.Application.ScheduleManager.TableEventEditorManager.EventsManager.GetFirstDayDate),
                                            Me.Application.ScheduleManager.TableEventEditorManager.EventsManager.GetDayBound)
					Case False
                        AddCalendarEntries(CType(value, Braretix.Scheduler.Model.Data.Calendar),
                                            Me.Application.CalendarManager.ListViewManager.GetSpecialDayEventItems)
				End Select
		End Select
	End Sub

	''' <summary>
	''' Gets the first day date of the week from systeme date time
	''' </summary>
	Private Function GetDateStartDay(ByVal value As DateTime) As DateTime
		' Drops the time part only; the date itself is kept.
		Return New DateTime(value.Year, value.Month, value.Day, 0, 0, 0)
	End Function

	''' <summary>
	''' Add the entry to the calendar
	''' </summary>
	''' <param name="calendar">The calendar in which the entry should be added.</param>
	''' <param name="value">The value containing the information about the calendar entry.</param>
	Public Function AddCalendarEntry(ByVal calendar As Calendar, ByVal value As SpecialDayEventItem) As CalendarEntry
		Dim entry = Me.GetCalendarEntry(value)
		calendar.CalendarEntries.Add(entry)
		Return entry
	End Function

	Public Sub AddCalendarEntries(ByVal calendar As Calendar, ByVal values As List(Of SpecialDayEventItem))
		calendar.CalendarEntries.Clear()

		For Each value As SpecialDayEventItem In values
			AddCalendarEntry(calendar, value)
		Next

		' Same rule for calendars: an empty list clears all entries without raising Modified.
		calendar.Modified = (calendar.Modified OrElse values.Count > 0)
	End Sub

	Public Sub AddSpecialDayEvent(ByVal schedule As Schedule, ByVal value As SpecialDayEventItem, ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
		Dim newEvent = Me.DataManager.GetObjectInstance(Of Model.Data.SpecialEvent)(schedule)
        newEvent.Period = Me.DataManager.GetObjectInstance(Of SpecialEventPeriod)(Nothing)

        If value.DataType = RecurringType.Reference Then
            newEvent.Period.CalendarReference = Me.DataManager.GetObjectInstance(Of CalendarReference)(System.Convert.ToUInt32(value.ReferenceIndex + 1), value.Name)
        Else
            newEvent.Period.CalendarEntry = Me.GetCalendarEntry(value)
        End If

        newEvent.ListOfTimeValues.Clear()

        Me.SetTimeValues(newEvent, schedule, value.Appointments, defaultValue, valueType, referenceDay, bound)
        schedule.SpecialDayEvents.Add(newEvent)
    End Sub

    Private Function GetCalendarEntry(ByVal value As SpecialDayEventItem) As CalendarEntry
        Dim entry = Me.DataManager.GetObjectInstance(Of CalendarEntry)(Nothing)
        entry = Me.DataManager.GetObjectInstance(Of CalendarEntry)(Nothing)
        entry.DataType = value.DataType
        entry.Name = value.Name
        Select Case value.DataType
            Case RecurringType.Date
                entry.Date = Me.DataManager.GetObjectInstance(Of DateInfo)(value.Year, value.Month, value.Day, value.WeekDay)
            Case RecurringType.DateRange
                entry.DateRange = Me.DataManager.GetObjectInstance(Of DateRange)(value.DateRangeDayStart, value.DateRangeMonthStart, value.DateRangeYearStart, value.DateRangeDayEnd, value.DateRangeMonthEnd, value.DateRangeYearEnd)
            Case Else
                entry.WeekNDay = Me.DataManager.GetObjectInstance(Of WeekAndDayInfo)(value.Month, value.Week, value.WeekDay)
        End Select
        Return entry
    End Function

    Public Sub AddSpecialDayEvents(ByVal schedule As Schedule, ByVal value As List(Of SpecialDayEventItem), ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
        schedule.SpecialDayEvents.Clear()

        For Each item As SpecialDayEventItem In value
            AddSpecialDayEvent(schedule, item, defaultValue, valueType, referenceDay, bound)
        Next
        ' Same rule for special day events: an empty list clears them without raising Modified.
        schedule.Modified = (schedule.Modified OrElse value.Count > 0)
    End Sub

	''' <summary>
	''' Add the appointment to as TimeValue to the Schedule
	''' </summary>
	''' <param name="schedule">Schedule that needs to get the event value of the current appointment.</param>
	''' <param name="value">The appointment to add.</param>
	''' <param name="valueType">The type of value that will be converted.</param>
	''' <param name="referenceDay">The reference day used.</param>
	''' <param name="bound">The editor day bounds.</param>
    Public Sub AddDailyScheduleEvent(ByVal schedule As Schedule, ByVal value As DCAppointment, ByVal valueType As Type, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
        If schedule.WeekSchedule Is Nothing Then
            schedule.WeekSchedule = Me.DataManager.GetObjectInstance(Of WeekSchedule)(schedule)
        End If
        AddDailyScheduleEvent(schedule.WeekSchedule, value, schedule.DefaultValue, valueType, referenceDay, bound)
    End Sub

    Public Sub AddDailyScheduleEvents(ByVal schedule As Schedule, ByVal value As List(Of DCAppointment), ByVal valueType As Type, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
        ' Unlike the single-item overload above, this requires WeekSchedule to be set already.
        schedule.WeekSchedule.Clear()
        If Logger.IsDebugEnabled Then
            Logger.Debug($"Save schedule {schedule.Index} from graphics ")
        End If
        For Each item As DCAppointment In value
            AddDailyScheduleEvent(schedule.WeekSchedule, item, schedule.DefaultValue, valueType, referenceDay, bound)
        Next
        ' The list is always cleared first, but Modified is only ever raised here. An empty editor
        ' list empties the schedule without marking it modified.
        schedule.Modified = (schedule.Modified OrElse value.Count > 0)
    End Sub

    Public Sub AddDailyScheduleEvent(ByVal weekSchedule As WeekSchedule, ByVal value As DCAppointment, ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
        ' Exits when there are no day schedules. Otherwise DaySchedules is indexed by DayOfWeek,
        ' Sunday = 0 through Saturday = 6, so it needs seven entries in that order.
        If weekSchedule.DaySchedules.Count = 0 Then Exit Sub

        Dim referenceDayOfWeek As DayOfWeek
        Dim currentDayRef As DateTime
        ' An appointment starting before the displayed week goes to its first day. This test comes
        ' first, so one spanning both edges of the week also goes to the first day.
        If value.StartDateTime < referenceDay Then
            currentDayRef = referenceDay

            referenceDayOfWeek = currentDayRef.DayOfWeek
        ElseIf value.EndDateTime > referenceDay.AddDays(6) Then
            currentDayRef = referenceDay.AddDays(6)
            referenceDayOfWeek = currentDayRef.DayOfWeek
        Else
            If value.StartDateTime.Day <> value.EndDateTime.Day Then
                'block for the days between
                Dim referenceTime As DateTime
                referenceTime = Tool.Date.BegainningOfDay(value.StartDateTime, 1)
                ' A cross-day appointment goes to the day holding its larger part on either side
                ' of referenceTime. Ties go to the end day.
                If referenceTime - value.StartDateTime > value.EndDateTime - referenceTime Then
                    currentDayRef = referenceDay.AddDays(Tool.Date.GetDayNumber(referenceDay, CType(value.StartDateTime.DayOfWeek, StaticWeekDayMenu)))
                    referenceDayOfWeek = currentDayRef.DayOfWeek
                Else
                    currentDayRef = referenceDay.AddDays(Tool.Date.GetDayNumber(referenceDay, CType(value.EndDateTime.DayOfWeek, StaticWeekDayMenu)))
                    referenceDayOfWeek = currentDayRef.DayOfWeek
                End If
            Else
                currentDayRef = referenceDay.AddDays(Tool.Date.GetDayNumber(referenceDay, CType(value.StartDateTime.DayOfWeek, StaticWeekDayMenu)))
                referenceDayOfWeek = currentDayRef.DayOfWeek
            End If
        End If

        Dim daily = CType(weekSchedule.DaySchedules.Item(CInt(referenceDayOfWeek)), DailySchedule)
        AddDailyScheduleEvent(daily, value, defaultValue, valueType, currentDayRef, bound)
    End Sub

    Public Overridable Sub AddDailyScheduleEvent(ByVal dailySchedule As DailySchedule, ByVal value As DCAppointment, ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
        Dim timeValues = Me.AppointmentToTimeValues(dailySchedule.Schedule, value, defaultValue, valueType, referenceDay, bound)
        ' Each appointment always adds two TimeValues, start then end. Readers walk DaySchedule
        ' and ListOfTimeValues in steps of 2 on that basis.
        dailySchedule.DaySchedule.Add(timeValues.Item(Interval.Start))
        dailySchedule.DaySchedule.Add(timeValues.Item(Interval.End))
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Dispose the <see cref="PlatForm">PlatForm</see>
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls harmless. Timers stop before the DataManager is released,
        ' so a late tick finds them stopped.
        If Not Me.Disposed Then
            If disposing Then
                Me.StopStateRefresh()
                Me.StopDeviceTimeRefresh()
                Me.RemoveHandlers()
                RunTime.Dispose(Me.DataManager)
                Me.m_Device = Nothing
            End If
        End If
        ' Set whether or not disposing is True.
        Me.Disposed = True
    End Sub

    ''' <summary>
    ''' Disposes the object
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Check if the device passed as argument is same as the current device
    ''' </summary>
    ''' <param name="device">The device to compate to the one linked with this platform</param>
    ''' <returns>Return true if the 2 devices are same, false if not</returns>
    Public Overridable Function IsCompatibleToCurrentDevice(ByVal device As IDevice) As Boolean
        Return Me.Device.IsCompatibleWith(device)
    End Function

    ''' <summary>
    ''' Gets the xml stored under the given name
    ''' </summary>
    Public Overridable Function GetCurrentXml(ByVal name As String) As String
        Return ReadXmlFromDatabase(name)
    End Function

    ''' <summary>
    ''' Write all the schedules to the database
    ''' </summary>
    Public Sub WriteSchedulesToDatabase()
        For Each obj As Schedule In Me.DataManager.Schedules.Values
            WriteScheduleToDatabase(obj)
        Next

        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Schedules saved  to database", "", "ActionProgress"))
    End Sub

    ''' <summary>
    ''' Write all the data to the database
    ''' </summary>
    ''' <param name="index">The index.</param>
    Public Sub WriteDataToDatabase(ByVal index As DataCheckResults)
		' Writes when either the binary or the xml flag is set in the bit mask. Otherwise only a
		' progress message is raised.
		Select Case (index And DataCheckResults.BinaryChanged) > 0 OrElse (index And DataCheckResults.XmlChanged) > 0
			Case True
				WriteChangedDataToDatabase()
                ' The snapshots are reset to the just-saved state, so the next IsDataChanged
                ' reports nothing until further edits.
                Me.BinaryCrc32 = Me.DataManager.GetCurrentCrc32(True)
                Me.XmlCrc32 = Me.DataManager.GetCurrentCrc32(False)
            Case False
                OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Data is not changed.", "", "ActionProgress"))
        End Select
    End Sub

    Public Sub WriteCurrentDataToDatabase(ByVal index As DataCheckResults)
        If (index And DataCheckResults.BinaryChanged) > 0 OrElse (index And DataCheckResults.XmlChanged) > 0 Then
            WriteCurrentChangedDataToDatabase()
            Me.BinaryCrc32 = Me.DataManager.GetCurrentCrc32(True)
            Me.XmlCrc32 = Me.DataManager.GetCurrentCrc32(False)
        End If
    End Sub

    ''' <summary>
    ''' Write all the data to the database.
    ''' </summary>
    Public Sub WriteAllDataToDatabase()
        Me.WriteSchedulesToDatabase()
        Me.WriteCalendarsToDatabase()
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Schedules and calendars saved to database", "", "ActionProgress"))
    End Sub

    Public Sub WriteCurrentChangedDataToDatabase()
        If TypeOf Me.DataManager.SelectedDataObject Is Calendar Then
            WriteCalendarToDatabase(CType(Me.DataManager.SelectedDataObject, Calendar))
            OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Current calendar saved to database", "", "ActionProgress"))
        Else
            WriteScheduleToDatabase(CType(Me.DataManager.SelectedDataObject, Schedule))
            OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Current schedule saved to database", "", "ActionProgress"))
        End If
    End Sub

	''' <summary>
	''' Write the changed ComboBoxItem in the database 
	''' </summary>
	Public Sub WriteChangedDataToDatabase()
        Dim value As List(Of ComboBoxItem)
        ' Only the xml list is written. Binary changes are included because GetChangedData always
        ' adds them to the xml list too.
        value = Me.XmlChangedItems
            For Each o As ComboBoxItem In value
                If o.Type = ControlType.ScheduleType Then
                    WriteScheduleToDatabase(CType(o.GetObject, Schedule))
                Else
                    WriteCalendarToDatabase(CType(o.GetObject, Calendar))
                End If
            Next
            OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Changed data saved to database", "", "ActionProgress"))
    End Sub

    ''' <summary>
    ''' Save the schedule object to database
    ''' </summary>
    Public Sub WriteScheduleToDatabase(ByVal value As Schedule)
        Me.WriteXmlToDatabase(value.ToXml(True), Me.GetScheduleKey(value.Index))
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Schedule {value.Index + 1} saved to database", "", "ActionProgress"))
    End Sub

	Public Sub WriteCalendarsToDatabase()
		For Each obj As Calendar In Me.DataManager.Calendars.Values
			WriteCalendarToDatabase(obj)
		Next

		OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendars saved to database", "", "ActionProgress"))
	End Sub

	Public Sub WriteCalendarToDatabase(ByVal value As Calendar)
		WriteXmlToDatabase(value.ToXml(True), GetCalendarKey(value.Index))
		OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendar {value.Index + 1} saved to database", "", "ActionProgress"))
	End Sub

	''' <summary>
	''' Read all the data from the database
	''' </summary>
	Public Sub ReadDataFromDatabase()
		OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Loading calendars and schedules from database", "", "ActionProgress"))
		Me.ReadCalendarsFromDatabase()

        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Loading calendars and schedules from database", "", "ActionProgress"))

        Me.ReadSchedulesFromDatabase()
        ' The snapshot is taken after both calendars and schedules are loaded, so it covers both
        ' collections.
        InitializeCrc32()
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendars and schedules loaded from database", "", "ActionProgress"))

        ' Clearing the flag makes the next non-offline WriteDataToDevice send the full data set.
        Me.DataBinarySent = False

    End Sub

    Public Overridable Sub ReadSchedulesFromDatabase()
        For index As Integer = 0 To Me.SchedulerDimension.MaxNumberOfSchedules - 1
            ' The 50 ms pause happens only while the application is loading. Twenty schedules add
            ' about one second.
            If Me.Application.Loading Then
                Me.Application.LoadingData.UpdateProgress($"Loading schedule {index + 1}...")
                System.Threading.Thread.Sleep(50)
            End If

            ' Indices with no database entry are skipped and their objects are left as they are.
            If Not Me.IsDeviceDatabaseContains(Me.GetScheduleKey(index)) Then
                Continue For
            End If

            If Not Me.DataManager.Schedules.ContainsKey(index) Then
                Me.AddSchedule(index)
            End If
            Me.ReadScheduleFromDatabase(Me.DataManager.Schedules(index))
        Next
        ' Marked as loaded even when no schedule key existed.
        Me.DataManager.Schedules.DatabaseLoaded = True
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Schedules loaded from database", "", "ActionProgress"))
    End Sub

	Public Sub ReadScheduleFromDatabase(ByVal value As Schedule)
		If value Is Nothing OrElse Not Me.IsDeviceDatabaseContains(Me.GetScheduleKey(value.Index)) Then
			Exit Sub
		End If
		value.LoadXml(Me.ReadXmlFromDatabase(Me.GetScheduleKey(value.Index)), False, False)
		value.DatabaseLoaded = True
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Schedule {value.Index + 1} loaded from database", "", "ActionProgress"))

    End Sub

	''' <summary>
	''' Read the value stored form a given index from database
	''' </summary>
	''' <param name="value">The value to read</param>
	''' <returns>Return the string stored in the database from a given item</returns>
	Public Function GetXmlFromDatabase(ByVal value As ISchedulerBinaryObject) As String
		If value Is Nothing Then
			Return String.Empty
		Else
			If value.ObjectType = ControlType.CalendarType Then
				Return Me.ReadXmlFromDatabase(Me.GetCalendarKey(value.Index))
			Else
				Return Me.ReadXmlFromDatabase(Me.GetScheduleKey(value.Index))
			End If
		End If
	End Function

	Public Sub ReadCalendarFromDatabase(ByVal value As Calendar)
        If value Is Nothing OrElse Not Me.IsDeviceDatabaseContains(Me.GetCalendarKey(value.Index)) Then
            Exit Sub
        End If
        value.LoadXml(Me.ReadXmlFromDatabase(Me.GetCalendarKey(value.Index)), False, False)
        value.DatabaseLoaded = True
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendar {value.Index + 1} loaded from database", "", "ActionProgress"))

    End Sub

    Public Overridable Sub ReadCalendarsFromDatabase()
        For index As Integer = 0 To Me.SchedulerDimension.MaxNumberOfCalendars - 1
            If Me.Application.Loading Then
                Me.Application.LoadingData.UpdateProgress($"Loading calendar {index + 1}...")
                System.Threading.Thread.Sleep(50)
            End If
            If Not Me.IsDeviceDatabaseContains(Me.GetCalendarKey(index)) Then
                Continue For
            End If

            If Not Me.DataManager.Calendars.ContainsKey(index) Then
                Me.AddCalendar(index)
            End If
            Me.ReadCalendarFromDatabase(Me.DataManager.Calendars(index))
        Next
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendars loaded from database", "", "ActionProgress"))
        Me.DataManager.Calendars.DatabaseLoaded = True
    End Sub

#End Region

#Region "Device"

    ''' <summary>
    ''' Writes the data to device.
    ''' </summary>
    Public Overridable Sub WriteDataToDevice(ByVal index As DataCheckResults)
        ' Stays True for the whole write and is reset in the Finally, including on the offline
        ' early exit and on errors.
        Me.IsConnectingWithDevice = True
        Try
            If Not Me.DeviceIsOnline(True) Then
                Exit Sub
            End If

            ' In offline-working mode, only changed items are written, and only when the database
            ' or device flash flags are set.
            Select Case (index And DataCheckResults.OfflineWorking) > 0
                Case True
                    Select Case (index And DataCheckResults.DatabaseChanged) > 0 OrElse (index And DataCheckResults.DeviceFlashChanged) > 0
                        Case True
                            Me.WriteChangedDataToDevice()
                    End Select
                Case False
                    ' Without offline working, the first write after loading from the database
                    ' sends everything. Later writes send only the items flagged as differing from
                    ' flash.
                    Select Case Me.DataBinarySent
                        Case False
                            WriteAllDataToDevice()
                        Case True
                            Select Case (index And DataCheckResults.DeviceFlashChanged) > 0
                                Case True
                                    WriteChangedDataToDevice()
                            End Select

                    End Select
            End Select
        Catch ex As Exception
            Logger.Error("An error occurred while writing data to device:", ex)
            Exit Sub
        Finally
            Me.IsConnectingWithDevice = False
        End Try
        ' Exit Sub inside the Try or the Catch leaves the method after the Finally runs, so an
        ' offline device or a failed write skips this line and the device CRC is kept.
        Me.UpdateDeviceCrc32()
    End Sub


    ''' <summary>
    ''' Update the device crc32 and the flag data binary sent
    ''' </summary>
    Protected Sub UpdateDeviceCrc32()
        ' After a device write or read, the current binary CRC becomes the device baseline.
        ' DataBinarySent then switches IsDataChanged to also compare against flash.
        Me.DeviceBinaryCrc32 = Me.DataManager.GetCurrentCrc32(True)
        Me.DataBinarySent = True
    End Sub

	''' <summary>
	''' Write all the data to the device
	''' </summary>
    Protected Overridable Sub WriteAllDataToDevice()
        ' Calendars occupy the start of this buffer and schedules follow at their own flash offset,
        ' where SaveScheduleToDevice writes them. The whole block goes to flash at
        ' CalendarsFlashOffset. With offsets 19914 and 20814, schedules start at byte 900. Bytes
        ' that no object writes keep &HFF, the value the delete methods write.
        Dim buffer = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.SchedulesFlashOffset - Me.SchedulerDimension.CalendarsFlashOffset + Me.SchedulerDimension.SchedulesLength, &HFF)
        RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, $"Preparing calendars and schedules binary data", "", "ActionProgress"))

        Me.DataManager.Calendars.WriteData(buffer, 0)
        RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, $"Preparing calendars and schedules binary data", "", "ActionProgress"))

        Me.DataManager.Schedules.WriteData(buffer, Me.SchedulerDimension.SchedulesFlashOffset - Me.SchedulerDimension.CalendarsFlashOffset)
        RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, $"Sending binary data to device {Me.Device.Name}", "", "ActionProgress"))

        Me.DataManager.WriteBinaryArrayToDevice(buffer, Me.SchedulerDimension.CalendarsFlashOffset)
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendars and schedules saved to device {Me.Device.Name}", "", "ActionProgress"))
        Logger.Info("Saved data to device.")
    End Sub

    ''' <summary>
    ''' Delete all schedules and calendars from device
    ''' </summary>
    Public Sub DeleteAllDataFromDevice()
        ' Writing an all-&HFF buffer over the same range used by WriteAllDataToDevice removes
        ' every calendar and schedule in a single write.
        Dim buffer = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.SchedulesFlashOffset - Me.SchedulerDimension.CalendarsFlashOffset + Me.SchedulerDimension.SchedulesLength, &HFF)
        Me.DataManager.WriteBinaryArrayToDevice(buffer, Me.SchedulerDimension.CalendarsFlashOffset)
        Logger.Info("Deleted all schedules and calendars from device.")
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Deleted all schedules and calendars from device to Xml file {Me.Device.Name}", "", "ActionProgress"))
    End Sub


    ''' <summary>
    ''' Writes only the changed data. If DeviceChanged empty then takes the BinaryChanged list.
    ''' </summary>
	Public Sub WriteChangedDataToDevice()
		' Items that differ from the last device write are preferred. Items changed since the last
		' database snapshot are used only when that list is empty. IIf returns Object, hence the
		' CType.
		Dim objectList = CType(IIf(Me.DeviceChangedItems.Count > 0, Me.DeviceChangedItems, Me.BinaryChangedItems), List(Of ComboBoxItem))

		For Each item As ComboBoxItem In objectList
			Select Case item.Type = ControlType.CalendarType
				Case True
					Me.SaveCalendarToDevice(CType(item.GetObject, Calendar))
				Case False
					Me.SaveScheduleToDevice(CType(item.GetObject, Schedule))
			End Select
		Next
		Logger.Info("Saved data to device.")
	End Sub

    ''' <summary>
    ''' Write schedule data to device
    ''' </summary>
    ''' <param name="item">The item that represent the schedule to save</param>
    Protected Overridable Sub SaveScheduleToDevice(ByVal item As Schedule)
        Dim buffer As Byte()
        buffer = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.ScheduleLength, &HFF)
        item.WriteData(buffer, 0)
        ' Each object has its own length and flash offset from its index, so a single object is
        ' written without touching the others.
        Me.DataManager.WriteBinaryArrayToDevice(buffer, Me.SchedulerDimension.GetScheduleOffset(item.Index))
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Schedule {item.Index + 1} saved to device", "", "ActionProgress"))
    End Sub

    Public Sub DeleteScheduleFromDevice(ByVal item As Schedule)
        Dim buffer = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.ScheduleLength, &HFF)
        Me.DataManager.WriteBinaryArrayToDevice(buffer, Me.SchedulerDimension.GetScheduleOffset(item.Index))
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Deleted schedule {item.Index + 1} from device", "", "ActionProgress"))
    End Sub

    Public Sub DeleteCalendarFromDevice(ByVal item As Calendar)
        Dim buffer = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.CalendarLength, &HFF)
        Me.DataManager.WriteBinaryArrayToDevice(buffer, Me.SchedulerDimension.GetCalendarOffset(item.Index))
        RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, $"Deleted calendar {item.Index + 1} from device", "", "ActionProgress"))
    End Sub

    Public Sub DeleteSchedulerBinaryObject(ByVal item As ISchedulerBinaryObject)
        ' The first matching type wins; any other object is ignored.
        Select Case True
            Case TypeOf item Is Calendar
                DeleteCalendarFromDevice(CType(item, Calendar))
            Case TypeOf item Is Schedule
                DeleteScheduleFromDevice(CType(item, Schedule))
        End Select
    End Sub

    ''' <summary>
    ''' Write calendar to device
    ''' </summary>
    ''' <param name="item">The item that represent the schedule to save</param>
    Protected Overridable Sub SaveCalendarToDevice(ByVal item As Calendar)
        Dim buffer As Byte()
        buffer = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.SchedulerDimension.CalendarLength, &HFF)
        item.WriteData(buffer, 0)
        Me.DataManager.WriteBinaryArrayToDevice(buffer, Me.SchedulerDimension.GetCalendarOffset(item.Index))
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendar {item.Index + 1} saved to device", "", "ActionProgress"))
    End Sub

    ''' <summary>
    ''' Read data from device
    ''' </summary>
    Public Overridable Sub ReadDataFromDevice()
        ' Same rule as the write: True during the read and reset in the Finally.
        Me.IsConnectingWithDevice = True
        Try
            OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Reading binary data from device {Me.Device.Name}", "", "ActionProgress"))
            ' Reads the same range that WriteAllDataToDevice writes: calendars first, then
            ' schedules, starting at CalendarsFlashOffset.
            Dim value = Me.DataManager.ReadBinaryArrayFromDevice(Me.SchedulerDimension.CalendarsFlashOffset, Me.SchedulerDimension.SchedulesFlashOffset - Me.SchedulerDimension.CalendarsFlashOffset + Me.SchedulerDimension.SchedulesLength)
            Me.DataManager.ReadDataFromDevice(value)
            OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Calendars and schedules read from device {Me.Device.Name}", "", "ActionProgress"))
        Catch ex As Exception
            Logger.Error("An error occurred while reading data from device:", ex)
            Exit Sub
        Finally
            Me.IsConnectingWithDevice = False
        End Try

        ' GetCrc32 also rebuilds ReferredBy on every calendar after the new data is loaded. Both
        ' lines run after the Finally, and are skipped when the read threw.
        Me.GetCrc32()
        Me.UpdateDeviceCrc32()
    End Sub

#End Region

#Region "Binary File"

    Protected Sub OnPropertyChanged(ByVal e As Model.Events.PropertyChangedArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Write data to binary file
    ''' </summary>
    Public Sub WriteDataToBinaryFile(ByVal filename As String)
        Me.DataManager.WriteDataToBinaryFile(filename)
    End Sub

    ''' <summary>
    ''' Read data from binary file
    ''' </summary>
    Public Sub ReadDataFromBinaryFile(ByVal filename As String)
        Me.DataManager.ReadDataFromBinaryFile(filename)
    End Sub

#End Region

#Region "Xml File"

    Public Sub WriteDataToXmlFile(ByVal filename As String)
        Me.DataManager.WriteDataToXmlFile(filename)
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Data saved to Xml file {filename}", "", "ActionProgress"))
    End Sub

    Public Sub ReadSchedulesFromXmlFile(ByVal filename As String)
        Me.DataManager.ReadSchedulesFromXmlFile(filename)
        OnPropertyChanged(New Model.Events.PropertyChangedArgs(Me, $"Loaded schedules from Xml file {filename}", "", "ActionProgress"))
    End Sub

    Public Sub ReadDataFromXmlFile(ByVal filename As String)
        Me.DataManager.ReadDataFromXmlFile(filename)
    End Sub

    Public Sub ReadSchedulesFromBinaryFile(ByVal filename As String)
        Me.DataManager.ReadSchedulesFromBinaryFile(filename)
    End Sub

#End Region


#Region "Import/export"

	''' <summary>
	''' import an item from database
	''' </summary>
	Public Sub ImportItem(ByVal itemSource As ComboBoxItem, ByVal itemTarget As IBinaryData)
		If itemSource.Type = ControlType.CalendarType Then
			' TryCast gives Nothing for a mismatched target, and the import then does nothing.
			Me.ImportCalendar(CType(itemSource.GetObject(), Calendar), TryCast(itemTarget, Calendar))
		Else
			Me.ImportSchedule(CType(itemSource.GetObject(), Schedule), TryCast(itemTarget, Schedule))
		End If
	End Sub

	''' <summary>
	''' export the item to the list
	''' </summary>
	''' <param name="items">The items to populate.</param>
	''' <param name="itemSource">The item source.</param>
	Public Sub ExportItem(ByVal items As System.Windows.Forms.ListView.ListViewItemCollection, ByVal itemSource As IBinaryData)
		' Only checked rows are exported, and each row's Tag must hold a ComboBoxItem.
		For Each l As ListViewItem In items
			If l.Checked Then
				Dim item = CType(l.Tag, ComboBoxItem)

				If item.Type = ControlType.CalendarType Then
					Me.ImportCalendar(TryCast(itemSource, Calendar), CType(item.GetObject(), Calendar))
				Else
					Me.ImportSchedule(TryCast(itemSource, Schedule), CType(item.GetObject(), Schedule))
				End If
			End If
		Next
	End Sub
    Public Sub InitializeSchedules()

    End Sub
    ''' <summary>
    ''' Import the schedule from a source to a target
    ''' </summary>
    Public Sub ImportSchedule(ByVal itemSource As Schedule, ByVal itemTarget As Schedule)
        If itemSource Is Nothing OrElse itemTarget Is Nothing Then Exit Sub
        ' Copies by serializing the source to xml and loading it into the target, so the target
        ' keeps its own index.
        itemTarget.LoadXml(itemSource.ToXml(True), True, False)
    End Sub

	''' <summary>
	''' Import the calendar from a source to a target
	''' </summary>
	Public Sub ImportCalendar(ByVal itemSource As Calendar, ByVal itemTarget As Calendar)
		If itemSource Is Nothing OrElse itemTarget Is Nothing Then Exit Sub
		itemTarget.LoadXml(itemSource.ToXml(True), True, False)
	End Sub

    ''' <summary>
    ''' IBinaryData as param returns the name of the calendar identificator for the data sources
    ''' </summary>
    ''' <param name="index">The calendar data.</param>
    ''' <returns>The calendar identificator.</returns>
    Public Function GetCalendarKey(ByVal index As Integer) As String
        Return GetCalendarDatabaseName(index)
    End Function

    ''' <summary>
    ''' IBinaryData as param returns the name of the schedule identificator for the data sources
    ''' </summary>
    ''' <param name="index">The schedule data.</param>
    ''' <returns>The calendar identificator.</returns>
    Public Function GetScheduleKey(ByVal index As Integer) As String
        Return GetScheduleDatabaseName(index)
    End Function

    ''' <summary>
    ''' The key uses the zero-based index, while messages show index + 1. "Schedule 1 saved" refers
    ''' to key Schedule0.
    ''' </summary>
    Public Shared Function GetScheduleDatabaseName(ByVal index As Integer) As String
        Return "Schedule" & index
    End Function

    ''' <summary>
    ''' Same zero-based rule: calendar index 2 is stored under Calendar2 and shown as Calendar 3.
    ''' </summary>
    Public Shared Function GetCalendarDatabaseName(ByVal index As Integer) As String
        Return "Calendar" & index
    End Function

#End Region

#Region "Types"

    ''' <summary>
    ''' check if schedule type is part of supported platform 
    ''' </summary>
    ''' <param name="value">The schedule type.</param>
    ''' <returns>
    '''   <c>true</c> if [is schedule type supported] [the specified value]; otherwise, <c>false</c>.
    ''' </returns>
    Public Function IsScheduleTypeSupported(ByVal value As Model.Enums.ScheduleType) As Boolean
        Return Me.SupportedScheduleTypes.ContainsKey(value.ToString)
    End Function

#End Region

	''' <summary>
	''' PropertyChanged is raised only when Tool.RunTime.OnPropertyChanging returns True, and the
	''' result tells the caller whether that happened.
	''' </summary>
	Protected Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
		Select Case Tool.RunTime.OnPropertyChanging(Of PlatForm)(Me, reference, value, name)
			Case True
				RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, reference, name))
				Return True
			Case Else
				Return False
		End Select
	End Function


	''' <summary>
	''' Clears all data in the datamanager.
	''' </summary>
	Public Sub ClearAllData()
		Me.DataManager.Clear()
	End Sub


	''' <summary>
	''' Clears all the schedule databases
	''' </summary>
	Public Sub ClearScheduleDatabases()
		For Each index As Integer In Me.DataManager.Schedules.Keys
			Me.ClearScheduleDatabase(index)
		Next
	End Sub

	''' <summary>
	''' Clears all the calendar databases
	''' </summary>
	Public Sub ClearCalendarDatabases()
		For Each index As Integer In Me.DataManager.Calendars.Keys
			Me.ClearCalendarDatabase(index)
		Next
	End Sub

	''' <summary>
    ''' Clears the schedule database of the given index.
    ''' </summary>
    Public Sub ClearScheduleDatabase(ByVal index As Integer)
        Me.RemoveDatabase(Me.GetScheduleKey(index))
    End Sub

    ''' <summary>
    ''' Clears the calendar database of the given index.
    ''' </summary>
    Public Sub ClearCalendarDatabase(ByVal index As Integer)
        Me.RemoveDatabase(Me.GetCalendarKey(index))
    End Sub


	Public Overridable Function IsOfflineSupported() As Boolean
		Return True
	End Function

	''' <summary>
	''' Generic method, definable in specific platforms, for loading objects
	''' </summary>
	Public Overridable Sub Load()
		Me.ReadDataFromDatabase()
	End Sub

	''' <summary>
	''' Gets the crc32 of the created schedules.
	''' </summary>
	Public Function GetCrc32() As Generic.Couple(Of Byte(), Byte())
        ' ReferredBy is rebuilt before the CRCs are calculated.
        Me.RefreshCalendarsReferredBy()
		' Both buffers have GetCrc32Length bytes, the layout GetChangedData later walks in 4-byte
		' steps.
		Dim crc32 = New Byte(Me.SchedulerDimension.GetCrc32Length() - 1) {}
		Dim crc32XML = New Byte(Me.SchedulerDimension.GetCrc32Length() - 1) {}

        Me.DataManager.CalculateCrc32(crc32, crc32XML, 0)
        Return New Generic.Couple(Of Byte(), Byte())(crc32, crc32XML)
    End Function

    Public Sub GetChangedData(ByVal binaryValue() As Byte, ByVal xmlValue() As Byte, ByVal offset As Integer, ByVal binaryItems As List(Of ComboBoxItem), ByVal xmlItems As List(Of ComboBoxItem))
        ' Both CRCs cover the whole block from offset over GetCrc32Length bytes.
        Dim binaryValueCrc = Text.GetCrc32(binaryValue, offset, Me.DataManager.SchedulerDimension.GetCrc32Length)
        Dim xmlValueCrc = Text.GetCrc32(xmlValue, offset, Me.DataManager.SchedulerDimension.GetCrc32Length)
        binaryItems.Clear()
        xmlItems.Clear()
        If (Not Text.Identic(binaryValueCrc, Me.BinaryCrc32) AndAlso Me.IsOfflineSupported()) OrElse Not Text.Identic(xmlValueCrc, Me.XmlCrc32) Then
            Dim tmp As List(Of ISchedulerBinaryObject)
            tmp = Me.DataManager.GetCalendarList
            If Not tmp Is Nothing AndAlso tmp.Count > 0 Then
                GetChangedData(Me.Application, binaryValue, xmlValue, offset, binaryItems, xmlItems, tmp)

            End If

            tmp = Me.DataManager.GetScheduleList
            If Not tmp Is Nothing AndAlso tmp.Count > 0 Then
                ' Schedule CRCs follow the calendar CRCs, so the schedule block starts
                ' GetCalendarsRcr32Length bytes after the calendar block.
                GetChangedData(Me.Application, binaryValue, xmlValue, offset + Me.DataManager.SchedulerDimension.GetCalendarsRcr32Length(), binaryItems, xmlItems, tmp)
            End If


        End If
    End Sub
    ''' <summary>
    ''' Compare the crc32 with the binary value on the list  
    ''' </summary>
    ''' <param name="app">The app control for schedules and calendars.</param>
    ''' <param name="offset">The offset.</param>
    ''' <param name="list">The all items from the calendar or schedule list.</param>
    Public Sub GetChangedData(ByVal app As SchedulerApplication, ByVal binaryValue() As Byte, ByVal xmlValue() As Byte, ByVal offset As Integer, ByVal binaryItems As List(Of ComboBoxItem), ByVal xmlItems As List(Of ComboBoxItem), ByVal list As List(Of ISchedulerBinaryObject))
        Dim currentOffset As Integer = offset
        Dim crc32 As Byte() = Text.GetCrc32(binaryValue, offset, Me.DataManager.SchedulerDimension.GetSchedulesRcr32Length)
        Dim xmlValueCrc As Byte() = Text.GetCrc32(xmlValue, offset, Me.DataManager.SchedulerDimension.GetSchedulesRcr32Length)
        If (Not Text.Identic(crc32, Me.BinaryCrc32) AndAlso Me.IsOfflineSupported()) OrElse Not Text.Identic(xmlValueCrc, Me.XmlCrc32) Then
            ' Per-item CRCs are 4 bytes each, stored back to back in list order. Item k is read at
            ' offset + 4 * k; with offset 12, the third item (k = 2) is read from bytes 20 to 23.
            For Each item As ISchedulerBinaryObject In list
                'The new item should be taken only from the calendar or schedule list 
                System.Array.Copy(binaryValue, currentOffset, crc32, 0, 4)
                System.Array.Copy(xmlValue, currentOffset, xmlValueCrc, 0, 4)
                ' A binary change also lands in xmlItems. So every entry of BinaryChangedItems is
                ' also in XmlChangedItems, and writing the xml list to the database covers both.
                If Not Text.Identic(crc32, item.BinaryCrc32) Then
                    binaryItems.Add(New ComboBoxItem(app, item))
                    xmlItems.Add(New ComboBoxItem(app, item))

                ElseIf Not Text.Identic(xmlValueCrc, item.XmlCrc32) Then
                    xmlItems.Add(New ComboBoxItem(app, item))
                End If
                currentOffset += 4
            Next
        End If
    End Sub


    ''' <summary>
    ''' Compare the binary/xml CRC32 to the ones stored in the system
    ''' If changed, the changed items are also filled in
    ''' </summary>
    ''' <param name="value">Value to compare</param>
    ''' <param name="offset">Offset of CRC32 in value variable</param>
    ''' <param name="items">Items to compare to add the new items in</param>
    ''' <param name="binary">If Binary, compares to the binary value instead of the Xml one</param>
    Public Sub GetChangedData(ByVal value() As Byte, ByVal offset As Integer, ByVal items As List(Of ComboBoxItem), ByVal binary As Boolean)
        Dim crc32Value = Text.GetCrc32(value, offset, Me.DataManager.SchedulerDimension.GetCrc32Length)
        items.Clear()
        ' With binary = True, only a mismatch against BinaryCrc32 lets the scan run; with binary =
        ' False, only a mismatch against XmlCrc32.
        If (Not binary OrElse Not Text.Identic(crc32Value, Me.BinaryCrc32)) AndAlso
            (binary OrElse Not Text.Identic(crc32Value, Me.XmlCrc32)) Then
            Dim tmp As List(Of ISchedulerBinaryObject)
            tmp = Me.DataManager.GetCalendarList
            If Not tmp Is Nothing AndAlso tmp.Count > 0 Then
                GetChangedData(Me.Application, value, offset, items, binary, tmp)
            End If

            tmp = Me.DataManager.GetScheduleList
            If Not tmp Is Nothing AndAlso tmp.Count > 0 Then
                GetChangedData(Me.Application, value, offset + Me.DataManager.SchedulerDimension.GetCalendarsRcr32Length(), items, binary, tmp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compare the crc32 with the binary value on the list
    ''' </summary>
    ''' <param name="app">The app control for schedules and calendars.</param>
    ''' <param name="crcValue">The crc value.</param>
    ''' <param name="offset">The offset.</param>
    ''' <param name="items">The items list.</param>
    ''' <param name="list">All items from the calendar or schedule list.</param>
    Public Sub GetChangedData(ByVal app As SchedulerApplication, ByVal crcValue() As Byte, ByVal offset As Integer, ByVal items As List(Of ComboBoxItem), ByVal binary As Boolean, ByVal list As List(Of ISchedulerBinaryObject))
        Dim currentOffset As Integer = offset
        Dim crc As Byte() = Text.GetCrc32(crcValue, offset, 4)
        If (Not binary OrElse Not Text.Identic(crc, Me.BinaryCrc32)) AndAlso
            (binary OrElse Not Text.Identic(crc, Me.XmlCrc32)) Then
            'Checks if the Crc is different from the real one (binary or xml) and adds the item if changed
            If binary Then
                For Each item As ISchedulerBinaryObject In list
                    System.Array.Copy(crcValue, currentOffset, crc, 0, 4)
                    If Not Text.Identic(crc, item.BinaryCrc32) Then
                        items.Add(New ComboBoxItem(app, item))
                    End If
                    currentOffset += 4
                Next
            Else
                For Each item As ISchedulerBinaryObject In list
                    System.Array.Copy(crcValue, currentOffset, crc, 0, 4)
                    If Not Text.Identic(crc, item.XmlCrc32) Then
                        items.Add(New ComboBoxItem(app, item))
                    End If
                    currentOffset += 4
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Instanciate the class variable BinaryCrc32 and XmlCrc32 which contains the values of the calculated Crc32
    ''' </summary>
    Public Sub InitializeCrc32()
        Dim couple = Me.GetCrc32
        Me.BinaryCrc32 = couple.ItemA
        Me.XmlCrc32 = couple.ItemB
    End Sub

    ''' <summary>
    ''' Compare the current crc32 with the previous one
    ''' </summary>
    Public Function IsDataChanged() As DataCheckResults
        Dim result As DataCheckResults
        Dim crc32 = Me.GetCrc32
        result = DataCheckResults.NothingChanged
        ' Device comparison happens only after a device write or read has set DataBinarySent.
        ' Before that, DeviceBinaryCrc32 holds nothing to compare against.
        If Me.DataBinarySent AndAlso Me.IsOfflineSupported Then
            ' With binary = True, each item's current BinaryCrc32 is checked against the CRC
            ' recorded at the last device write or read. DeviceChangedItems therefore lists what
            ' differs from the controller's flash, not from the database.
            Me.GetChangedData(Me.DeviceBinaryCrc32, 0, Me.m_DeviceChangedItems, True)
            result = result Or IIf(Me.m_DeviceChangedItems.Count > 0, DataCheckResults.DeviceFlashChanged, DataCheckResults.NothingChanged)

        End If
        ' AndAlso binds tighter than OrElse, so this reads (binary differs AndAlso offline
        ' supported) OrElse xml differs. An xml difference alone is enough to start the per-item
        ' scan. A binary difference counts only on platforms that support offline work.
        If Not Text.Identic(crc32.ItemA, Me.BinaryCrc32) AndAlso Me.IsOfflineSupported() OrElse Not Text.Identic(crc32.ItemB, Me.XmlCrc32) Then
            ' The stored snapshots are passed in as the values to scan, not the fresh crc32 from
            ' GetCrc32. Each item's current CRC is compared with the CRC recorded when BinaryCrc32
            ' and XmlCrc32 were last set. The fresh result only decides whether the scan runs.
            Me.GetChangedData(Me.BinaryCrc32, Me.XmlCrc32, 0, Me.m_BinaryChangedItems, Me.m_XmlChangedItems)
            result = result Or IIf(Me.m_BinaryChangedItems.Count > 0, DataCheckResults.BinaryChanged, DataCheckResults.NothingChanged)
            result = result Or IIf(Me.m_XmlChangedItems.Count > 0, DataCheckResults.XmlChanged, DataCheckResults.NothingChanged)
        End If
        Return result
    End Function

	''' <summary>
	''' Indicates if the calendar has a valid entry at the given date.
	''' </summary>
	Public Function IsDaySelected(ByVal day As Infragistics.Win.UltraWinSchedule.Day, ByVal index As Integer) As Boolean
		Select Case index
			' With no calendars, the range is 0 To -1, nothing matches, and the result is False.
			' Keys are assumed to run from 0 to Count - 1.
			Case 0 To Me.DataManager.Calendars.Count - 1
				Return Me.GetCalendarByIndex(index).IsDaySelected(day)
			Case Else
				Return False
		End Select
	End Function

	Public Function ContainsValidCalendarEntry(ByVal index As Integer) As Boolean
        Select Case index
            Case 0 To Me.DataManager.Calendars.Count - 1
                Return Me.GetCalendarByIndex(index).ContainsValidCalendarEntry()
            Case Else
                Return False
		End Select
	End Function

	Private Function GetCalendarByIndex(ByVal index As Integer) As Calendar
		Dim result = Me.DataManager.Calendars(index)
		' A calendar is read from the database only if it was not loaded from flash or the
		' database and has no edits. Edited data is never overwritten by this lazy load.
		If (Not result.FlashLoaded AndAlso
			Not result.DatabaseLoaded AndAlso
			Not result.Modified) Then
			LoadCalendard(result)
		End If
		Return result
	End Function

	Protected Overridable Sub LoadCalendard(ByVal calendar As Model.Data.Calendar)
		Me.ReadCalendarFromDatabase(calendar)
	End Sub

    ''' <summary>
    ''' Gets a calendar date's status according to the calendar entries.
    ''' </summary>
    Public Function GetCalendarDateStatus(ByVal index As Integer) As Model.Enums.ItemStats
        ' Returns DateInvalid with no calendars, and InvalidCalenderReference when the index is
        ' not a key. The status is taken for local DateTime.Now.
        If Me.DataManager.Calendars.Count = 0 Then
            Return Model.Enums.ItemStats.DateInvalid
        End If
        For Each k In Me.DataManager.Calendars.Keys
            If k.Equals(index) Then
                Return Me.GetCalendarByIndex(index).GetDateStatus(DateTime.Now)
            End If
        Next
        Return Model.Enums.ItemStats.InvalidCalenderReference
    End Function

    Friend Function GetAppointmentsFromWeekSchedule(ByVal value As Schedule) As List(Of DCAppointment)
        Dim result = New List(Of DCAppointment)
        Dim day As DateTime

		For Each dailyItem As DailySchedule In value.WeekSchedule.DaySchedules
			day = Me.Application.ScheduleManager.GetWeekScheduleDate(dailyItem.Index)
            
			' Entries are read as start and end pairs. A pair whose start is not valid data is
			' skipped.
			For index As Integer = 0 To dailyItem.DaySchedule.Count - 1 Step 2 'last timeValue is 24h00 so 00h00 next day
                If CType(dailyItem.DaySchedule(index), TimeValue).IsValidData Then
                    Dim item As DCAppointment
                    If index + 1 < dailyItem.DaySchedule.Count Then
                        item = Me.TimeValuesToAppointment(Me.Application.ScheduleManager.WeekViewManager.IdentifierID, dailyItem.DaySchedule(index), dailyItem.DaySchedule(index + 1), value.EventAgentKey, day)

                    Else
                        ' A trailing start with no partner becomes an appointment running to
                        ' midnight.
                        item = Me.TimeValuesToAppointment(Me.Application.ScheduleManager.WeekViewManager.IdentifierID, dailyItem.DaySchedule(index), value.EventAgentKey, day)
                    End If

                    ' An appointment ending before it starts is dropped.
                    If item.EndDateTime < item.StartDateTime Then Continue For

                    result.Add(item)
                End If
            Next
        Next
        Return result
    End Function

    Friend Function GetScheduleSpecialDayEventItems(ByVal value As Schedule) As List(Of SpecialDayEventItem)
        Dim result = New List(Of SpecialDayEventItem)

        For Each item As SpecialEvent In value.SpecialDayEvents
            result.Add(Me.GetSpecialDayEventItem(item))
        Next

        Return result
    End Function

    Friend Function GetCalendarSpecialDayEventItems(ByVal value As Calendar) As List(Of SpecialDayEventItem)
        Dim result = New List(Of SpecialDayEventItem)

        For Each item As CalendarEntry In value.CalendarEntries
            result.Add(Me.GetSpecialDayEventItemByCalendarEntry(item))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Return the time corresponding to the end of the day provided
    ''' </summary>
    Friend Function GetTimeAtMidnight(ByVal value As DateTime) As DateTime
        ' Adds the seconds left in the day. For 14:30:15, ((24 - 14) * 60 - 30) * 60 - 15 = 34185
        ' s, giving 00:00:00 on the next day. Milliseconds are kept.
        Return (value.AddSeconds(((24 - value.Hour) * 60 - value.Minute) * 60 - value.Second))

    End Function

    ''' <summary>
    ''' Convert a couple of <see cref="TimeValue">TimeValue</see> to an <see cref="DCAppointment">Appointment</see> according to a referenceDay.
    ''' </summary>
    ''' <param name="value1">First TimeValue</param>
    ''' <param name="value2">Second TimeValue</param>
    ''' <param name="key">Item key</param>
    ''' <param name="day">Day corresponding to the appointment.</param>
    ''' <returns>A <see cref="DCAppointment" /> instance.</returns>
    Friend Overridable Function TimeValuesToAppointment(ByVal ownerIdentifier As Integer, ByVal value1 As TimeValue, ByVal value2 As TimeValue,
                                           ByVal key As String, ByVal day As DateTime) As DCAppointment
        Dim result As DCAppointment
        ' When neither TimeValue has StartWeekDay 255, the weekday-aware GetDate overload places
        ' the start and the end.
        If value1.StartWeekDay <> 255 AndAlso value2.StartWeekDay <> 255 Then
            result = New DCAppointment(ownerIdentifier, key, Tool.[Date].GetDate(day, value1.Time.ToSystemDate, value1.StartWeekDay, True), Tool.[Date].GetDate(day, value2.Time.ToSystemDate, value2.StartWeekDay, False), value1.Value)
        ElseIf value1.Time.ToSystemDate() > value2.Time.ToSystemDate() Then
            result = New DCAppointment(ownerIdentifier, key, Tool.[Date].GetDate(day, value1.Time.ToSystemDate), Tool.[Date].GetDate(day.AddDays(1), value2.Time.ToSystemDate), value1.Value)
        ElseIf value1.Time.ToSystemDate = value2.Time.ToSystemDate Then
            result = New DCAppointment(ownerIdentifier, key, Tool.[Date].GetDate(day, value1.Time.ToSystemDate), Tool.[Date].GetDate(day, value2.Time.ToSystemDate), value1.Value)
        Else
            result = New DCAppointment(ownerIdentifier, key, Tool.[Date].GetDate(day, value1.Time.ToSystemDate), Tool.[Date].GetDate(day, value2.Time.ToSystemDate), value1.Value)
        End If
        Return (result)
    End Function


    ''' <summary>
    ''' Convert a <see cref="TimeValue">TimeValue</see> in an appointment according to a referenceDay.
    ''' </summary>
    ''' <param name="value1">TimeValue</param>
    ''' <param name="key">Item key</param>
    ''' <param name="day">Day corresponding to the appointment.</param>
    ''' <returns>A <see cref="DCAppointment" /> instance.</returns>
	Friend Overridable Function TimeValuesToAppointment(ByVal ownerIdentifier As Integer, ByVal value1 As TimeValue,
										   ByVal key As String, ByVal day As DateTime) As DCAppointment
		Dim result = Tool.[Date].GetDate(day, value1.Time.ToSystemDate)
		Return (New DCAppointment(ownerIdentifier, key, result, GetTimeAtMidnight(result), value1.Value))
	End Function

	''' <summary>
	''' Set the time values for the given interval related to the appointments list.
	''' </summary>
	''' <param name="specialEvent">The special event.</param>
	''' <param name="owner">The schedule that holds the event value.</param>
	''' <param name="items">The appointments list.</param>
	''' <param name="defaultValue">The default value that can be used in the conversion.</param>
	''' <param name="valueType">The type of the value.</param>
	''' <param name="bound">The selected editor bound.</param>
	Public Overridable Sub SetTimeValues(ByVal specialEvent As SpecialEvent, ByVal owner As Schedule, ByVal items As Braretix.Shared.Collections.PowerList(Of DCAppointment), ByVal defaultValue As Object, ByVal valueType As Type, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
		Dim byteCount As Integer = 10

		For Each item As DCAppointment In items
			Dim pair = Me.AppointmentToTimeValues(owner, item, defaultValue, valueType, referenceDay, bound)
			specialEvent.ListOfTimeValues.Add(pair.Item(Interval.Start))
			specialEvent.ListOfTimeValues.Add(pair.Item(Interval.End))
			byteCount += 18
		Next
	End Sub


	''' <summary>
	''' Convert the SpecialEvent to its corresponding <see cref="SpecialDayEventItem">SpecialDayEventItem</see>.
	''' </summary>
	''' <param name="value">The specialEvent to convert.</param>
	''' <returns>The converted specialEvent.</returns>
	Friend Overridable Function GetSpecialDayEventItem(ByVal value As SpecialEvent) As SpecialDayEventItem
        Dim result As SpecialDayEventItem = Nothing

        If value.Period.CalendarReference IsNot Nothing Then
            result = Me.GetInitializedListViewItem(RecurringType.Reference, value.Period.CalendarReference.Name)
            ' Calendar references are stored one-based: InstanceId 1 is calendar index 0.
            ' AddSpecialDayEvent adds 1 and RefreshCalendarReferredBy subtracts 1 on the same
            ' basis.
            result.ReferenceIndex = value.Period.CalendarReference.InstanceId - 1
            result.DataType = RecurringType.Reference
            result.Name = value.Period.CalendarReference.Name


        Else
            result = GetSpecialDayEventItemByCalendarEntry(value.Period.CalendarEntry)
            result.Name = value.Period.CalendarEntry.Name
        End If

        ' The editor key is made sure of before EventAgentKey is read below.
        CheckScheduleEditorKey(Me.Application.ScheduleManager.Schedule)

        Dim ownerIdentifier As Integer = Me.Application.ScheduleManager.TableEventEditorManager.EventsManager.IdentifierID
        Dim key As String = Me.Application.ScheduleManager.Schedule.EventAgentKey

        Dim referenceDay As DateTime = Me.Application.ScheduleManager.TableEventEditorManager.EventsManager.GetFirstDayDate()

        For index As Integer = 0 To value.ListOfTimeValues.Count - 1 Step 2
            If CType(value.ListOfTimeValues(index), TimeValue).IsValidData Then
                Dim timeValue1 As TimeValue = CType(value.ListOfTimeValues(index), TimeValue)

                If index + 1 < value.ListOfTimeValues.Count Then
                    Dim timeValue2 As TimeValue = CType(value.ListOfTimeValues(index + 1), TimeValue)

                    ' Special events are placed on referenceDay. If the two values carried
                    ' different weekdays, the end moves to the following day. These assignments
                    ' change the TimeValue objects stored in value.ListOfTimeValues.
                    If timeValue1.StartWeekDay <> timeValue2.StartWeekDay Then
                        timeValue2.StartWeekDay = referenceDay.AddDays(1).DayOfWeek
                    Else
                        timeValue2.StartWeekDay = referenceDay.DayOfWeek
                    End If

                    timeValue1.StartWeekDay = referenceDay.DayOfWeek
                    result.Appointments.Add(TimeValuesToAppointment(ownerIdentifier, timeValue1, timeValue2, key, referenceDay))
                Else
                    result.Appointments.Add(TimeValuesToAppointment(ownerIdentifier, timeValue1, key, referenceDay))
                End If
            End If
        Next
        Return result
    End Function

    Friend Overridable Function GetSpecialDayEventItemByCalendarEntry(ByVal value As CalendarEntry) As SpecialDayEventItem

        Dim type As RecurringType = value.DataType()
        Dim result = Me.GetInitializedListViewItem(type, value.Name)
        result.DataType = type
        Select Case result.DataType
            Case RecurringType.Date
                Me.FillDateInfo(result, value.Date)
            Case RecurringType.WeekAndDay
                Me.FillWeekDay(result, value.WeekNDay)
            Case RecurringType.DateRange
                Me.FillDateRange(result, value.DateRange)
        End Select
        result.Name = value.Name
        Return result

    End Function

    Protected Sub FillDateInfo(ByVal item As SpecialDayEventItem, ByVal value As DateInfo)
        item.Year = DateInfo.ToYearEnum(value.Year)
        item.Month = DateInfo.ToMonthEnum(value.Month)
        item.Day = DateInfo.ToDayEnum(value.Day)
        item.WeekDay = DateInfo.ToWeekDayEnum(value.DayOfWeek)
    End Sub

    Protected Sub FillDateRange(ByVal item As SpecialDayEventItem, ByVal value As DateRange)
        item.SetDateRange(value)
    End Sub

    Protected Sub FillWeekDay(ByVal item As SpecialDayEventItem, ByVal value As WeekAndDayInfo)
        item.Month = WeekAndDayInfo.ToMonthEnum(value.Month)
        item.Week = WeekAndDayInfo.ToWeekEnum(value.Week)
        item.WeekDay = WeekAndDayInfo.ToWeekDayEnum(value.DayOfWeek)
    End Sub

    Protected Function GetInitializedListViewItem(ByVal value As RecurringType, ByVal name As String) As SpecialDayEventItem
        Return New SpecialDayEventItem(Me.Application, "1", Tool.[Enum].GetEnumDisplayName(value), "", name, Tool.[Enum].GetEnumDisplayName(ItemStats.DateActivate)) With {
                .Day = StaticDayMenu.Any,
                .Month = StaticMonthMenu.Any,
                .Week = StaticWeekMenu.Any,
                .WeekDay = StaticWeekDayMenu.Any,
                .Year = StaticYearMenu.Any
                }
    End Function

    ''' <summary>
    ''' Set the default value of the end of the specified item
    ''' </summary>
    ''' <param name="items">The items.</param>
    ''' <param name="defaultValue">The default value.</param>
    Protected Sub SetDefaultValue(ByVal items As MultipleItems(Of Interval, TimeValue), ByVal defaultValue As Object, ByVal valueType As Type)
        Dim valueScheduleType As ScheduleType
        valueScheduleType = Tool.Convert.GetScheduleType(items(Interval.Start).Value)
        ' A string default is stored as is. Any other default is converted using the schedule type
        ' of the start value, and no default gives an empty string. The end value is always marked
        ' EndOfPeriod.
        If defaultValue IsNot Nothing Then
            If TypeOf defaultValue Is String Then
                items(Interval.End).Value = defaultValue
            Else
                items(Interval.End).Value = Tool.Convert.ToValue(valueScheduleType, defaultValue.ToString(), valueType)
            End If

        Else 'use object default value
            items(Interval.End).Value = ""
        End If

        items(Interval.End).EndOfPeriod = True
    End Sub

    Protected Sub CheckDateIntervalInDay(ByVal item As DCAppointment, ByVal referenceDay As DateTime, ByVal bound As MultipleItems(Of Interval, DateTime))
        ' Clamps the appointment to the editor bounds and changes the appointment passed in.
        If item.StartDateTime < bound(Interval.Start) Then item.StartDateTime = bound(Interval.Start)
        If item.EndDateTime > bound(Interval.End) Then item.EndDateTime = bound(Interval.End)
    End Sub

    Private Function IsAtEndOfDay(ByVal value As DateTime) As Boolean
        Return value.Hour = 0 AndAlso value.Minute = 0 AndAlso value.Second = 0
    End Function

#Region "State Refresh"

    ''' <summary>
    ''' Start refreshing the state of the device.
    ''' </summary>
    Public Sub StartStateRefresh()
        If Not Me.SupportsBackgroundOperations() Then
            Return
        End If

        If Me.m_StateRefreshTimer Is Nothing Then
            Me.m_StateRefreshTimer = New System.Timers.Timer
            ' One third of the throttle interval: 15000 / 3 = 5000 ms by default. The interval is
            ' set only when the timer is created, so a later change to
            ' DeviceStateRefreshThrottleInterval affects only the error back-off check.
            Me.m_StateRefreshTimer.Interval = Me.DeviceStateRefreshThrottleInterval / 3
        End If
        Me.m_StateRefreshActive = True
        Me.m_StateRefreshTimer.Enabled = True
        Me.m_StateRefreshTimer.Start()
    End Sub


    ''' <summary>
    ''' Stops the refresh of the device state.
    ''' </summary>
    Public Sub StopStateRefresh()
        If Me.m_StateRefreshTimer Is Nothing Then
            Exit Sub
        End If
        SyncLock Me.m_StateRefreshLock
            Me.m_StateRefreshActive = False
            Me.m_StateRefreshTimer.Enabled = False
            Me.m_StateRefreshTimer.Stop()
        End SyncLock
    End Sub

    Private Sub m_StateRefreshTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_StateRefreshTimer.Elapsed
        Try
            ' After an error, polls are skipped until the throttle interval has passed since
            ' m_DeviceOnErrorDate. That field starts at its default value, so the first tick
            ' always passes.
            If DateTime.Now.Subtract(Me.m_DeviceOnErrorDate).TotalMilliseconds > Me.DeviceStateRefreshThrottleInterval Then
                ' System.Timers.Timer raises Elapsed on pool threads. Stopping during the device
                ' query keeps ticks from overlapping, and the Finally restarts the timer on every
                ' path, including skipped ticks, unless the refresh was stopped meanwhile.
                Me.m_StateRefreshTimer.Stop()
                ' Runs on a pool thread, so DeviceConnectionStateChanged handlers that touch
                ' controls must marshal to the UI thread.
                Me.DeviceIsConfigOnline = Me.DeviceIsOnline
            End If
        Catch ex As Exception
            ' Any failure marks the device offline and starts the back-off period.
            Me.DeviceIsConfigOnline = False
            Me.m_DeviceOnErrorDate = DateTime.Now
        Finally
            SyncLock Me.m_StateRefreshLock
                If Me.m_StateRefreshActive Then
                    Me.m_StateRefreshTimer.Start()
                End If
            End SyncLock
        End Try
    End Sub

#End Region

#Region "DeviceDateTime"

    Public Sub StartDeviceTimeRefresh()
        Try
            ' Failures are ignored so construction continues with the device unreachable. The
            ' DateTime is converted to String implicitly here, not through DeviceDateTimeFormat as
            ' on the timer.
            Me.DeviceTime = Me.GetDeviceDateTime()
        Catch ex As Exception
        End Try
        
        If Me.m_DeviceTimeTimer Is Nothing Then
            Me.m_DeviceTimeTimer = New System.Timers.Timer
            ' The clock is polled every 30000 ms.
            Me.m_DeviceTimeTimer.Interval = 30000
        End If
        Me.m_DeviceTimeRefreshActive = True
        Me.m_DeviceTimeTimer.Enabled = True
        Me.m_DeviceTimeTimer.Start()
    End Sub


    Public Sub StopDeviceTimeRefresh()
        If Me.m_DeviceTimeTimer Is Nothing Then
            Exit Sub
        End If
        SyncLock Me.m_StateRefreshLock
            Me.m_DeviceTimeRefreshActive = False
            Me.m_DeviceTimeTimer.Enabled = False
            Me.m_DeviceTimeTimer.Stop()
        End SyncLock
    End Sub

    Private Sub m_DeviceTimeTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_DeviceTimeTimer.Elapsed
        Try
            ' The clock back-off after an error is six times the throttle interval: 6 * 15000 =
            ' 90000 ms by default.
            If DateTime.Now.Subtract(Me.m_DeviceOnErrorDate).TotalMilliseconds > Me.DeviceStateRefreshThrottleInterval * 6 Then
                Me.m_DeviceTimeTimer.Stop()
                ' Raised on a pool thread. DeviceTimeChanged handlers, and the online flag set by
                ' a non-empty value, must not touch controls directly.
                Me.DeviceTime = Me.GetDeviceDateTime.ToString(Me.Application.DeviceDateTimeFormat)
            End If
        Catch ex As Exception
            Me.DeviceIsConfigOnline = False
            Me.m_DeviceOnErrorDate = DateTime.Now
        Finally
            SyncLock Me.m_StateRefreshLock
                If Me.m_DeviceTimeRefreshActive Then
                    Me.m_DeviceTimeTimer.Start()
                End If
            End SyncLock
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Refresh the schedules that are referred by the given calendar.
    ''' </summary>
    Public Sub RefreshCalendarReferredBy(ByVal calendar As Calendar)
        Dim schedules As New List(Of Schedule)
        For Each item As Schedule In Me.DataManager.Schedules.Values
            For Each eventItem As SpecialEvent In item.SpecialDayEvents
                ' Only calendar references count. A schedule referring to the same calendar twice
                ' appears twice, and the list is replaced on every call.
                If eventItem.Period IsNot Nothing _
                    AndAlso eventItem.Period.CalendarReference IsNot Nothing _
                    AndAlso eventItem.Period.CalendarReference.InstanceId - 1 = calendar.Index Then
                    schedules.Add(item)
                End If
            Next
        Next
        calendar.ReferredBy = schedules
    End Sub

    ''' <summary>
    ''' Refresh the referred schedules of all calendars
    ''' </summary>
    Public Sub RefreshCalendarsReferredBy()
        For Each calendar As Calendar In Me.DataManager.Calendars.Values
            RefreshCalendarReferredBy(calendar)
        Next
    End Sub

    '''<summary>
    '''Save the changed data from object 
    '''</summary>
    Public Overridable Sub SaveChangedData(ByVal index As DataCheckResults)
        WriteDataToDatabase(index)
    End Sub
#Region "Device Selector"
    Public Overridable Sub ResetSelectedObject(ByVal value As ISchedulerBinaryObject)
    End Sub
#End Region
End Class
End Namespace
