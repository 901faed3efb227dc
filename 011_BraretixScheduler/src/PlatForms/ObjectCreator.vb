' Serves as the abstract base for platform data creators: it registers itself as the single
' DataManager instance, builds the scheduler dimension from a device template and fills the shared
' schedule and calendar collections with objects made by the subclass. Subclasses supply device
' byte I/O, database access, the template, the occupancy list and the GetObjectInstance factory.
' The constructor runs in a fixed order: clear enum lists, set the device, clear shared
' collections if the device changed, register as the instance, set date defaults, then
' InitializeDeviceConfig. Because that last step calls overridden members from the base
' constructor, those overrides run before the derived constructor body.
Imports System.Collections.Generic
Imports System.Xml

Imports Braretix.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Scheduler.UI
Imports NLog

Namespace PlatForms
    Public MustInherit Class ObjectCreator
        Implements IDataCreator

        Dim m_Device As IDevice
        Dim m_SchedulerDimension As SchedulerDimension

        Dim m_DateFormat As String
        ''' <summary>
        ''' Starts one week after construction and is replaced through the SpecialDayDate property.
        ''' </summary>
        Dim m_SpecialDayDate As Date 'définie par l'utilisateur 

        Protected Property Logger As Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Model)

#Region "Abstract Methods"
        Public MustOverride Function ReadBinaryArrayFromDevice(offset As Integer, length As Integer) As Byte() Implements IDataCreator.ReadBinaryArrayFromDevice
        Public MustOverride Sub WriteBinaryArrayToDevice(value() As Byte, offset As Integer) Implements IDataCreator.WriteBinaryArrayToDevice

        Public MustOverride Sub ReadSchedulesFromDatabase()
        Public MustOverride Sub ReadScheduleFromDatabase(value As Model.Data.Schedule)

        Public MustOverride Sub WriteXmlToDatabase(xml As String, name As String)
        Public MustOverride Function ReadXmlFromDatabase(name As String) As String

        Protected MustOverride Function GetDeviceTemplate() As DeviceTemplate

        Public MustOverride Function GetOccupancyList() As EnumEditorList

        Public MustOverride Sub AddSchedule(index As Integer)
        Public MustOverride Sub AddCalendar(index As Integer)
        Public MustOverride Function GetAtributeNumericValueName() As String Implements IDataCreator.GetAtributeNumericValueName

        Public MustOverride Function IsDeviceOnline(fresh As Boolean) As Boolean Implements IDataCreator.IsDeviceOnline
        Friend MustOverride Function GetObjectInstance(Of T)(ParamArray args As Object()) As T Implements IDataCreator.GetObjectInstance
#End Region

#Region "Property"

        Public Property SpecialDayDate As Date Implements IDataCreator.SpecialDayDate
            Get
                Return m_SpecialDayDate
            End Get
            Set(value As Date)
                m_SpecialDayDate = value
            End Set
        End Property

        Public Property DateFormat As String Implements IDataCreator.DateFormat
            Get
                Return m_DateFormat
            End Get
            Set(value As String)
                m_DateFormat = value
            End Set
        End Property
        Public Property SchedulerDimension As SchedulerDimension Implements IDataCreator.SchedulerDimension
            Get
                Return m_SchedulerDimension
            End Get
            Set(value As SchedulerDimension)
                m_SchedulerDimension = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the shared DataManager field rather than per-instance state, so loaded calendars
        ''' outlive a creator when the next one targets the same device.
        ''' </summary>
        Public ReadOnly Property Calendars As Calendars Implements IDataCreator.Calendars
            Get
                Return DataManager.m_Calendars
            End Get
        End Property
        Public ReadOnly Property Schedules As Schedules Implements IDataCreator.Schedules
            Get
                Return DataManager.m_Schedules
            End Get
        End Property
        Public Property Device As IDevice Implements IDataCreator.Device
            Get
                Return m_Device
            End Get
            Set(value As IDevice)
                m_Device = value
            End Set
        End Property
        ''' <summary>
        ''' Always False for this base class.
        ''' </summary>
        Public ReadOnly Property OnlineOperation As Boolean Implements IDataCreator.OnlineOperation
            Get
                Return False
            End Get
        End Property

