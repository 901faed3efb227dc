' Holds a device's schedule and calendar configuration resources and serves them to the scheduler
' editor as its data holder, keyed by "Schedule" or "Calendar" plus the resource index.
' SetScheduleCalendarResource fills the two dictionaries. InitializeUI then passes the resource
' names and this object itself to a new SchedulerApplication, so the editor reads and writes XML
' through ReadXmlFromDatabase and WriteXmlToDatabase. The transform methods hand database XML to
' the BACnet IP schedule and calendar converters. GetFormat maps a schedule's value type to a port
' format and registers custom enumerations in the project.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI

Public Class ScheduleCalendarObjectsManager
	Inherits SchedulerManageBase
	Implements IScheduleCalendarDataHolder, IScheduleXmlDatabaseTransformService, ICalendarXmlDatabaseTransformService

#Region "Property"

	''' <summary>
	''' Keys are "Schedule" &amp; Index, e.g. index 3 gives "Schedule3"; ScheduleExists, the prefix
	''' tests and SetScheduleCalendarResource all rely on this form.
	''' </summary>
	Private m_Schedules As New Dictionary(Of String, IScheduleXmlConfigurationResource)
	''' <summary>
	''' Same key form as m_Schedules, with the "Calendar" prefix.
	''' </summary>
	Private m_Calendars As New Dictionary(Of String, ICalendarXmlConfigurationResource)

	Public ReadOnly Property Schedules() As Dictionary(Of String, IScheduleXmlConfigurationResource)
		Get
			Return m_Schedules
		End Get
	End Property

	Public ReadOnly Property Calendars() As Dictionary(Of String, ICalendarXmlConfigurationResource)
		Get
			Return m_Calendars
		End Get
	End Property
#End Region

#Region "Sub New"
	Public Sub New(ByVal value As IDevice)
		MyBase.New(value)
	End Sub
#End Region
	''' <summary>
	''' Names are set before SchedulerApplication is built so the base LoadNamesFromGfx can apply
	''' them; Me is passed to the application instead of the two name dictionaries the base
	''' InitializeUI passes.
	''' </summary>
	Protected Overrides Sub InitializeUI()
		Dim dllPath As String = Nothing
		SchedulerApplicationRuntimeManager.InitializeDll(dllPath)

		Braretix.Scheduler.Tool.RunTime.Clear()
		Dim mainForm As New Main
		SetNames(GetScheduleNames(), GetCalendarNames())
		Application = New SchedulerApplication(mainForm.MainControl1, Me)
		Me.Form = CType(Application.MainForm, Main)
		Application.AsPlugin = False
	End Sub


