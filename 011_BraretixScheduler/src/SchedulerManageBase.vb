' Opens the scheduler editor modally for one schedule or calendar of a device and collects what
' was edited. The constructor picks a platform ObjectCreator from the device's services.
' ConfigureSchedule or ConfigureCalendar then calls InitializeUI, stores the request and shows the
' main form; its Shown event runs LoadData, whose loading dialog's Shown handler fills Items and
' selects the requested object. When the application raises "Closing", FillChangedList fills
' ChangedItems and refreshes SelectedObject, which ResultXml reads. Property changes pass through
' OnPropertyChanging, and the manager's own PropertyChanged handler keeps the Closing subscription
' on the current Application.
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Lon

Imports Braretix.Scheduler.PlatForms
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.PlatForms.IP2
Imports Braretix.Scheduler.PlatForms.IP
Imports Braretix.Scheduler.PlatForms.Bacnet
Imports Braretix.Scheduler.PlatForms.Lon
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime

Public Class SchedulerManageBase
	Implements IDisposable


#Region "Declaration"
	Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Model)
	Dim m_Application As SchedulerApplication
	Dim m_Device As IDevice
	Dim m_SelectedObject As ListItem
	Dim m_Form As Main
	''' <summary>
	''' Filled by FillChangedList on closing with fresh items for objects whose XML differs from the
	''' snapshot in m_Items.
	''' </summary>
	Dim m_ChangedItems As New List(Of ListItem)
	''' <summary>
	''' Snapshot of every schedule and calendar, taken by FillList while loading.
	''' </summary>
	Dim m_Items As New List(Of ListItem)
	Dim m_Disposed As Boolean = False
#End Region

#Region "ObjectCreator"
	Private m_ObjectCreator As Braretix.Scheduler.PlatForms.ObjectCreator
	Public Property ObjectCreator() As Braretix.Scheduler.PlatForms.ObjectCreator
		Get
			Return m_ObjectCreator
		End Get
		Set(value As Braretix.Scheduler.PlatForms.ObjectCreator)
			m_ObjectCreator = value
		End Set
	End Property
#End Region

#Region "Property"
	''' <summary>
	''' Like the other settable properties, the setter only routes the change through
	''' OnPropertyChanging, which raises PropertyChanged when Tool.RunTime.OnPropertyChanging
	''' accepts it.
	''' </summary>
	Public Property Disposed() As Boolean
		Get
			Return m_Disposed
		End Get
		Protected Friend Set(ByVal value As Boolean)
			OnPropertyChanging(m_Disposed, value, NameOf(Disposed))
		End Set
	End Property
	Public Property Form() As Main
		Get
			Return m_Form
		End Get
		Protected Set(value As Main)
			OnPropertyChanging(m_Form, value, NameOf(Form))
		End Set
	End Property

	Public Property SelectedObject() As ListItem
		Get
			Return m_SelectedObject
		End Get
		Set(value As ListItem)
			OnPropertyChanging(m_SelectedObject, value, NameOf(SelectedObject))
		End Set
	End Property

	Public Property Application() As SchedulerApplication
		Get
			Return m_Application
		End Get
		Set(value As SchedulerApplication)
			OnPropertyChanging(m_Application, value, NameOf(Application))
		End Set
	End Property

	Public Property Device() As IDevice
		Get
			Return m_Device
		End Get
		Set(ByVal value As IDevice)
			OnPropertyChanging(m_Device, value, NameOf(Device))
		End Set
	End Property

	Public ReadOnly Property ChangedItems() As List(Of ListItem)
		Get
			Return m_ChangedItems
		End Get
	End Property

	Public ReadOnly Property Items() As List(Of ListItem)
		Get
			Return m_Items
		End Get
	End Property
#End Region

