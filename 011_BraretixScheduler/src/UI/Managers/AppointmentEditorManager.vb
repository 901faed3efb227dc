' Keeps an AppointmentEditor control and a DCAppointment in step. The constructor stores the
' application and the editor. Initialization then picks up the start and end date editors, builds
' a ValueManager over the enum combo box, can add a ScheduleDefaultValueAgent, and subscribes to
' events. Setting Appointment raises PropertyChanged, which this class handles itself to load the
' appointment's editor and dates into the controls. Edits in the date controls flow back into the
' appointment, moved onto the appointment's day, and are announced as "AppointmentRange". A shared
' Manual flag stops the control writes made by this class from re-entering those update paths.
Imports Braretix.Scheduler.Model.Items
Imports Braretix.Scheduler.Tool
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinSchedule
Imports System.Windows.Forms

Imports Braretix.Scheduler.Utils

Namespace UI.Managers

  Public Class AppointmentEditorManager : Implements IDisposable

#Region "Members"

    Private _Logger As NLog.Logger
    Private m_AppointmentEditor As AppointmentEditor
    Private m_Appointment As Items.DCAppointment
    Private m_Application As SchedulerApplication
    Private m_Disposed As Boolean
    ''' <summary>
    ''' True while this class itself writes dates into the editors; the ValueChanged handlers return
    ''' early while it is set, so these writes are not treated as user edits.
    ''' </summary>
    Private m_Manual As Boolean
    Private m_Editor As Infragistics.Win.EmbeddableEditorBase
    Private m_DateTimeEditorStartTime As UltraDateTimeEditor
    Private m_DateTimeEditorEndTime As UltraDateTimeEditor
    Private m_EventAgentKey As String
    Private m_IsEnum As Boolean = False
    Private m_OwnerIdentifierId As Integer
    Private m_ValueManager As ValueManager
    Private m_DefaultValueAgent As ScheduleDefaultValueAgent
#End Region