#Region "Implement IScheduleCalendarDataHolder"
	Public Function ReadXmlFromDatabase(name As String) As String Implements IScheduleCalendarDataHolder.ReadXmlFromDatabase
		Dim value As String

		' The name prefix picks the dictionary, so "Calendar2" reads Calendars; a name with
		' neither prefix, or an unknown key, yields an empty string rather than an error, and
		' because StartsWith is case-sensitive "schedule2" is not matched.
		Select Case True
			Case name.StartsWith("Schedule")
				If Schedules.ContainsKey(name) Then
					value = Schedules(name).XmlConfiguration.Value
				Else
					value = String.Empty
				End If
			Case name.StartsWith("Calendar")
				If Calendars.ContainsKey(name) Then
					value = Calendars(name).XmlConfiguration.Value
				Else
					value = String.Empty
				End If
			Case Else
				value = String.Empty
		End Select
		Return value

	End Function


	''' <summary>
	''' Only overwrites the XML of resources already present; an unknown name or prefix is ignored
	''' and no entry is created.
	''' </summary>
	Public Sub WriteXmlToDatabase(xml As String, name As String) Implements IScheduleCalendarDataHolder.WriteXmlToDatabase
		Select Case True
			Case name.StartsWith("Schedule")
				If Schedules.ContainsKey(name) Then
					Schedules(name).XmlConfiguration.Value = xml
				End If

			Case name.StartsWith("Calendar")
				If Calendars.ContainsKey(name) Then
					Calendars(name).XmlConfiguration.Value = xml
				End If
		End Select
	End Sub


	Public Function IsDeviceDatabaseContains(name As String) As Boolean Implements IScheduleCalendarDataHolder.IsDeviceDatabaseContains

		Select Case True
			Case name.StartsWith("Schedule")
				Return Schedules.ContainsKey(name)
			Case name.StartsWith("Calendar")
				Return Calendars.ContainsKey(name)
			Case Else
				Return False
		End Select
	End Function

	Public Sub RemoveDatabase(name As String) Implements IScheduleCalendarDataHolder.RemoveDatabase
	End Sub

	''' <summary>
	''' Maps each resource's Index to its Name; indexes cannot collide here because
	''' SetScheduleCalendarResource already keys the dictionary on them.
	''' </summary>
	Public Function GetScheduleNames() As Dictionary(Of Integer, String) Implements IScheduleCalendarDataHolder.GetScheduleNames

		Dim dic As New Dictionary(Of Integer, String)
		For Each item As IScheduleXmlConfigurationResource In m_Schedules.Values
			dic.Add(item.Index, item.Name)
		Next

		Return dic
	End Function

	Public Function GetCalendarNames() As Dictionary(Of Integer, String) Implements IScheduleCalendarDataHolder.GetCalendarNames
		Dim dic As New Dictionary(Of Integer, String)
		For Each item As ICalendarXmlConfigurationResource In m_Calendars.Values
			dic.Add(item.Index, item.Name)
		Next

		Return dic
	End Function

	''' <summary>
	''' Builds the same key as SetScheduleCalendarResource, e.g. index 2 checks "Schedule2".
	''' </summary>
	Public Function ScheduleExists(index As Integer) As Boolean Implements IScheduleCalendarDataHolder.ScheduleExists
		Return Schedules.ContainsKey("Schedule" & index)
	End Function
	Public Function CalendarExists(index As Integer) As Boolean Implements IScheduleCalendarDataHolder.CalendarExists
		Return Calendars.ContainsKey("Calendar" & index)
	End Function

	''' <summary>
	''' used by schedulers generator
	''' get the xml content of default database
	''' </summary>
	Public Function GetDefaultScheduleXml(index As Integer) As String Implements IScheduleXmlDatabaseTransformService.GetDefaultScheduleXml
		Return Model.Data.IP.BacnetIPSchedule.GetDefaultDatabaseXml(index)
	End Function
	''' <summary>
	''' The references are stored on the shared DataManager instance before converting; the calendar
	''' transforms below take no references and make no such call.
	''' </summary>
	Public Function TransformScheduleXmlToDeviceXml(xml As String, resourceReferences As List(Of ResourceUsageInfo)) As String Implements IScheduleXmlDatabaseTransformService.TransformScheduleXmlToDeviceXml
		Model.Data.DataManager.Instance.SetResourceReferences(resourceReferences)
		Return Model.Data.IP.BacnetIPSchedule.TransformDatabaseXmlToDeviceXml(xml)
	End Function
	Public Function TransformScheduleXmlToDeviceJson(xml As String, resourceReferences As List(Of ResourceUsageInfo)) As String Implements IScheduleXmlDatabaseTransformService.TransformScheduleXmlToDeviceJson
		Model.Data.DataManager.Instance.SetResourceReferences(resourceReferences)
		Return Model.Data.IP.BacnetIPSchedule.TransformDatabaseXmlToDeviceJson(xml)
	End Function


	Public Function GetFormat(xml As String, project As Braretix.Gpl.Model.Project) As PortFormat Implements IScheduleXmlDatabaseTransformService.GetFormat
		' A schedule with index -1 is created only to parse the XML and read its value type.
		Dim schedule As Model.Data.Schedule = ObjectCreator.GetObjectInstance(Of Model.Data.Schedule)(ScheduleType.Enumerated, -1)
		schedule.LoadXml(xml, False, False)
		' Boolean schedules get BooleanFormat, Enumerated ones an enum format, and any other type
		' returns Nothing.
		Select Case schedule.TypeCode
			Case ScheduleType.Boolean
				Return New BooleanFormat
			Case ScheduleType.Enumerated
				' Occupancy maps to a fixed standard enumeration; every other enum type is
				' mirrored into the project's custom enumerations.
				If schedule.Type.Name.Equals("Occupancy") Then
					Return New EnumFormat("GE", "Bacnet.Standard.Occupancy")
				Else
					' An existing enumeration of the same name is emptied and refilled, so
					' repeated calls don't duplicate members; otherwise a new one is added to the
					' project.
					Dim e As Enumeration = project.CustomEnumerations.GetEnumerationFromName(schedule.Type.Name)
					If e Is Nothing Then
						e = New Enumeration(schedule.Type.Name)
						project.CustomEnumerations.Enumerations.Add(e)
					Else
						e.Members.Clear()
					End If
					' Each member's DisplayNameAttribute supplies the shown name and the numeric
					' value.
					For Each member As [Enum] In [Enum].GetValues(schedule.Type)
						Dim nameAttribute As Model.Enums.DisplayNameAttribute = Braretix.Scheduler.Tool.Attribute.GetDisplayNameAttribute(member)
						e.Members.Add(New FixedValueEnumerationMember(nameAttribute.DisplayName, nameAttribute.NumericValue))
					Next

					Return New EnumFormat(project.CustomEnumerations.ManagerKey, e.Key)
				End If
			Case Else
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' used by schedulers generator
	''' get the xml content of default database
	''' </summary>
	Public Function GetDefaultCalendarXml(index As Integer) As String Implements ICalendarXmlDatabaseTransformService.GetDefaultCalendarXml
		Return Model.Data.IP.BacnetIPCalendar.GetDefaultDatabaseXml(index)
	End Function
	Public Function TransformCalendarXmlToDeviceXml(xml As String) As String Implements ICalendarXmlDatabaseTransformService.TransformCalendarXmlToDeviceXml
		Return Model.Data.IP.BacnetIPCalendar.TransformDatabaseXmlToDeviceXml(xml)
	End Function
	Public Function TransformCalendarXmlToDeviceJson(xml As String) As String Implements ICalendarXmlDatabaseTransformService.TransformCalendarXmlToDeviceJson
		Return Model.Data.IP.BacnetIPCalendar.TransformDatabaseXmlToDeviceJson(xml)
	End Function


	''' <summary>
	''' Sorts resources into the two dictionaries by interface; an item implementing both goes to
	''' Schedules only, and one implementing neither is skipped. Dictionary.Add throws
	''' ArgumentException on an existing key, e.g. when the same schedule is passed twice, because
	''' nothing here clears the dictionaries.
	''' </summary>
	Public Sub SetScheduleCalendarResource(items As List(Of ResourceUsageInfo))
		For Each item As ResourceUsageInfo In items
			Select Case True
				Case TypeOf item Is IScheduleXmlConfigurationResource
					Schedules.Add("Schedule" & item.Index, item)
				Case TypeOf item Is ICalendarXmlConfigurationResource
					Calendars.Add("Calendar" & item.Index, item)
			End Select
		Next
	End Sub

#End Region

End Class
