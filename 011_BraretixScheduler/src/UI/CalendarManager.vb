' Coordinates the calendar view of a SchedulerApplication: it keeps the selected Calendar, drives
' a month view and a list view through their managers, and mirrors the list's selection onto the
' month view. Construction registers the instance with its owner and assigns Application. The
' PropertyChanged notification for that assignment builds the view managers in Initialization
' before AddHandlers subscribes to them. Changes from the application, the entry manager and the
' list view manager all lead to SetSelectionDays, which recomputes the highlighted days. Dispose
' unsubscribes first and then releases the managers.
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Controls
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Events
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Managers
Imports NLog

Namespace UI

    Public Class CalendarManager
        Implements IDisposable

#Region "Properties"

#Region "Logger"

#Region "Members"

        Private _Logger As NLog.Logger

#End Region

#Region "Properties"

        Protected Property Logger As NLog.Logger
            Get
                Return _Logger
            End Get
            Set(value As Logger)
                _Logger = value
            End Set
        End Property

#End Region

#End Region

#Region "Calendar"

#Region "Members"

        Private m_Calendar As Model.Data.Calendar

#End Region

#Region "Properties"

        Public Property Calendar As Model.Data.Calendar
            Get
                Return m_Calendar
            End Get
            Protected Set(value As Model.Data.Calendar)
                m_Calendar = value
            End Set
        End Property

#End Region

#End Region

#Region "Manuel"

#Region "Members"

        Private m_Manual As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' The setter never writes m_Manual itself; like the other setters here it hands the
        ''' current and new value to OnPropertyChanging, and PropertyChanged is raised only if that
        ''' call accepts the change.
        ''' </summary>
        Protected Property Manual As Boolean
            Get
                Return m_Manual
            End Get
            Set(value As Boolean)
                OnPropertyChanging(m_Manual, value, "Manual")
            End Set
        End Property

#End Region

#End Region

#Region "MonthViewManager"

#Region "Members"

        Private m_MonthViewManager As MonthViewManager

#End Region

#Region "Properties"

        Public Property MonthViewManager As MonthViewManager
            Get
                Return m_MonthViewManager
            End Get
            Protected Set(value As MonthViewManager)
                OnPropertyChanging(m_MonthViewManager, value, "MonthViewManager")
            End Set
        End Property

#End Region

#End Region

#Region "ListViewManager"

#Region "Members"

        Private m_ListViewManager As ListViewManager

#End Region

#Region "Properties"

        Public Property ListViewManager As ListViewManager
            Get
                Return m_ListViewManager
            End Get
            Protected Set(value As ListViewManager)
                OnPropertyChanging(m_ListViewManager, value, "ListViewManager")
            End Set
        End Property

#End Region

#End Region

#Region "EntryManager"

#Region "Members"

        Private m_CalendarEntryManager As CalendarEntryManager

#End Region

#Region "Properties"

        Public Property CalendarEntryManager As CalendarEntryManager
            Get
                Return m_CalendarEntryManager
            End Get
            Protected Set(value As CalendarEntryManager)
                OnPropertyChanging(m_CalendarEntryManager, value, "CalendarEntryManager")
            End Set
        End Property

#End Region

#End Region

#Region "Disposed"

#Region "Member"

        Private m_Disposed As Boolean

#End Region

#Region "Propertiers"

        Public Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(value As Boolean)
                OnPropertyChanging(m_Disposed, value, "Disposed")
            End Set
        End Property

#End Region

#End Region

#Region "Application"

#Region "Members"

        Private m_Application As SchedulerApplication

#End Region

#Region "Properties"

        Public Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                OnPropertyChanging(m_Application, value, "Application")
            End Set
        End Property

#End Region

#End Region

#End Region

#Region "Events"

        Public Event PropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Order matters: setting Application raises PropertyChanged, whose "Application" case runs
        ''' Initialization, so the list view and entry managers exist by the time AddHandlers
        ''' subscribes to them. owner.CalendarManager is set first, so the owner already refers to
        ''' this instance during that initialization.
        ''' </summary>
        Public Sub New(owner As SchedulerApplication)
            Me.Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Model)
            owner.CalendarManager = Me
            Me.Application = owner

            Me.AddHandlers()
        End Sub

#End Region

#Region "Methodes"

#Region "Private"

        ''' <summary>
        ''' Builds the month and list view managers on the owner's main control and reuses the entry
        ''' manager of the schedule manager's table event editor instead of creating one;
        ''' Application, its MainControl and ScheduleManager must already be set.
        ''' </summary>
        Private Sub Initialization()
            Me.MonthViewManager = New CalendarMonthViewManager(Me.Application, Me.Application.MainControl.UltraMonthViewMulti1)
            Me.ListViewManager = New CalendarListViewManager(Me.Application, Me.Application.MainControl.UltraListView1)
            Me.CalendarEntryManager = Me.Application.ScheduleManager.TableEventEditorManager.CalendarEntryManager

            Braretix.Scheduler.Tool.Attribute.FillActionCollection(Me, Me.Application.Functions)
        End Sub

        Private Sub AddHandlers()

            AddHandler Me.ListViewManager.PropertyChanged, AddressOf Me.ListViewManagerPropertyChanged
            AddHandler Me.Application.PropertyChanged, AddressOf Me.ApplicationPropertyChanged
            ' The entry manager's changes go to the same handler as the application's, so either
            ' source can report SelectedDataObject, Calendar or ListViewItem.
            AddHandler Me.CalendarEntryManager.PropertyChanged, AddressOf Me.ApplicationPropertyChanged
        End Sub

        ''' <summary>
        ''' Detaches the three subscriptions AddHandlers made; it needs ListViewManager and
        ''' CalendarEntryManager still set, so it runs before they are disposed.
        ''' </summary>
        Private Sub RemoveHandlers()

            RemoveHandler Me.ListViewManager.PropertyChanged, AddressOf Me.ListViewManagerPropertyChanged
            RemoveHandler Me.CalendarEntryManager.PropertyChanged, AddressOf Me.ApplicationPropertyChanged
            RemoveHandler Me.Application.PropertyChanged, AddressOf Me.ApplicationPropertyChanged
        End Sub

        ''' <summary>
        ''' Releases the entry, list and month view managers only on the first call with disposing
        ''' True; Disposed is set on every call, including repeated ones.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then
                If disposing Then
                    Me.RemoveHandlers()

                    Braretix.Scheduler.Tool.RunTime.Dispose(Me.CalendarEntryManager)
                    Braretix.Scheduler.Tool.RunTime.Dispose(Me.ListViewManager)
                    Braretix.Scheduler.Tool.RunTime.Dispose(Me.MonthViewManager)
                End If
            End If
            Me.Disposed = True
        End Sub

        ''' <summary>
        ''' Handles this class's own PropertyChanged: a non-null new Application triggers
        ''' Initialization, while a null one is ignored and leaves any existing managers in place.
        ''' </summary>
        Private Sub CalendarManagerPropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged

            Dim name As String = e.PropertyName

            Select Case name

                Case "Application"

                    If e.NewPropertyValue Is Nothing Then
                    Else
                        Me.Initialization()
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Dispatches by property name: a SelectedDataObject that is not a Calendar leaves Calendar
        ''' unchanged; a Calendar change refreshes the highlighted days; a ListViewItem change
        ''' expects e.Owner to be a SpecialDayEventItem, updates it in the list and then refreshes
        ''' the days.
        ''' </summary>
        Private Sub ApplicationPropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)
            Dim name As String = e.PropertyName

            Select Case name

                Case "SelectedDataObject"

                    If TypeOf e.NewPropertyValue Is Model.Data.Calendar Then
                        Me.Calendar = CType(e.NewPropertyValue, Model.Data.Calendar)
                    End If

                Case "Calendar"

                    Me.SetSelectionDays()

                Case "ListViewItem"

                    Me.ListViewManager.UpdateItems(CType(e.Owner, SpecialDayEventItem))
                    Me.SetSelectionDays()

            End Select
        End Sub

        ''' <summary>
        ''' MoveSelctedItems is forwarded whenever it arrives, and the name must match that
        ''' spelling. ItemSelection is forwarded and the days refreshed only while the application
        ''' shows the calendar control type and the sender is not this instance.
        ''' </summary>
        Private Sub ListViewManagerPropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)

            Dim name As String = e.PropertyName

            Select Case name

                Case "MoveSelctedItems"

                    RaiseEvent PropertyChanged(Me, e)

                Case "ItemSelection"

                    If Me.Application.ControlType = Enums.ControlType.CalendarType And sender IsNot Me Then
                        RaiseEvent PropertyChanged(Me, e)
                        Me.SetSelectionDays()
                    End If

            End Select

        End Sub