#Region "Sub New"
	''' <summary>
	''' Checked in order: an IP2 REST graphics service wins, then a BACnet service (IP creator only
	''' when the IP graphics service is also present), then a LON service. A type lookup that yields
	''' Nothing skips its case, and if no case matches ObjectCreator stays Nothing.
	''' </summary>
	Public Sub New(ByVal device As IDevice)

		Dim ipDeviceGfxType = ReflectionTools.GetTypeIfLoadable("Braretix.Gpl.Model.Platforms.IP.Rest.RestGfxService, RALNEZO.Gpl.Model.IP")
		Dim ip2DeviceGfxType = ReflectionTools.GetTypeIfLoadable("Braretix.Gpl.Model.Platforms.IP2.Rest.RestGfxService, RALNEZO.Gpl.Model.IP2")
		Select Case True
			Case (ip2DeviceGfxType IsNot Nothing AndAlso device.GetService(ip2DeviceGfxType) IsNot Nothing)
				ObjectCreator = New IP2ObjectCreator(device)
			Case device.GetService(Of IBacnetService) IsNot Nothing
				If ipDeviceGfxType IsNot Nothing AndAlso device.GetService(ipDeviceGfxType) IsNot Nothing Then
					ObjectCreator = New BacnetIPObjectCreator(device)
				Else
					ObjectCreator = New BacnetObjectCreator(device)
				End If
			Case device.GetService(Of ILonService) IsNot Nothing
				ObjectCreator = New LonObjectCreator(device)
		End Select

		Me.Device = device
	End Sub
#End Region

#Region "Initialize User interface"
	''' <summary>
	''' Disposes any previous application and form first, so each configure call starts with a new
	''' window; the name dictionaries come from SetNames and may be Nothing.
	''' </summary>
	Protected Overridable Sub InitializeUI()
		Dim itshDataAccessDll As String = Nothing
		SchedulerApplicationRuntimeManager.InitializeDll(itshDataAccessDll)

		Tool.RunTime.Clear()
		If Application IsNot Nothing Then Application.Dispose()
		If Form IsNot Nothing Then Form.Dispose()
		Dim mainForm As New Main()
		Application = New SchedulerApplication(mainForm.MainControl1, m_ScheduleNames, m_CalendarNames)
		Me.Form = CType(Application.MainForm, Main)
		Application.AsPlugin = False
	End Sub

#End Region

#Region "COnfigure Main Function"
	''' <summary>
	''' The request is kept in private properties because the Shown handler runs later, inside the
	''' modal loop; only the first xml argument is used, and none gives an empty string. ShowDialog
	''' blocks until the editor closes, so the handler is removed only afterwards.
	''' </summary>
	Sub ConfigurationScheduleCalendar(objectType As ControlType, obejctIndex As Integer, ParamArray xml() As String)

		InitializeUI()
		Me.ConfigType = objectType
		Me.ObjectIndex = obejctIndex
		Me.InputXml = If(xml.Length > 0, xml(0), String.Empty)
		AddHandler Form.Shown, AddressOf FormShown
		Me.Form.ShowDialog()
		RemoveHandler Form.Shown, AddressOf FormShown
	End Sub
#End Region


#Region "Public Method For Configure Schedule"
	''' <summary>
	''' Loading stays True for the whole load, including the modal loading dialog.
	''' </summary>
	Private Sub FormShown(sender As Object, e As EventArgs)
		Application.Loading = True
		LoadData()
		Application.Loading = False
	End Sub

	Public Sub ConfigureSchedule(index As Integer)
		ConfigurationScheduleCalendar(ControlType.ScheduleType, index)
	End Sub

	Public Sub ConfigureSchedule(index As Integer, xml As String)
		ConfigurationScheduleCalendar(ControlType.ScheduleType, index, xml)
	End Sub

#End Region

#Region "Public Method For Configure Calendar"

	Public Sub ConfigureCalendar(index As Integer)
		ConfigurationScheduleCalendar(ControlType.CalendarType, index)
	End Sub

	Public Sub ConfigureCalendar(index As Integer, xml As String)
		ConfigurationScheduleCalendar(ControlType.CalendarType, index, xml)
	End Sub

#End Region

#Region "Xml Results"
	''' <summary>
	''' FillChangedList replaces SelectedObject on closing, so after the dialog this reads the
	''' object's state at that moment; with nothing selected the result is empty.
	''' </summary>
	Public Function ResultXml() As String
		If SelectedObject Is Nothing Then
			Return String.Empty
		Else
			Return SelectedObject.Xml
		End If
	End Function


#End Region


#Region "Interface IDispose"
	''' <summary>
	''' Disposed is set outside the check, so a second call skips all cleanup; the creator's
	''' collections are emptied and its device dropped before the creator is released.
	''' </summary>
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Disposed Then
			If disposing Then
				' dispose any references here
				If Application IsNot Nothing Then
					Application.Dispose()
				End If

				m_Device = Nothing


				If m_ObjectCreator IsNot Nothing Then
					m_ObjectCreator.Calendars.Clear()
					m_ObjectCreator.Schedules.Clear()
					m_ObjectCreator.Device = Nothing
					m_ObjectCreator = Nothing
				End If
			End If

			'dispose all unmanaged resources here
		End If
		Disposed = True
	End Sub


#Region "Close Method"
	''' <summary>
	''' Empties the creator's collections and drops its device but, unlike Dispose, keeps the
	''' creator and the application.
	''' </summary>
	Public Sub Clear()
		If m_ObjectCreator IsNot Nothing Then
			m_ObjectCreator.Calendars.Clear()
			m_ObjectCreator.Schedules.Clear()

			m_ObjectCreator.Device = Nothing

		End If
	End Sub


#End Region

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

#Region "Event Handler"
	Private Sub AddEventHandlers()
		AddHandler Application.PropertyChanged, AddressOf SchedulerApplication_PropertyChanged
	End Sub

	Private Sub RemoveEventHandlers()
		RemoveHandler Application.PropertyChanged, AddressOf SchedulerApplication_PropertyChanged
	End Sub

	''' <summary>
	''' On "Closing" the handler unsubscribes first, so a repeated Closing from the same application
	''' doesn't refill the list, then takes the change snapshot.
	''' </summary>
	Private Sub SchedulerApplication_PropertyChanged(sender As Object, e As PropertyChangedArgs)
		Select Case e.PropertyName
			Case "Closing"
				RemoveEventHandlers()
				FillChangedList()
		End Select
	End Sub

	''' <summary>
	''' When Application is replaced, the Closing subscription moves from the old instance to the
	''' new one; this is what wires the handler when InitializeUI assigns Application and the change
	''' is accepted.
	''' </summary>
	Private Sub SchedulerManager_PropertyChanged(sender As Object, e As PropertyChangedArgs) Handles Me.PropertyChanged
		Select Case e.PropertyName
			Case NameOf(Application)
				If e.OldPropertyValue IsNot Nothing Then
					RemoveHandler CType(e.OldPropertyValue, SchedulerApplication).PropertyChanged, AddressOf SchedulerApplication_PropertyChanged
				End If
				If e.NewPropertyValue IsNot Nothing Then
					AddHandler CType(e.NewPropertyValue, SchedulerApplication).PropertyChanged, AddressOf SchedulerApplication_PropertyChanged
				End If
		End Select
	End Sub

	''' <summary>
	''' The event args carry the new value before the old one; False means the change was refused
	''' and no event was raised.
	''' </summary>
	Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
		If Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
			Return True
		End If
		Return False
	End Function

	Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)