#Region "Properties"

    Protected Property Logger As NLog.Logger
      Get
        Return _Logger
      End Get
      Set(value As NLog.Logger)
        _Logger = value
      End Set
    End Property

    Public Property DefaultValueAgent As ScheduleDefaultValueAgent
      Get
        Return m_DefaultValueAgent
      End Get
      Set(ByVal value As ScheduleDefaultValueAgent)
        OnPropertyChanging(m_DefaultValueAgent, value, "DefaultValueAgent")
      End Set
    End Property

    Public Property ValueManager As ValueManager
      Get
        Return m_ValueManager
      End Get
      Set(ByVal value As ValueManager)
        OnPropertyChanging(m_ValueManager, value, "ValueManager")
      End Set
    End Property

    Public Property OwnerIdentifierId As Integer
      Get
        Return m_OwnerIdentifierId
      End Get
      Protected Set(ByVal value As Integer)
        m_OwnerIdentifierId = value
      End Set
    End Property

    Public Overloads Property IsEnum As Boolean
      Get
        Return m_IsEnum
      End Get
      Set(ByVal value As Boolean)
        OnPropertyChanging(m_IsEnum, value, "IsEnum")
      End Set
    End Property

    ''' <summary>
    ''' Read from the schedule on each access, so it needs Application and its
    ''' ScheduleManager.Schedule to be set.
    ''' </summary>
    Public ReadOnly Property EventAgentKey As String
      Get
        Return Application.ScheduleManager.Schedule.EventAgentKey
      End Get
    End Property

    Public Property DateTimeEditorStartTime As UltraDateTimeEditor
      Get
        Return m_DateTimeEditorStartTime
      End Get
      Set(value As UltraDateTimeEditor)
        OnPropertyChanging(m_DateTimeEditorStartTime, value, "DateTimeEditorStartTime")
      End Set
    End Property

    Public Property DateTimeEditorEndTime As UltraDateTimeEditor
      Get
        Return m_DateTimeEditorEndTime
      End Get
      Set(value As UltraDateTimeEditor)
        OnPropertyChanging(m_DateTimeEditorEndTime, value, "DateTimeEditorEndTime")
      End Set
    End Property

    Public Property Editor As Infragistics.Win.EmbeddableEditorBase
      Get
        Return m_Editor
      End Get
      Set(value As Infragistics.Win.EmbeddableEditorBase)
        OnPropertyChanging(m_Editor, value, "Editor")
        ' Forwarded to ValueManager, so this setter can only be used after Initialization has
        ' created it.
        ValueManager.Editor = value
      End Set
    End Property

    Public Property Application As SchedulerApplication
      Get
        Return m_Application
      End Get
      Protected Set(ByVal value As SchedulerApplication)
        OnPropertyChanging(m_Application, value, "Application")
      End Set
    End Property

    Public Property Appointment As Items.DCAppointment
      Get
        Return m_Appointment
      End Get
      Set(ByVal value As Items.DCAppointment)
        OnPropertyChanging(m_Appointment, value, "Appointment")
        ' Forwarded only after OnPropertyChanging. When a change is reported, the PropertyChanged
        ' it raises has already run ScheduleManagerPropertyChanged, and with it InitializeDates.
        ValueManager.Appointment = value
      End Set
    End Property

    Public Property AppointmentEditor As AppointmentEditor
      Get
        Return m_AppointmentEditor
      End Get
      Set(ByVal value As AppointmentEditor)
        OnPropertyChanging(m_AppointmentEditor, value, "AppointmentEditor")
      End Set
    End Property

    Public Property Manual As Boolean
      Get
        Return m_Manual
      End Get
      Protected Set(ByVal value As Boolean)
        OnPropertyChanging(m_Manual, value, "Manual")
      End Set
    End Property

    Public Property Disposed As Boolean
      Get
        Return m_Disposed
      End Get
      Protected Set(ByVal value As Boolean)
        OnPropertyChanging(m_Disposed, value, "Disposed")
      End Set
    End Property


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Application and AppointmentEditor must be set before Initialization, which reads the
    ''' editor's child controls and the application's time format.
    ''' </summary>
    Public Sub New(owner As SchedulerApplication, value As AppointmentEditor, ownerId As Integer, manageDefaultValue As Boolean)
      Logger = NLog.LogManager.GetLogger(LoggerNameProvider.UI)
      Application = owner
      AppointmentEditor = value
      OwnerIdentifierId = ownerId
      Initialization(manageDefaultValue)
    End Sub

#End Region

