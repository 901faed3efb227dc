Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Scheduler.Model.Data.IP
Imports Braretix.Scheduler.UI

Namespace PlatForms.IP
''' <summary>
''' Object creator for BACnet IP devices. Schedules and calendars are created as BacnetIPSchedule
''' and BacnetIPCalendar and are keyed by the same index they carry.
''' </summary>
Public Class BacnetIPObjectCreator
	Inherits ObjectCreator

	Private m_DeviceTemplate As DeviceTemplate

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

	''' <summary>
	''' Gets or sets the dimension of the scheduler.
	''' </summary>
	''' <value>The dimension of the scheduler.</value>
	Public Shadows Property SchedulerDimension As BacnetIPSchedulerDimension
		Get
			' DirectCast throws InvalidCastException if the base holds a dimension that is not a
			' BacnetIPSchedulerDimension.
			Return DirectCast(MyBase.SchedulerDimension, BacnetIPSchedulerDimension)
		End Get
		Set(value As BacnetIPSchedulerDimension)
			MyBase.SchedulerDimension = value
		End Set
	End Property

	''' <inheritdoc />
	Public ReadOnly Property DeviceTemplate() As DeviceTemplate
		Get
			Return Me.m_DeviceTemplate
		End Get
	End Property

#Region "Abstract members implementation"

	''' <summary>
	''' Creates and adds in the <see cref="SchedulerDimension"/> a calendar.
	''' </summary>
	''' <param name="index">The index of the calendar.</param>
	Public Overrides Sub AddCalendar(index As Integer)
		MyBase.Calendars.Add(index, New Model.Data.IP.BacnetIPCalendar(index))
	End Sub

	''' <summary>
	''' Creates and add in the <see cref="SchedulerDimension"/> a schedule.
	''' </summary>
	''' <param name="index">The index of the schedule.</param>
	Public Overrides Sub AddSchedule(index As Integer)
		MyBase.Schedules.Add(index, New Model.Data.IP.BacnetIPSchedule(index))
	End Sub

	''' <inheritdoc />
	Protected Overrides Function GetDeviceTemplate() As DeviceTemplate
		' Returns the stored template and does not look one up from the device, unlike the Lon
		' creator.
		Return m_DeviceTemplate
	End Function

	''' <inheritdoc />
	Friend Overrides Function GetObjectInstance(Of T)(ParamArray args() As Object) As T
		Return BacnetIPDataManager.GetInstance(Of T)(args)
	End Function

	''' <inheritdoc />
	Public Overrides Function GetOccupancyList() As EnumEditorList
		Return BacnetIPPlatForm.GetOccupancy()
	End Function
#End Region

#Region ""

	''' <summary>
	''' Initializes a new instance of the <see cref="BacnetIPObjectCreator" /> class.
	''' </summary>
	''' <param name="value">The device where are objects resides.</param>
	Public Sub New(value As IDevice)
		MyBase.New(value)
	End Sub

	''' <inheritdoc />
	Public Overrides Function GetAtributeNumericValueName() As String
		' Attribute name used for numeric values on this platform.
		Return "bacnetNumeric"
	End Function

	''' <summary>
	''' Check if the current device is online.
	''' </summary>
	''' <returns><c>true</c> if the device is online, <c>false</c> if it is offline.</returns>
	Public Overrides Function IsDeviceOnline(fresh As Boolean) As Boolean
		' With no device, report offline without asking any service.
		If Me.Device Is Nothing Then
			Return False
		Else
			' fresh forces a RefreshState round trip before State is read. Otherwise the last
			' known state is used.
			If fresh Then
				Me.Device.GetService(Of IBacnetService)().RefreshState()
			End If

			' Only Operational counts as online. Exceptions from the service are not caught here,
			' unlike the Lon creator.
			Return Me.Device.GetService(Of IBacnetService)().State = DeviceStatus.Operational
		End If
	End Function

	''' <inheritdoc />
	Public Overrides Sub WriteBinaryArrayToDevice(value() As Byte, ByVal offset As Integer)
		Dim service As IDevice = Me.Device

	End Sub

	''' <inheritdoc />
	Public Overrides Function ReadBinaryArrayFromDevice(ByVal offset As Integer, ByVal length As Integer) As Byte()
		Return Nothing
	End Function

	''' <summary>
	''' Gets the schedule visible byte from the device.
	''' </summary>
	''' <param name="index">The index of the Schedule.</param>
	Public Function GetScheduleVisibleByte(ByVal index As Integer) As Byte
		' Reads one byte at the offset the dimension computes for this schedule index; a failed
		' read gives the hidden marker, as an offline device does.
		Dim data As Byte() = ReadBinaryArrayFromDevice(SchedulerDimension.GetScheduleVisibleByteOffset(index), 1)
		If data Is Nothing Then Return BacnetIPSchedule.BacnetObjectTypeHidden
		Return data(0)
	End Function

	''' <summary>
	''' Gets the calendar visible byte from the device.
	''' </summary>
	''' <param name="index">The index of the calendar.</param>
	Public Function GetCalendarVisibleByte(ByVal index As Integer) As Byte
		' Reads one byte at the offset the dimension computes for this calendar index; a failed
		' read gives 255, as an offline device does.
		Dim data As Byte() = ReadBinaryArrayFromDevice(SchedulerDimension.GetCalendarVisibleByteOffset(index), 1)
		If data Is Nothing Then Return &HFF
		Return data(0)
	End Function

	''' <inheritdoc />
	Public Overloads Overrides Sub ReadSchedulesFromDatabase()

	End Sub

	''' <inheritdoc />
	Public Overloads Overrides Sub ReadScheduleFromDatabase(ByVal value As Model.Data.Schedule)

	End Sub

	''' <inheritdoc />
	Public Overrides Sub WriteXmlToDatabase(xml As String, name As String)

	End Sub

	''' <inheritdoc />
	Public Overrides Function ReadXmlFromDatabase(name As String) As String
		Return String.Empty
	End Function

	''' <inheritdoc />
	Protected Overrides Function CalendarExists(index As Integer) As Boolean
		' Once a resource list is set, it alone decides existence. Entries that are not
		' ICalendarXmlConfigurationResource are skipped, and an empty list gives False rather than
		' the base result.
		If Me.m_CalendareXmlConfigurationResources IsNot Nothing Then
			For Each item As Gpl.Model.Configuration.ResourceUsageInfo In Me.m_CalendareXmlConfigurationResources
				Dim resource As Gpl.Model.Configuration.Common.ICalendarXmlConfigurationResource = TryCast(item, Gpl.Model.Configuration.Common.ICalendarXmlConfigurationResource)
				If resource IsNot Nothing AndAlso resource.Index = index Then
					Return True
				End If
			Next

			Return False
		Else
			' No resource list set, so defer to the base lookup.
			Return MyBase.CalendarExists(index)
		End If
	End Function

	Private m_CalendareXmlConfigurationResources As List(Of Gpl.Model.Configuration.ResourceUsageInfo) = Nothing

	''' <summary>
	''' Replaces the list. Passing Nothing makes CalendarExists fall back to the base lookup again.
	''' </summary>
	Protected Overrides Sub SetResourceReferences(list As List(Of Gpl.Model.Configuration.ResourceUsageInfo))
		Me.m_CalendareXmlConfigurationResources = list
	End Sub

#End Region
End Class
End Namespace