#End Region

#Region "Fill Items"
	''' <summary>
	''' Rebuilds the snapshot, schedules first and then calendars, each named by the platform key
	''' for its index.
	''' </summary>
	Private Sub FillList()

		Me.Items.Clear()

		For Each item As Model.Data.ISchedulerBinaryObject In Me.Application.PlatForm.DataManager.Schedules.Values
			Me.Items.Add(New ListItem(item, Me.Application.PlatForm.GetScheduleKey(item.Index), False))
		Next

		For Each item As Model.Data.ISchedulerBinaryObject In Me.Application.PlatForm.DataManager.Calendars.Values
			Me.Items.Add(New ListItem(item, Me.Application.PlatForm.GetCalendarKey(item.Index), False))
		Next

	End Sub

	''' <summary>
	''' Each snapshot item is compared with its live object's ToXml(False), and only differing ones
	''' are added, flagged True; items whose object is no longer found are skipped. The selection is
	''' rebuilt from the live object so ResultXml sees the edits.
	''' </summary>
	Private Sub FillChangedList()
		Dim obj As Model.Data.ISchedulerBinaryObject = Nothing
		Me.ChangedItems.Clear()
		For Each item In Me.Items
			obj = Me.Application.GetSchedulerObject(item.Type, item.Index)
			If obj IsNot Nothing Then
				If item.IsDataChanged(obj.ToXml(False)) Then Me.ChangedItems.Add(New ListItem(obj, item.Name, True))
			End If
		Next

		If Me.SelectedObject IsNot Nothing Then Me.SelectedObject = New ListItem(Me.Application.GetSchedulerObject(Me.SelectedObject.Type, Me.SelectedObject.Index), Me.SelectedObject.Name, True)
	End Sub
#End Region


#Region "Names Implementation"
	Private m_ScheduleNames As Dictionary(Of Integer, String)
	Private m_CalendarNames As Dictionary(Of Integer, String)

	Public Sub SetNames(schedules As Dictionary(Of Integer, String), calendars As Dictionary(Of Integer, String))
		m_ScheduleNames = schedules
		m_CalendarNames = calendars
	End Sub

	''' <summary>
	''' Applies the names given through SetNames only to indexes the creator holds; other indexes
	''' and Nothing dictionaries are ignored.
	''' </summary>
	Private Sub LoadNamesFromGfx()
		If (m_ScheduleNames IsNot Nothing) Then
			For Each scheduleIndex As Integer In m_ScheduleNames.Keys
				If (ObjectCreator.Schedules.ContainsKey(scheduleIndex)) Then
					Dim schedule As Model.Data.Schedule = ObjectCreator.Schedules(scheduleIndex)
					If (Not schedule.Name.Equals(m_ScheduleNames(scheduleIndex))) Then
						schedule.Name = m_ScheduleNames(scheduleIndex)
					End If
				End If
			Next
		End If

		If (m_CalendarNames IsNot Nothing) Then
			For Each calendarIndex As Integer In m_CalendarNames.Keys
				If (ObjectCreator.Calendars.ContainsKey(calendarIndex)) Then
					Dim calendar As Model.Data.Calendar = ObjectCreator.Calendars(calendarIndex)
					If (Not calendar.Name.Equals(m_CalendarNames(calendarIndex))) Then
						calendar.Name = m_CalendarNames(calendarIndex)
					End If
				End If
			Next
		End If
	End Sub
#End Region


#Region "Load Data"


	''' <summary>
	''' Runs when the loading dialog is shown, with sender being that dialog; if the requested
	''' object is missing, the first available object of the same type is selected instead.
	''' </summary>
	Private Sub LoadDataDuringModalFormShown(sender As Object, e As EventArgs)

		Me.Application.Device = Me.Device
		FillList()

		Dim dataObject As Model.Data.ISchedulerBinaryObject = Nothing

		dataObject = Me.Application.GetSchedulerObject(ConfigType, ObjectIndex)
		Dim found As Boolean = dataObject IsNot Nothing
		If (Not found) Then
			dataObject = Me.Application.GetFirstAvailableObject(ConfigType, True)
		End If

		' Input XML is applied only to the requested object, never to the fallback, so it isn't
		' written into a different schedule or calendar.
		If (Not String.IsNullOrEmpty(InputXml)) Then
			If (found) Then
				dataObject.LoadXml(InputXml, True, False)
			End If
		End If

		If (dataObject IsNot Nothing) Then
			Dim name As String = If(dataObject.ObjectType = UI.Enums.ControlType.ScheduleType, Application.PlatForm.GetScheduleKey(dataObject.Index), Application.PlatForm.GetCalendarKey(dataObject.Index))
			Me.SelectedObject = New ListItem(dataObject, name, True)
			Me.Application.SelectObject(SelectedObject)
		End If

		LoadNamesFromGfx()

		' Lets pending messages run and pauses briefly before closing the loading dialog.
		Windows.Forms.Application.DoEvents()
		Threading.Thread.Sleep(30)
		CType(sender, Windows.Forms.Form).Close()

		If (Not found) Then

			' The index is shown 1-based, and slot {2} holds the quoted name plus a space, or
			' nothing: ObjectIndex 4 named Lobby gives "The schedule 'Lobby' with index 5 was not
			' found in device."
			Dim msg As String = "The {0} {2}with index {1} was not found in device."
			If (ConfigType = ControlType.ScheduleType) Then
				msg = String.Format(msg, "schedule", ObjectIndex + 1, If(m_ScheduleNames IsNot Nothing AndAlso m_ScheduleNames.ContainsKey(ObjectIndex), String.Format("'{0}' ", m_ScheduleNames(ObjectIndex)), ""))
			Else
				msg = String.Format(msg, "calendar", ObjectIndex + 1, If(m_CalendarNames IsNot Nothing AndAlso m_CalendarNames.ContainsKey(ObjectIndex), String.Format("'{0}' ", m_CalendarNames(ObjectIndex)), ""))
			End If
			' Cancel disables the application, which closes the main editor form right below.
			If DialogResult.Cancel = MessageBox.Show(msg, ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) Then
				Me.Application.Disabled = True
			End If
		End If

		If Me.Application.Disabled Then
			Me.Application.MainForm.Close()
		End If
	End Sub

	''' <summary>
	''' Disabled is reset first so a cancel from an earlier run doesn't close this one; Using
	''' disposes the dialog once it has closed.
	''' </summary>
	Private Sub LoadData()

		Me.Application.Disabled = False

		Using dialog As New LoadingData
			Me.Application.LoadingData = dialog
			dialog.Owner = Me.Application.MainForm
			dialog.SchApplication = Me.Application

			AddHandler dialog.Shown, AddressOf LoadDataDuringModalFormShown
			dialog.ShowDialog()
			RemoveHandler dialog.Shown, AddressOf LoadDataDuringModalFormShown

		End Using
	End Sub

#End Region

#Region "New"
	''' <summary>
	''' These keep the request between ConfigurationScheduleCalendar and the Shown handler.
	''' </summary>
	Private Property ConfigType As ControlType
	Private Property ObjectIndex As Integer
	Private Property InputXml As String
#End Region

End Class
