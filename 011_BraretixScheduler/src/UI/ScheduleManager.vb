' Coordinates the scheduler's week, month, list, table-editor, effective-date-range and
' default-value managers around the currently selected schedule. Setting Application, which the
' constructor does, raises this class's own PropertyChanged, and the class's own handler then
' builds every manager and wires their events, so construction drives initialization.
' Notifications from the managers and from the selected schedule go to SchedulePropertyChanged,
' which re-raises some of them, clears the editor or refreshes the month view's selection days. A
' change of type arms a timer; on its fourth tick it checks the boolean type and rebuilds the
' event agents held in the shared RunTime.EventAgents collections.
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Tool
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Items

Namespace UI
  Public Class ScheduleManager
    Implements IDisposable
    Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.UI)
    ''' <summary>
    ''' Backing field for Application. AddHandlers and RemoveHandlers subscribe through this field
    ''' directly rather than through the property.
    ''' </summary>
    Private m_Application As SchedulerApplication
    Private m_Disposed As Boolean
    Private m_WeekViewManager As Managers.WeekViewManager
    Private m_MonthViewManager As Managers.MonthViewManager
    Private m_ListViewManager As Managers.ListViewManager

    Private m_TableEventEditorManager As Managers.TableEventEditorManager
    Private m_Manual As Boolean
    Private m_ScheduleEffectiveDateRangeManager As Managers.ScheduleEffectiveDateRangeManager
    Private m_Schedule As Model.Data.Schedule
    ''' <summary>
    ''' Created at the end of Initialization and driven only by TimerScheduleTypeOn. Until
    ''' Initialization runs it is Nothing.
    ''' </summary>
    Private WithEvents TimerScheduleType As Timer
    ''' <summary>
    ''' Counts ticks modulo 4 since the timer was last armed, so the deferred type work runs on the
    ''' fourth tick.
    ''' </summary>
    Private m_TimerScheduleTypeCount As Integer

