' Abstract base that computes a device's flash layout for schedules and calendars: record sizes,
' total sizes, per-index offsets, name offsets and checksum area sizes. The constructor first
' calls the subclass's LoadDeviceTemplate to set counts and limits. InitializationParameters then
' derives the stored lengths and the type and value offsets from those counts. The Get methods
' recompute from the current counts on each call, so they follow changes made through
' SetObjectDimension; the stored length properties keep their values from construction. The type
' attribute names the three concrete subclasses.
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Scheduler.Model.Enums
Imports NLog


Namespace Model.Data
<Enums.Type(GetType(Bacnet.BacnetSchedulerDimension), GetType(Lon.LonSchedulerDimension), GetType(IP.BacnetIPSchedulerDimension))>
Public MustInherit Class SchedulerDimension

    Protected Property Logger As Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Model)

    ''' <summary>
    ''' True unless a subclass clears m_OfflineSupported in LoadDeviceTemplate.
    ''' </summary>
    Public ReadOnly Property OfflineSupported As Boolean
        Get
            Return m_OfflineSupported
        End Get
    End Property

    ''' <summary>
    ''' Set by InitializationParameters to one byte past ScheduleTypeOffset.
    ''' </summary>
    Public Property ScheduleValueOffset As Integer
        Get
            Return Me.m_ScheduleValueOffset
        End Get
        Protected Set(value As Integer)
            Me.m_ScheduleValueOffset = value
        End Set
    End Property
    Private m_ScheduleValueOffset As Integer

    Public Property ScheduleTypeOffset As Integer
        Get
            Return Me.m_ScheduleTypeOffset
        End Get
        Protected Set(value As Integer)
            Me.m_ScheduleTypeOffset = value
        End Set
    End Property
    Private m_ScheduleTypeOffset As Integer


    Public Property FileId As Integer
        Get
            Return m_FileId
        End Get
        Protected Set(value As Integer)
            m_FileId = value
        End Set
    End Property
    Private m_FileId As Integer

    Public Property CalendarsFlashOffset As Integer
        Get
            Return m_CalendarsFlashOffset
        End Get
        Protected Set(value As Integer)
            m_CalendarsFlashOffset = value
        End Set
    End Property
    ''' <summary>
    ''' Default start of the calendar area; it stays in effect unless LoadDeviceTemplate replaces
    ''' it.
    ''' </summary>
    Private m_CalendarsFlashOffset As Integer = 19914

    Public Property SchedulesFlashOffset As Integer
        Get
            Return m_SchedulesFlashOffset
        End Get
        Protected Set(value As Integer)
            m_SchedulesFlashOffset = value
        End Set
    End Property
    ''' <summary>
    ''' Default start of the schedule area, which GetScheduleOffset adds to every schedule index.
    ''' </summary>
    Private m_SchedulesFlashOffset As Integer = 20814

    ''' <summary>
    ''' The setter is Friend, so only code in this assembly changes the count through the property;
    ''' SetObjectDimension writes the field directly.
    ''' </summary>
    Public Property MaxNumberOfCalendars As Integer
        Get
            Return m_MaxNumberOfCalendars
        End Get
        Friend Set(value As Integer)
            m_MaxNumberOfCalendars = value
        End Set
    End Property
    Private m_MaxNumberOfCalendars As Integer = 0

    Public Property MaxNumberOfSchedules As Integer
        Get
            Return m_MaxNumberOfSchedules
        End Get
        Friend Set(value As Integer)
            m_MaxNumberOfSchedules = value
        End Set
    End Property
    Private m_MaxNumberOfSchedules As Integer = 0

    ''' <summary>
    ''' Only the MaxNumber counts enter the layout arithmetic in this class; the MaxLimit values are
    ''' set by subclasses but not read here.
    ''' </summary>
    Public Property MaxLimitNumberOfCalendarEntries As Integer
        Get
            Return m_MaxLimitNumberOfCalendarEntries
        End Get
        Protected Set(value As Integer)
            m_MaxLimitNumberOfCalendarEntries = value
        End Set
    End Property
    Private m_MaxLimitNumberOfCalendarEntries As Integer = 0


    Public Property MaxNumberOfCalendarEntries As Integer
        Get
            Return m_MaxNumberOfCalendarEntries
        End Get
        Protected Set(value As Integer)
            m_MaxNumberOfCalendarEntries = value
        End Set
    End Property
    Private m_MaxNumberOfCalendarEntries As Integer = 0

    Public Property MaxLimitNumberOfScheduleSpecialDays As Integer
        Get
            Return m_MaxLimitNumberOfScheduleSpecialDays
        End Get
        Protected Set(value As Integer)
            m_MaxLimitNumberOfScheduleSpecialDays = value
        End Set
    End Property
    Private m_MaxLimitNumberOfScheduleSpecialDays As Integer = 0

    Public Property MaxNumberOfScheduleSpecialDays As Integer
        Get
            Return m_MaxNumberOfScheduleSpecialDays
        End Get
        Protected Set(value As Integer)
            m_MaxNumberOfScheduleSpecialDays = value
        End Set
    End Property
    Private m_MaxNumberOfScheduleSpecialDays As Integer = 0

    ''' <summary>
    ''' Stored once by InitializationParameters, whereas GetCalendarLength recomputes on each call.
    ''' </summary>
    Public Property CalendarLength As Integer
        Get
            Return m_CalendarLength
        End Get
        Protected Set(value As Integer)
            m_CalendarLength = value
        End Set
    End Property
    Private m_CalendarLength As Integer

    Public Property CalendarsLength As Integer
        Get
            Return m_CalendarsLength
        End Get
        Protected Set(value As Integer)
            m_CalendarsLength = value
        End Set
    End Property
    Private m_CalendarsLength As Integer

    Public Property ScheduleLength As Integer
        Get
            Return m_ScheduleLength
        End Get
        Protected Set(value As Integer)
            m_ScheduleLength = value
        End Set
    End Property
    Private m_ScheduleLength As Integer

    Public Property SchedulesLength As Integer
        Get
            Return m_SchedulesLength
        End Get
        Protected Set(value As Integer)
            m_SchedulesLength = value
        End Set
    End Property
    Private m_SchedulesLength As Integer

    Protected m_OfflineSupported As Boolean = True

    ''' <summary>
    ''' Calls the overridable LoadDeviceTemplate from the constructor, so the subclass override runs
    ''' before the subclass's own field initializers and constructor body.
    ''' </summary>
    Public Sub New(value As DeviceTemplate)
        ' Perform specific by devices type
        LoadDeviceTemplate(value)
        ' Must follow LoadDeviceTemplate, because the lengths depend on the counts set there.
        InitializationParameters()
    End Sub

    ' ********************************************************************************
    ' Method Name : InitializationParameters
    ' Description : All devices
    ' ********************************************************************************
    Protected Sub InitializationParameters()
        ' Calls the overridable getters, so subclass sizes apply. For the IP dimension (5
        ' schedules, 5 calendars, 6 special days, 6 entries) this gives ScheduleLength 814,
        ' SchedulesLength 4070, CalendarLength 87, CalendarsLength 435, ScheduleTypeOffset 776 and
        ' ScheduleValueOffset 777.
        ScheduleLength = GetScheduleLength()
        SchedulesLength = ScheduleLength * MaxNumberOfSchedules
        CalendarLength = GetCalendarLength()
        CalendarsLength = CalendarLength * MaxNumberOfCalendars
        ' The type byte sits 5 bytes before the end of the base record (391 - 386), and the value
        ' byte follows it.
        ScheduleTypeOffset = 386 + MaxNumberOfScheduleSpecialDays * 65  '385->386
        ScheduleValueOffset = ScheduleTypeOffset + 1
    End Sub

    '********************************************************************************
    ' Method Name : GetScheduleLength
    '********************************************************************************
    Public Overridable Function GetScheduleLength() As Integer
        ' 391 fixed bytes plus 65 per special day, so 6 days give 781.
        Return 391 + MaxNumberOfScheduleSpecialDays * 65 '390->391
    End Function


    '********************************************************************************
    ' Method Name : GetCalendarLength
    '********************************************************************************
    Public Overridable Function GetCalendarLength() As Integer
        ' 9 bytes per calendar entry, so 6 entries give 54.
        Return Me.MaxNumberOfCalendarEntries * 9
    End Function

    '********************************************************************************
    ' Method Name : GetSchedulesLength
    '********************************************************************************
    Public Function GetSchedulesLength() As Integer
        ' Uses the current count, so after SetObjectDimension the result can differ from the
        ' stored SchedulesLength.
        Return MaxNumberOfSchedules * GetScheduleLength()
    End Function

    '********************************************************************************
    ' Method Name : GetCalendarsLength
    '********************************************************************************
    Public Function GetCalendarsLength() As Integer
        Return MaxNumberOfCalendars * GetCalendarLength()
    End Function

    '********************************************************************************
    ' Method Name : GetScheduleOffset
    '********************************************************************************
    Public Function GetScheduleOffset(index As Integer) As Integer
        ' Records are laid end to end from SchedulesFlashOffset; with the default offset and a
        ' length of 781, index 2 starts at 20814 + 1562 = 22376.
        Return index * GetScheduleLength() + SchedulesFlashOffset
    End Function

    '********************************************************************************
    ' Method Name : GetCalendarOffset
    '********************************************************************************
    Public Function GetCalendarOffset(index As Integer) As Integer
        ' With the default offset and 6 entries, calendar index 1 starts at 19914 + 54 = 19968.
        Return index * GetCalendarLength() + CalendarsFlashOffset
    End Function

    '********************************************************************************
    ' Method Name : GetCalendarNameOffset
    '********************************************************************************
    Public Function GetCalendarNameOffset() As Integer
        ' Same formula as the base calendar length, so the name begins right after the entries.
        Return MaxNumberOfCalendarEntries * 9
    End Function

    '********************************************************************************
    ' Method Name : GetScheduleNameOffset
    '********************************************************************************
    Public Function GetScheduleNameOffset() As Integer
        ' Equals the base schedule length, so the name follows the special days.
        Return 391 + MaxNumberOfScheduleSpecialDays * 65
    End Function

    '********************************************************************************
    ' Method Name : GetCrc32Length
    '********************************************************************************
    Public Function GetCrc32Length() As Integer
        ' 4 bytes for each schedule and each calendar, so 5 of each give 40.
        Return (MaxNumberOfCalendars + MaxNumberOfSchedules) * 4
    End Function

    Public Function GetSchedulesRcr32Length() As Integer
        ' The schedules' share of GetCrc32Length.
        Return MaxNumberOfSchedules * 4
    End Function

    Public Function GetCalendarsRcr32Length() As Integer
        ' The calendars' share of GetCrc32Length.
        Return MaxNumberOfCalendars * 4
    End Function

    ''' <summary>
    ''' Writes the backing fields directly and does not rerun InitializationParameters, so only the
    ''' Get methods reflect the new counts.
    ''' </summary>
    Public Sub SetObjectDimension(numberSchedules As Integer, numberCanlendars As Integer)
        Me.m_MaxNumberOfSchedules = numberSchedules
        Me.m_MaxNumberOfCalendars = numberCanlendars
    End Sub

    ''' <summary>
    ''' Subclasses set counts, limits and flash offsets here; it runs before
    ''' InitializationParameters.
    ''' </summary>
    Protected MustOverride Sub LoadDeviceTemplate(value As DeviceTemplate)

    ''' <summary>
    ''' Limits of the LON and BACnet devices: the template's schedule and calendar components give
    ''' the counts (5 each when absent); 6 special days and 6 calendar entries per object.
    ''' </summary>
    Protected Sub LoadEventLimits(value As DeviceTemplate)
        ' A Nothing template gives Nothing components, so both counts fall back to 5; a component
        ' reporting 0 events also gives 5.
        Dim schedules = TryCast(If(value Is Nothing, Nothing, value.GetComponent(GetType(ScheduleComponent))), ScheduleComponent)
        Dim calendars = TryCast(If(value Is Nothing, Nothing, value.GetComponent(GetType(CalendarComponent))), CalendarComponent)
        MaxNumberOfSchedules = If(schedules Is Nothing OrElse schedules.NumberOfEvents = 0, 5, schedules.NumberOfEvents)
        MaxNumberOfCalendars = If(calendars Is Nothing OrElse calendars.NumberOfEvents = 0, 5, calendars.NumberOfEvents)
        MaxNumberOfScheduleSpecialDays = 6
        MaxNumberOfCalendarEntries = 6
        ' Here the limits equal the per-object counts, unlike the IP dimension, which raises them
        ' to Integer.MaxValue.
        MaxLimitNumberOfScheduleSpecialDays = 6
        MaxLimitNumberOfCalendarEntries = 6
    End Sub

End Class

End Namespace