#Region "Methods"

    Private Sub Initialization(manageDefaultValue As Boolean)
      ' The date editors are captured before AddHandlers, which subscribes to exactly these
      ' instances.
      DateTimeEditorStartTime = AppointmentEditor.DateTimeEditorStartTime
      DateTimeEditorEndTime = AppointmentEditor.DateTimeEditorEndTime
      ' Created before AddHandlers subscribes to its PropertyChanged and before any Editor or
      ' Appointment assignment forwards to it.
      ValueManager = New ValueManager(Application, AppointmentEditor.ComboBoxEnum, False)
      If manageDefaultValue Then
        DefaultValueAgent = New ScheduleDefaultValueAgent(Application, AppointmentEditor.ScheduleDefaultValue1)
        ' The default-value control is shown only when this manager also owns an agent for it.
        AppointmentEditor.ScheduleDefaultValue1.Visible = True
      End If
      AppointmentEditor.SetTimeFormat(Application.IsTimeOn24Hours)
      AddHandlers()
    End Sub

    Private Sub AddHandlers()
      AddHandler m_DateTimeEditorEndTime.ValueChanged, AddressOf DateTimeEditorEndTimeValueChanged
      AddHandler m_DateTimeEditorStartTime.ValueChanged, AddressOf DateTimeEditorStartTimeValueChanged
      ' Application and ValueManager events share one handler, which filters by property name.
      AddHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
      AddHandler ValueManager.PropertyChanged, AddressOf ApplicationPropertyChanged
    End Sub

    ''' <summary>
    ''' Mirrors AddHandlers one for one, detaching from the instances the fields hold at the time of
    ''' disposal.
    ''' </summary>
    Private Sub RemoveHandlers()
      RemoveHandler m_DateTimeEditorEndTime.ValueChanged, AddressOf DateTimeEditorEndTimeValueChanged
      RemoveHandler m_DateTimeEditorStartTime.ValueChanged, AddressOf DateTimeEditorStartTimeValueChanged
      RemoveHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
      RemoveHandler ValueManager.PropertyChanged, AddressOf ApplicationPropertyChanged
    End Sub

    ''' <summary>
    ''' Leaves the change test to RunTime.OnPropertyChanging. Only when it returns True is
    ''' PropertyChanged raised, carrying the new value and then the previous one, and that result is
    ''' returned.
    ''' </summary>
    Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String) As Boolean
      If RunTime.OnPropertyChanging(Me, reference, value, name) Then
        RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, reference, name))
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Reacts to this class's own PropertyChanged. Changes to a null value are ignored except for
    ''' "Editor". A new Appointment pulls in its Editor, which is forwarded to ValueManager, and
    ''' then loads its dates. The "AppointmentRange" and forwarded notifications fall through the
    ''' Select without effect.
    ''' </summary>
    Private Sub ScheduleManagerPropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged
      If e.NewPropertyValue Is Nothing AndAlso Not e.PropertyName.Equals("Editor") Then Exit Sub
      Select Case e.PropertyName
        Case "AppointmentEditor"
        Case "Appointment"
          Editor = Appointment.Editor
          InitializeDates()
        Case "Editor"
      End Select
    End Sub

    ''' <summary>
    ''' Filters events from both the application and ValueManager. A non-empty "EventAgentKey" calls
    ''' InitializeControls and is not passed on. "DefaultValueChanged" and "EventValueChanged" are
    ''' re-raised unchanged to this manager's listeners, and every other name is dropped.
    ''' </summary>
    Private Sub ApplicationPropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)
      Select Case e.PropertyName
        Case "EventAgentKey"
          If String.IsNullOrEmpty(e.NewPropertyValue) Then Exit Sub
          InitializeControls()
          Exit Sub
        Case "DefaultValueChanged", "EventValueChanged"
        Case Else
          Exit Sub
      End Select
      RaiseEvent PropertyChanged(Me, e)
    End Sub

    Private Sub InitializeControls()

    End Sub

    ''' <summary>
    ''' Handlers are detached before the controls are disposed; Disposed is set even when disposing
    ''' is False and nothing is released.
    ''' </summary>
    Protected Overloads Overridable Sub Dispose(disposing As Boolean)
      If Not Disposed Then
        If disposing Then
          RemoveHandlers()
          RunTime.Dispose(Me.AppointmentEditor)
          RunTime.Dispose(DateTimeEditorEndTime)
          RunTime.Dispose(DateTimeEditorStartTime)
        End If
      End If
      Disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Copies the appointment's dates into the editors under Manual so the resulting ValueChanged
    ''' events are ignored. It then hands the appointment to ValueManager and reinitializes it.
    ''' Failures are logged and swallowed, and Manual is cleared afterwards.
    ''' </summary>
    Private Sub InitializeDates()
      If Appointment Is Nothing Then Exit Sub
      Manual = True
      Try
        DateTimeEditorStartTime.DateTime = Appointment.StartDateTime
        DateTimeEditorEndTime.DateTime = Appointment.EndDateTime
        ValueManager.Appointment = Appointment
        ValueManager.Initialize()
      Catch ex As Exception
        Logger.Error("An error occurred while loading event editor setting:", ex)
      End Try
      Manual = False
    End Sub

    Private Sub DateTimeEditorEndTimeValueChanged(sender As Object, e As EventArgs)
      If Manual Then Return
      UpdateEndTime()
    End Sub

    Private Sub DateTimeEditorStartTimeValueChanged(sender As Object, e As EventArgs)
      If Manual Then Return
      UpdateStartTime()
    End Sub

    ''' <summary>
    ''' Runs only for user edits. If the editor already equals the appointment's start, nothing
    ''' changes. Otherwise the value is moved onto the appointment's day and written back to the
    ''' editor if that changed it. It is then stored as the new start, raising "AppointmentRange"
    ''' with the appointment as both values.
    ''' </summary>
    Private Sub UpdateStartTime()
      If Appointment Is Nothing Then Exit Sub
      Manual = True
      Try
        ' Exit Try skips the rest of the block and goes straight to the Manual reset.
        If Appointment.StartDateTime.Equals(DateTimeEditorStartTime.Value) Then Exit Try
        Dim dt = GetRightDayDate(DateTimeEditorStartTime.Value, 0)
        If Not DateTimeEditorStartTime.DateTime.Equals(dt) Then
          DateTimeEditorStartTime.DateTime = dt
        End If
        If Not Appointment.StartDateTime.Equals(dt) Then
          Appointment.StartDateTime = dt
          RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, Appointment, Appointment, "AppointmentRange"))
        End If
      Catch ex As Exception
        Logger.Error("An error occurred while updating data range:", ex)
      End Try
      Manual = False
    End Sub

    ''' <summary>
    ''' Same flow as UpdateStartTime for the end value, passing 1 to GetRightDayDate; Manual is
    ''' reset in Finally.
    ''' </summary>
    Private Sub UpdateEndTime()
      If Appointment Is Nothing Then Exit Sub
      Manual = True
      Try
        If Appointment.EndDateTime.Equals(DateTimeEditorEndTime.Value) Then Exit Try
        Dim dt = GetRightDayDate(DateTimeEditorEndTime.Value, 1)
        If DateTimeEditorEndTime.DateTime <> dt Then
          DateTimeEditorEndTime.DateTime = dt
        End If
        If Not Appointment.EndDateTime.Equals(dt) Then
          Appointment.EndDateTime = dt
          RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, Appointment, Appointment, "AppointmentRange"))
        End If
      Catch ex As Exception
        Logger.Error("An error occurred while reseting data range:", ex)
      Finally
        Manual = False
      End Try
    End Sub


    ''' <summary>
    ''' Keeps a chosen time on the appointment's start day. A midnight value is replaced by
    ''' Tool.Date.BegainningOfDay of the start, with startValue passed through (0 for start edits, 1
    ''' for end edits). Otherwise, if the day number differs, the time is kept and moved onto the
    ''' start's date: a start on day 10 and an end picked at 14:30 on day 11 gives 14:30 on day 10.
    ''' Only Day is compared, so the same day number in another month is returned unchanged.
    ''' </summary>
    Private Function GetRightDayDate(value As Date, startValue As Integer) As Date
      If IsBegainingOfDay(value) Then
        value = Tool.Date.BegainningOfDay(Appointment.StartDateTime, startValue)
      ElseIf value.Day <> Appointment.StartDateTime.Day Then
        value = New Date(Appointment.StartDateTime.Year, Appointment.StartDateTime.Month, Appointment.StartDateTime.Day, value.Hour, value.Minute, value.Second)
      End If
      Return value
    End Function

    ''' <summary>
    ''' Milliseconds are not checked, so a time of 00:00:00.500 still counts as midnight.
    ''' </summary>
    Private Function IsBegainingOfDay(value As Date) As Boolean
      Return value.Hour = 0 AndAlso value.Minute = 0 AndAlso value.Second = 0
    End Function

    ''' <summary>
    ''' The passed appointment is not used; the editors are reloaded from the current Appointment.
    ''' </summary>
    Public Sub RangeChanged(app As Infragistics.Win.UltraWinSchedule.Appointment)
      If Appointment Is Nothing Then Exit Sub
      InitializeDates()
    End Sub


#End Region

#Region "Events"

    ''' <summary>
    ''' Raised for changes reported by OnPropertyChanging, for "AppointmentRange" after a user date
    ''' edit, and for forwarded value-change events.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)

#End Region
  End Class

End Namespace