#Region "Properties"
    Public Property ScheduleDefaultValueManager As Managers.ScheduleDefaultValueManager
    ''' <summary>
    ''' Both this and EditorType read straight through Schedule, so they need a schedule to be
    ''' assigned first.
    ''' </summary>
    Friend ReadOnly Property EnumType As Type
      Get
        Return Schedule.Type
      End Get
    End Property
    Public ReadOnly Property EditorType As EditorType
      Get
        Return Tool.Convert.ModelToEditor(Schedule.TypeCode)
      End Get
    End Property

    ''' <summary>
    ''' None of these setters writes its field itself. Each passes the field and the new value to
    ''' OnPropertyChanging, which raises PropertyChanged only when RunTime.OnPropertyChanging
    ''' reports a change.
    ''' </summary>
    Public Property Schedule As Model.Data.Schedule
      Get
        Return m_Schedule
      End Get
      Protected Set(value As Model.Data.Schedule)
        OnPropertyChanging(m_Schedule, value)
      End Set
    End Property

    Public Property ScheduleEffectiveDateRangeManager As Managers.ScheduleEffectiveDateRangeManager
      Get
        Return m_ScheduleEffectiveDateRangeManager
      End Get
      Protected Set(value As Managers.ScheduleEffectiveDateRangeManager)
        OnPropertyChanging(m_ScheduleEffectiveDateRangeManager, value)
      End Set
    End Property

    Protected Property Manual As Boolean
      Get
        Return m_Manual
      End Get
      Set(value As Boolean)
        OnPropertyChanging(Me.m_Manual, Value)
      End Set
    End Property

    Public Property WeekViewManager As Managers.WeekViewManager
      Get
        Return Me.m_WeekViewManager
      End Get
      Protected Set(ByVal value As Managers.WeekViewManager)
        Me.OnPropertyChanging(Me.m_WeekViewManager, value)
      End Set
    End Property

    Public Property MonthViewManager As Managers.MonthViewManager
      Get
        Return Me.m_MonthViewManager
      End Get
      Protected Set(ByVal value As Managers.MonthViewManager)
        Me.OnPropertyChanging(Me.m_MonthViewManager, value)
      End Set
    End Property

    Public Property ListViewManager As Managers.ScheduleListViewManager
      Get
        Return Me.m_ListViewManager
      End Get
      Protected Set(ByVal value As Managers.ScheduleListViewManager)
        Me.OnPropertyChanging(Me.m_ListViewManager, value)
      End Set
    End Property

    Public Property TableEventEditorManager As Managers.TableEventEditorManager
      Get
        Return Me.m_TableEventEditorManager
      End Get
      Protected Set(ByVal value As Managers.TableEventEditorManager)
        Me.OnPropertyChanging(Me.m_TableEventEditorManager, value)
      End Set
    End Property

    Public Property Disposed As Boolean
      Get
        Return Me.m_Disposed
      End Get
      Protected Set(ByVal value As Boolean)
        Me.OnPropertyChanging(Me.m_Disposed, value)
      End Set
    End Property

    Public Property Application As SchedulerApplication
      Get
        Return Me.m_Application
      End Get
      Protected Set(ByVal value As SchedulerApplication)
        Me.OnPropertyChanging(Me.m_Application, value)
      End Set
    End Property
#End Region

#Region "Events"

    Public Event PropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)

#End Region

    ''' <summary>
    ''' The owner is given its ScheduleManager before Application is assigned. That assignment
    ''' raises PropertyChanged, and ScheduleManager_PropertyChanged responds by calling
    ''' Initialization, so the owner already points at this manager when the managers are built.
    ''' </summary>
    Public Sub New(ByVal owner As SchedulerApplication)
      MyBase.New()
      owner.ScheduleManager = Me
      Application = owner
    End Sub

    ''' <summary>
    ''' ScheduleDefaultValueManager and the view managers must all exist before AddHandlers
    ''' subscribes to them. MonthViewManager and ScheduleEffectiveDateRangeManager are built here
    ''' but get no handler.
    ''' </summary>
    Private Sub Initialization()
      ScheduleDefaultValueManager = New Managers.ScheduleDefaultValueManager(Me)
      Me.WeekViewManager = New Managers.WeekViewManager(Me.Application, Me.Application.MainControl.[UltraDayView1])
      Me.MonthViewManager = New Managers.ScheduleMonthViewManager(Me.Application, Me.Application.MainControl.UltraMonthViewMulti1)
      Me.ListViewManager = New Managers.ScheduleListViewManager(Me.Application, Me.Application.MainControl.[UltraListView1])
      Me.TableEventEditorManager = New Managers.TableEventEditorManager(Me.Application, Application.MainControl.TableEventEditor1)
      Me.ScheduleEffectiveDateRangeManager = New Managers.ScheduleEffectiveDateRangeManager(Me.Application, Application.MainControl.UltraMonthViewMulti3)
      Attribute.FillActionCollection(Me, Me.Application.Functions)
      AddHandlers()
      ' The timer comes last, so TimerScheduleTypeOn can only run once Initialization has
      ' finished.
      TimerScheduleType = RunTime.GetNewTimer(Application.MainControl.ComponentsContainer, 60L)
    End Sub

    Private Sub AddHandlers()
      AddHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
      AddHandler ListViewManager.PropertyChanged, AddressOf SchedulePropertyChanged

      AddHandler WeekViewManager.PropertyChanged, AddressOf SchedulePropertyChanged
      AddHandler TableEventEditorManager.CalendarEntryManager.PropertyChanged, AddressOf SchedulePropertyChanged
      AddHandler TableEventEditorManager.PropertyChanged, AddressOf SchedulePropertyChanged
      AddHandler ScheduleDefaultValueManager.PropertyChanged, AddressOf SchedulePropertyChanged
    End Sub

    ''' <summary>
    ''' This mirrors AddHandlers so that every subscription made there is released. The schedule's
    ''' own subscription is removed separately in Dispose.
    ''' </summary>
    Private Sub RemoveHandlers()
      RemoveHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
      RemoveHandler ListViewManager.PropertyChanged, AddressOf SchedulePropertyChanged

      RemoveHandler WeekViewManager.PropertyChanged, AddressOf SchedulePropertyChanged
      RemoveHandler TableEventEditorManager.PropertyChanged, AddressOf SchedulePropertyChanged
      RemoveHandler TableEventEditorManager.CalendarEntryManager.PropertyChanged, AddressOf SchedulePropertyChanged
      RemoveHandler ScheduleDefaultValueManager.PropertyChanged, AddressOf SchedulePropertyChanged
    End Sub

    ''' <summary>
    ''' Handlers are detached before the managers are disposed, so a disposed manager cannot call
    ''' back into SchedulePropertyChanged. Disposed is set whether disposing is True or False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me.Disposed Then

        If disposing Then
          RemoveHandlers()
          If Me.Schedule IsNot Nothing Then
            RemoveHandler Me.Schedule.PropertyChanged, AddressOf SchedulePropertyChanged
          End If
          RunTime.Dispose(TableEventEditorManager)
          RunTime.Dispose(MonthViewManager)
          RunTime.Dispose(ScheduleDefaultValueManager)
          RunTime.Dispose(ScheduleEffectiveDateRangeManager)
          RunTime.Dispose(ListViewManager)
          RunTime.Dispose(WeekViewManager)
        End If
      End If
      Me.Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears the week view, list view and table editor. The month view and the effective-range
    ''' view are left as they are.
    ''' </summary>
    Public Sub Clear()
      Me.WeekViewManager.Clear()
      Me.ListViewManager.Clear()
      Me.TableEventEditorManager.Clear()
    End Sub

    Public Function GetValueEditor() As Infragistics.Win.EmbeddableEditorBase
      Return TableEventEditorManager.EventsManager.EventAgent.Editor
    End Function
    ''' <summary>
    ''' Each half has its own Try block, so a failure while filling the list still lets the week
    ''' view load. Any exception is logged and not rethrown.
    ''' </summary>
    Public Sub Load(weekEvents As List(Of Items.DCAppointment), specialDayEvents As List(Of SpecialDayEventItem), item As Model.Data.Schedule)
      Try
        ListViewManager.ListView.Items.Clear()
        Me.ListViewManager.AddItems(specialDayEvents)
      Catch ex As Exception
        Logger.Error("An error occurred while adding new special day event:", ex)
      End Try

      Try
        Me.WeekViewManager.AddItems(weekEvents)
      Catch ex As Exception
        Logger.Error("An error occurred while adding new schedule event:", ex)
      End Try

    End Sub
    ''' <summary>
    ''' The DayOfWeek value is cast by its number, with Sunday = 0 through Saturday = 6, to
    ''' StaticWeekDayMenu before the week view resolves the date.
    ''' </summary>
    Public Function GetWeekScheduleDate(index As DayOfWeek) As Date
      Return WeekViewManager.GetDate(CType(index, StaticWeekDayMenu))
    End Function