#End Region

#Region "Public"

        Public Sub Clear()
            Me.ListViewManager.Clear()
        End Sub

        ''' <summary>
        ''' The existing items are cleared before the new ones are added, so an exception in
        ''' AddItems is logged and leaves the list empty or partly filled rather than holding the
        ''' old items.
        ''' </summary>
        Public Sub Load(items As List(Of SpecialDayEventItem))
            Try
                Me.ListViewManager.ListView.Items.Clear()
                Me.ListViewManager.AddItems(items)
            Catch ex As Exception
                Logger.[Error]("An error occurred while adding new calendar entry:", ex)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Leaves the decision to the shared RunTime helper; when it returns True, the event
        ''' carries the new value followed by the previous one, and the result tells whether the
        ''' event was raised.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String) As Boolean
            If Braretix.Scheduler.Tool.RunTime.OnPropertyChanging(Of CalendarManager)(Me, reference, value, name) Then
                RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, reference, name))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Does nothing unless a control type is active and the platform and its data manager
        ''' exist. Otherwise only the selected list items go to the month view, or all items when
        ''' none is selected: with 5 items and 2 selected, 2 are passed; with none selected, all 5
        ''' are. Every item must be a SpecialDayEventItem for the loop casts to succeed.
        ''' </summary>
        Public Sub SetSelectionDays()

            If Not Application.ControlType = Enums.ControlType.NoneType AndAlso Not Application.PlatForm Is Nothing AndAlso Not Application.PlatForm.DataManager Is Nothing Then

                Dim list = New List(Of SpecialDayEventItem)()

                If Me.ListViewManager.ListView.SelectedItems.Count > 0 Then

                    For Each item As SpecialDayEventItem In Me.ListViewManager.ListView.SelectedItems
                        list.Add(item)
                    Next
                Else
                    For Each item As SpecialDayEventItem In Me.ListViewManager.ListView.Items
                        list.Add(item)
                    Next
                End If

                Me.MonthViewManager.SetSelectionDays(list, Me.Application.PlatForm.DataManager.Calendars)
            End If
        End Sub

#End Region

#End Region

    End Class

End Namespace