#End Region

        Public Sub New(value As IDevice)
            ' Init list values
            Braretix.Scheduler.Tool.[Enum].Clear()
            Device = value
            ' DataManager.Instance here is still the previous creator, so shared collections are
            ' kept only when the new device is the very same object reference.
            If DataManager.Instance IsNot Nothing AndAlso value IsNot DataManager.Instance.Device Then
                DataManager.Instance.Calendars.Clear()
                DataManager.Instance.Schedules.Clear()
            End If
            ' Replaces any earlier creator, so later DataManager calls reach this one.
            DataManager.Instance = Me 'pour avoir juste une instance
            DateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
            ' Constructed on a Monday at 10:00, this gives the following Monday at 10:00, keeping
            ' the time of day from Now.
            SpecialDayDate = Now.AddDays(7)

            InitializeDeviceConfig()
        End Sub
        Public Sub InitializeData(config As SchedulerDimension)

            ' Right after construction Instance is Me, so this clears only when called on a
            ' creator that has since been replaced.
            If DataManager.Instance IsNot Nothing AndAlso Device IsNot DataManager.Instance.Device Then

                DataManager.Instance.Calendars.Clear()
                DataManager.Instance.Schedules.Clear()
            End If

            ' Fills only an empty collection; with MaxNumberOfSchedules = 4 it adds keys 0 to 3,
            ' each built with its index, and a non-empty collection is left unchanged even if the
            ' dimension differs.
            If Schedules.Count = 0 Then

                For index = 0 To config.MaxNumberOfSchedules - 1
                    Schedules.Add(index, GetObjectInstance(Of Model.Data.Schedule)(index))
                Next
            End If

            If Calendars.Count = 0 Then
                For index = 0 To config.MaxNumberOfCalendars - 1
                    Calendars.Add(index, GetObjectInstance(Of Model.Data.Calendar)(index))
                Next
            End If
        End Sub


        Protected Function GetScheduleDatabaseName(index As Integer) As String
            ' Naming is delegated to PlatForm so schedule database names stay consistent across
            ' subclasses.
            Return PlatForm.GetScheduleDatabaseName(index)
        End Function

        Protected Function GetCalendarDatabaseName(index As Integer) As String
            Return PlatForm.GetCalendarDatabaseName(index)
        End Function


        Protected Sub InitializeDeviceConfig()

            ' Order matters: the dimension needs the template, and InitializeData needs the
            ' dimension for its maximum counts.
            Dim template As DeviceTemplate = GetDeviceTemplate()

            m_SchedulerDimension = GetObjectInstance(Of SchedulerDimension)(template)

            Tool.[Enum].SetDefaultEnum(GetOccupancyList)

            InitializeData(SchedulerDimension)

        End Sub

        Public Sub ReadTimeValues(owner As Model.Data.Schedule, root As XmlElement, items As ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.TimeValue)) Implements IDataCreator.ReadTimeValues
            ' Requires items to be a PowerList; any other collection type makes the cast throw.
            CType(items, PowerList(Of Braretix.Network.Data.Bacnet.TimeValue)).Clear()
            Dim bStartTime As Boolean = False

            For Each timeValuesElement As XmlElement In root.SelectNodes("TimeValues/TimeValue")

                Dim tv = GetObjectInstance(Of Model.Data.TimeValue)(owner)
                tv.ReadXml(timeValuesElement)

                ' Valid entries alternate start and end flags, beginning with False, and skipped
                ' entries do not toggle; for valid A, invalid B, valid C, A is a start and C an
                ' end.
                If tv.IsValidData Then
                    tv.EndOfPeriod = bStartTime
                    bStartTime = Not bStartTime
                    CType(items, PowerList(Of Braretix.Network.Data.Bacnet.TimeValue)).Add(tv)
                End If
            Next
        End Sub

        Protected Overridable Function CalendarExists(index As Integer) As Boolean Implements IDataCreator.CalendarExists
            ' Once calendars exist, only their keys count. With none loaded, any index from 0
            ' through MaxNumberOfCalendars - 1 is accepted.
            If Calendars IsNot Nothing AndAlso Calendars.Count > 0 Then

                For Each _Index In Calendars.Keys
                    If _Index = index Then
                        Return True
                    End If
                Next
            ElseIf index < SchedulerDimension.MaxNumberOfCalendars AndAlso index >= 0 Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' The base version ignores the list, so only subclasses that override it act on resource
        ''' references.
        ''' </summary>
        Protected Overridable Sub SetResourceReferences(list As List(Of ResourceUsageInfo)) Implements IDataCreator.SetResourceReferences
            'nothing to do but basic
        End Sub
    End Class
End Namespace