#Region "Event Handlers"
    ''' <summary>
    ''' CallerMemberName fills name with the calling property, for example "Schedule". That name is
    ''' the PropertyName that ScheduleManager_PropertyChanged switches on.
    ''' </summary>
    Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, <CallerMemberName> Optional name As String = Nothing) As Boolean
      If Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
        RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, reference, name))
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' This handles the class's own event, including events that SchedulePropertyChanged forwards.
    ''' A forwarded "TypeCode" or "Type" change therefore also arms the type timer.
    ''' </summary>
    Private Sub ScheduleManager_PropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged
      Select Case e.PropertyName
        Case NameOf(Application)
          If e.NewPropertyValue IsNot Nothing Then
            Initialization()
          End If
        Case NameOf(ScheduleManager.EditorType), NameOf(Model.Data.Schedule.TypeCode), NameOf(Model.Data.Schedule.Type)
          TimerScheduleTypeOn()
        Case NameOf(ScheduleManager.Schedule)
          ' The handler moves from the old schedule to the new one, so only the current schedule's
          ' changes reach SchedulePropertyChanged.
          If e.OldPropertyValue IsNot Nothing Then
            RemoveHandler CType(e.OldPropertyValue, Model.Data.Schedule).PropertyChanged, AddressOf SchedulePropertyChanged
          End If
          If e.NewPropertyValue IsNot Nothing Then
            AddHandler CType(e.NewPropertyValue, Model.Data.Schedule).PropertyChanged, AddressOf SchedulePropertyChanged
          End If
      End Select
    End Sub
    Private Sub ApplicationPropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)
      Select Case e.PropertyName

        ' Schedule changes only when the application selects a Schedule. Any other selected object
        ' leaves the current schedule in place.
        Case "SelectedDataObject"
          If TypeOf e.NewPropertyValue Is Model.Data.Schedule Then
            Me.Schedule = CType(e.NewPropertyValue, Model.Data.Schedule)
          End If
        Case NameOf(Model.Data.Schedule.EventAgentKey)
          SetSelectionDays()
      End Select
    End Sub

    ''' <summary>
    ''' This routes notifications from the managers and the schedule. Selection events are forwarded
    ''' only when the control type is ScheduleType, while edit, move and type events are always
    ''' forwarded.
    ''' </summary>
    Private Sub SchedulePropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)
      Select Case e.PropertyName
        Case "ListViewNoItemSelected"
          Me.TableEventEditorManager.Clear()
        Case "SelectedAppointments", NameOf(Model.Data.Schedule.EventAgentKey)
          If Application.ControlType = ControlType.ScheduleType Then
            RaiseEvent PropertyChanged(Me, e)
          End If
        Case "MoveSelctedItems", "TypeCode", "TimeSlotSelection", "AfterAppointmentEdited", "BeforeAppointmentEdited", "Type"
          RaiseEvent PropertyChanged(Me, e)
        Case "ItemSelection"
          If Application.ControlType = ControlType.ScheduleType Then
            RaiseEvent PropertyChanged(Me, e)
            SetSelectionDays()
          End If
        Case "ListViewItem"
          ' The list item that changed is taken from e.Owner. Selection days are recomputed
          ' afterwards because the list contents feed SetSelectionDays.
          ListViewManager.UpdateItems(DirectCast(e.Owner, SpecialDayEventItem))
          SetSelectionDays()
        Case "DefaultValueChanged"
          RaiseEvent PropertyChanged(Me, e)
        Case "ItemSelectionChanged"
          If Application.ControlType = ControlType.ScheduleType Then
            Me.TableEventEditorManager.OnItemSelectionChanged(e)
          End If
      End Select
    End Sub

#End Region

#Region "Types"
    Private Sub CheckBooleanType(value As EditorType)
      If value = EditorType.Boolean Then
        ' The type is replaced only if it is missing or is not a boolean enum. An existing boolean
        ' enum type is left as it is.
        If Schedule.Type Is Nothing OrElse Not Tool.Enum.IsBooleanEnum(Schedule.Type) Then
          Schedule.Type = Tool.Enum.Item("Boolean")
        End If
      End If
    End Sub
    ''' <summary>
    ''' The old key is captured before it is cleared, so both agent collections can drop it.
    ''' UpdateValueEditor then loads fresh agents and stores the new key.
    ''' </summary>
    Public Sub ResetEnum(ByVal value As Type)

      Me.Schedule.Type = value
      Dim key As String = Schedule.EventAgentKey
      Schedule.EventAgentKey = String.Empty
      RunTime.EventAgents(0).Remove(key)
      RunTime.EventAgents(1).Remove(key)
      UpdateValueEditor(Me.Schedule)
    End Sub

#End Region

#Region "ValueEditor"
    ''' <summary>
    ''' Handlers are detached first from agents of other value types. The week view returns the key,
    ''' which is stored only after both loads have run.
    ''' </summary>
    Public Sub UpdateValueEditor(value As Model.Data.Schedule)
      ResetHandlers(value.Type)
      Dim key As String = Me.WeekViewManager.LoadEventAgent(value)
      Me.TableEventEditorManager.EventsManager.LoadEventAgent(value)
      value.EventAgentKey = key
    End Sub

    ''' <summary>
    ''' Indices 0 and 1 are the two agent collections also used by ResetEnum. Types are compared by
    ''' reference, so only agents whose GetValueType is a different Type object lose their handlers.
    ''' </summary>
    Private Sub ResetHandlers(value As Type)
      Dim i As Integer
      For i = 0 To 1
        For Each item As Managers.EventAgent In RunTime.EventAgents(i).Values
          If item.GetValueType IsNot value Then
            item.RemoveHandlers()
          End If
        Next
      Next
    End Sub
#End Region

    Public Sub ConvertValue()
      If Me.Schedule IsNot Nothing Then
        Me.Schedule.ConvertValue(Me)
      End If
    End Sub

    Public Sub SetSelectionDays()
      ' Nothing happens for the calendar control type or while the platform or its data manager is
      ' missing.
      If Application.ControlType <> ControlType.CalendarType AndAlso Application.PlatForm IsNot Nothing AndAlso Application.PlatForm.DataManager IsNot Nothing Then
        Dim items As List(Of SpecialDayEventItem) = New List(Of SpecialDayEventItem)()

        ' The selected list items are used if any exist, otherwise every item. For example, with
        ' five items and two selected, only those two reach the month view.
        If Me.ListViewManager.ListView.SelectedItems.Count > 0 Then
          For Each item As SpecialDayEventItem In Me.ListViewManager.ListView.SelectedItems
            items.Add(item)
          Next
        Else
          For Each item As SpecialDayEventItem In Me.ListViewManager.ListView.Items
            items.Add(item)
          Next

        End If

        MonthViewManager.SetSelectionDays(items, Application.PlatForm.DataManager.Calendars)
      End If
    End Sub

    Public Sub LoadEventAgent(value As Model.Data.Schedule)
      UpdateValueEditor(value)
    End Sub
#Region "Timer"
    Private Sub TimerScheduleType_Tick(sender As Object, e As EventArgs) Handles TimerScheduleType.Tick
      If TimerScheduleType.Enabled Then
        ' After TimerScheduleTypeOn the count runs 1, 2, 3, 0, so the work below runs on the
        ' fourth tick. Re-arming resets the count, which pushes it back by another four ticks.
        m_TimerScheduleTypeCount = (m_TimerScheduleTypeCount + 1) Mod 4
        If m_TimerScheduleTypeCount <= 0 Then
          TimerScheduleType.Enabled = False
          CheckBooleanType(Me.EditorType)
          UpdateValueEditor(Schedule)
        End If
      End If
    End Sub

    Private Sub TimerScheduleTypeOn()
      m_TimerScheduleTypeCount = 0
      TimerScheduleType.Enabled = True
    End Sub
#End Region

#Region "DefaultValue"
    Public Sub SetEditorDefaultValue(item As Model.Data.Schedule)
      Dim value As Object = item.EventDefaultValue
      ' An empty default falls back to the enum's default item, or to 0 converted to the type: 0
      ' for Integer, 0.0 for Double.
      If value Is Nothing OrElse String.IsNullOrEmpty(CStr(value)) Then
        If item.Type.IsEnum Then
          value = Tool.Enum.GetEnumDefaultItem(item.Type)
        Else
          value = System.Convert.ChangeType(0, item.Type)
        End If
      End If
      ' The same value goes to both editors so that they agree.
      Me.TableEventEditorManager.EventsManager.DefaultValue = value
      Me.WeekViewManager.DefaultValue = value
    End Sub

    Public Sub OnEventDefaultValueChanged(value As Object)
      ' This acts on the data manager's selected object, not on the Schedule property.
      Dim item As Model.Data.Schedule = TryCast(Application.PlatForm.DataManager.SelectedDataObject, Model.Data.Schedule)
      If item IsNot Nothing Then
        ' Non-numeric input for a non-enum type is ignored. For example, "abc" on an Integer
        ' schedule changes nothing, while "5" is converted and pushed to the editors.
        If item.Type.IsEnum OrElse IsNumeric(value) Then
          item.EventDefaultValue = Tool.Convert.ToValue(CStr(value), item.Type)
          SetEditorDefaultValue(item)
        End If
      End If
    End Sub
#End Region
  End Class
End Namespace
