' Coordinates a table-event editor control by handing the item's fields to a CalendarEntryManager
' and the day view's appointments to a TimeViewManager. ShowItem fills the view with clones of an
' item's stored appointments, and each clone is cross-linked to its stored copy through Tag. The
' view's edit, resize, move, add and remove handlers follow that link to write changes back into
' ResultValue. The Manual flag mutes those handlers while this class changes the view itself.
' Dispose detaches the TimeViewManager handler before disposing the editor and both helper
' managers.
Imports Braretix.Scheduler.Model

Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinTabControl

Namespace UI.Managers
    Public Class TableEventEditorManager
        Implements IDisposable

        ''' <summary>
        ''' Raised for relayed TimeViewManager notifications and for "ItemSelection" on tab changes.
        ''' This class also handles it itself in TableEventEditorPropertyChanged, so every raise
        ''' runs that handler too.
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)

        Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.UI)

        Private WithEvents m_TableEventEditor As Braretix.Scheduler.UI.Controls.TableEventEditor

        Private m_Disposed As Boolean = False
        ''' <summary>
        ''' While True, every day view and calendar info handler that writes back returns at once.
        ''' This keeps appointments that the manager adds or clears itself from being mirrored into
        ''' ResultValue.
        ''' </summary>
        Private m_Manual As Boolean = False

        Private m_Application As SchedulerApplication
        Private m_SelectionDayAnalyser As DayCollectionAnalyser
        Private WithEvents m_EventsManager As TimeViewManager
        Private m_CalendarEntryManager As CalendarEntryManager

        Protected WithEvents m_DayView As Infragistics.Win.UltraWinSchedule.UltraDayView
        Protected WithEvents m_CalendarInfo As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo

        Public Property CalendarEntryManager() As CalendarEntryManager
            Get
                Return Me.m_CalendarEntryManager
            End Get
            Protected Set(ByVal Value As CalendarEntryManager)
                Me.m_CalendarEntryManager = Value
            End Set
        End Property
        Public Property EventsManager() As TimeViewManager
            Get
                Return Me.m_EventsManager
            End Get
            Set(ByVal value As TimeViewManager)
                Me.m_EventsManager = value
            End Set
        End Property
        Public Property SelectionDayAnalyser() As DayCollectionAnalyser
            Get
                Return Me.m_SelectionDayAnalyser
            End Get
            Set(ByVal Value As DayCollectionAnalyser)
                Me.m_SelectionDayAnalyser = Value
            End Set
        End Property

        Public Property Application() As SchedulerApplication
            Get
                Return Me.m_Application
            End Get
            Protected Set(ByVal Value As SchedulerApplication)
                Me.m_Application = Value
            End Set
        End Property
        Public Property Disposed() As Boolean
            Get
                Return Me.m_Disposed
            End Get
            Set(ByVal Value As Boolean)
                Me.m_Disposed = Value
            End Set
        End Property
        Public Property TableEventEditor() As Braretix.Scheduler.UI.Controls.TableEventEditor
            Get
                Return Me.m_TableEventEditor
            End Get
            Protected Set(ByVal value As Braretix.Scheduler.UI.Controls.TableEventEditor)
                Me.m_TableEventEditor = value
            End Set
        End Property

        Public Property Manual() As Boolean
            Get
                Return Me.m_Manual
            End Get
            Set(ByVal Value As Boolean)
                Me.m_Manual = Value
            End Set
        End Property

        ''' <summary>
        ''' Kept by CalendarEntryManager rather than here. When it is Nothing or not selected, the
        ''' add and remove handlers ignore view changes.
        ''' </summary>
        Public Property ResultValue() As Items.SpecialDayEventItem
            Get
                Return Me.CalendarEntryManager.ResultValue
            End Get
            Set(ByVal value As Items.SpecialDayEventItem)
                Me.CalendarEntryManager.ResultValue = value
            End Set
        End Property

        ''' <summary>
        ''' Manual stays True for the whole construction so the controls being wired up cannot
        ''' trigger write-backs. AddHandlers must come after EventsManager is created, because it
        ''' subscribes to that instance.
        ''' </summary>
        Sub New(owner As SchedulerApplication, value As Controls.TableEventEditor)
            MyBase.New()

            Me.Manual = True

            Me.Application = owner

            Me.TableEventEditor = value

            ' Caching the editor's controls in WithEvents fields is what makes the Handles clauses
            ' below attach to that editor's day view and calendar info.
            Me.m_DayView = value.UltraDayView1
            Me.m_CalendarInfo = value.UltraCalendarInfo1

            ' The entry manager is created with the editor's property panel and fixed to the
            ' special-days appointment page. The visibility settings below then show the name but
            ' hide the default value and priority fields.
            Me.CalendarEntryManager = New CalendarEntryManager(owner, value.CalendarEntryProperties1, False)
            Me.CalendarEntryManager.DataInPage = Model.Enums.DataInPage.SpecialDaysAppointment
            Me.EventsManager = New TimeViewManager(owner, value.UltraDayView1, owner.ScheduleManager)


            Me.TableEventEditor.CalendarEntryProperties1.NameVisible = True
            Me.TableEventEditor.CalendarEntryProperties1.DefaultValueVisible = False
            Me.TableEventEditor.CalendarEntryProperties1.PriorityVisible = False

            Me.AddHandlers()

            Me.Manual = False
        End Sub

        ''' <summary>
        ''' DayOfWeek counts Sunday as 0. On a Wednesday (3) the offset is 1 - 3 = -2, giving that
        ''' week's Monday. On a Sunday it is +1, giving the following Monday.
        ''' </summary>
        Private Function GetMonday() As Date
            Dim result As Date = Date.Today
            Return result.AddDays(1 - System.DateTime.Today.DayOfWeek)
        End Function

        Private Sub AddHandlers()
            AddHandler Me.EventsManager.PropertyChanged, AddressOf EventManagerPropertyChanged
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler Me.EventsManager.PropertyChanged, AddressOf EventManagerPropertyChanged
        End Sub

        ''' <summary>
        ''' If no type is chosen in the entry manager's combo box and exactly one row is selected in
        ''' the schedule list view, that row is shown. DirectCast throws if that row is not a
        ''' SpecialDayEventItem.
        ''' </summary>
        Private Sub TableEventEditorPropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged
            If Me.CalendarEntryManager.ComboBoxType.SelectedItem Is Nothing AndAlso Me.Application.ScheduleManager.ListViewManager.ListView.SelectedItems.Count = 1 Then
                Me.CalendarEntryManager.ShowItem(DirectCast(Me.Application.ScheduleManager.ListViewManager.ListView.SelectedItems(0), Items.SpecialDayEventItem))
            End If
        End Sub

        ''' <summary>
        ''' Selection and edit notifications are passed on unchanged. Range and value changes carry
        ''' the view appointment in NewPropertyValue and are applied to its linked stored copy. Any
        ''' other property name is ignored.
        ''' </summary>
        Private Sub EventManagerPropertyChanged(sender As Object, e As Model.Events.PropertyChangedArgs)
            Select Case e.PropertyName
                Case "SelectedAppointments", "AfterAppointmentEdited", "BeforeAppointmentEdited"
                    RaiseEvent PropertyChanged(Me, e)

                Case "AppointmentRange"
                    Me.ResetInterval(DirectCast(e.NewPropertyValue, Infragistics.Win.UltraWinSchedule.Appointment))

                Case "EventValueChanged"
                    Me.ResetValue(DirectCast(e.NewPropertyValue, Infragistics.Win.UltraWinSchedule.Appointment))
            End Select
        End Sub

        Private Function IsDataValid() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Every appointment currently in the day view is added to each created item. These are the
        ''' view's own objects, not clones, so all items in the result share them. A
        ''' non-DCAppointment in the view makes DirectCast throw.
        ''' </summary>
        Public Function CreateItemsByMonthViewMenu(index As Enums.MonthViewMenu, value As DayCollectionAnalyser) As List(Of UI.Items.SpecialDayEventItem)
            Dim result As List(Of UI.Items.SpecialDayEventItem) = Me.CalendarEntryManager.CreateItemsByMonthViewMenu(index, value)
            For Each item As UI.Items.SpecialDayEventItem In result
                For Each cal As Infragistics.Win.UltraWinSchedule.Appointment In Me.TableEventEditor.UltraDayView1.CalendarInfo.Appointments
                    item.Appointments.Add(DirectCast(cal, Items.DCAppointment))
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' Adds the day view's current appointments directly, without cloning or Tag links, to the
        ''' item the entry manager returns for this description.
        ''' </summary>
        Protected Overridable Function GetItem(description As String) As UI.Items.SpecialDayEventItem
            Dim result As UI.Items.SpecialDayEventItem = Me.CalendarEntryManager.GetItem(description)
            For Each cal As Infragistics.Win.UltraWinSchedule.Appointment In Me.TableEventEditor.UltraDayView1.CalendarInfo.Appointments
                result.Appointments.Add(DirectCast(cal, Items.DCAppointment))
            Next
            Return result
        End Function

        ''' <summary>
        ''' The entry manager shows the fields first. Manual is then raised so that clearing the
        ''' view and adding appointments does not fire AfterAppointmentAdded, which would otherwise
        ''' add an extra clone to ResultValue.
        ''' </summary>
        Public Overridable Sub ShowItem(item As UI.Items.SpecialDayEventItem)
            Me.CalendarEntryManager.ShowItem(item)

            Me.Manual = True
            Me.EventsManager.ClearAppointment()

            For Each element As Items.DCAppointment In item.Appointments
                ' The view gets a clone and the two Tags point at each other. The resize, move and
                ' edit handlers can then find the stored element from the displayed one.
                Dim cal As Items.DCAppointment = DirectCast(element.Clone, Items.DCAppointment)
                cal.Tag = element
                element.Tag = cal
                Me.EventsManager.AddAppointment(cal)
            Next
            Me.Manual = False
        End Sub

        ''' <summary>
        ''' Returns Nothing when value is missing or is not an EnumEditorItem. For an enum T that is
        ''' its zero value. Otherwise the item's Index is mapped to a member of T.
        ''' </summary>
        Protected Overridable Function GetEnumItemBySelectedObject(Of T)(value As Object) As T
            If value Is Nothing OrElse Not TypeOf (value) Is EnumEditorItem Then
                Return Nothing
            End If
            Return Tool.Enum.GetEnumByIndex(Of T)(CType(value, EnumEditorItem).Index)
        End Function

        ''' <summary>
        ''' Like GetItem, this adds the view's appointments themselves to the new item, then
        ''' switches the editor to the properties tab.
        ''' </summary>
        Public Function CreateNewItem() As UI.Items.SpecialDayEventItem
            Dim result As UI.Items.SpecialDayEventItem = Me.CalendarEntryManager.CreateNewItem()

            For Each cal As Infragistics.Win.UltraWinSchedule.Appointment In Me.TableEventEditor.UltraDayView1.CalendarInfo.Appointments
                result.Appointments.Add(DirectCast(cal, Items.DCAppointment))
            Next

            Me.ShowProperties()

            Return result
        End Function

        ''' <summary>
        ''' True whenever the selected tab is not the one at index 1, which ShowProperties selects.
        ''' </summary>
        Public Function IsEventsSelected() As Boolean
            Return Me.TableEventEditor.UltraTabControl1.SelectedTab IsNot Me.TableEventEditor.UltraTabControl1.Tabs(1)
        End Function


        ''' <summary>
        ''' Any failure returns 0. That covers no selection, where CType yields Nothing and reading
        ''' NumericValue throws, as well as a selected item that is not an EnumEditorItem.
        ''' </summary>
        Private Function GetIntegerNumber(value As ComboBox) As Integer
            Try
                Return System.Convert.ToInt32(CType(value.SelectedItem, EnumEditorItem).NumericValue)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Together with the functions below, this decides which date inputs suit a recurrence
        ''' type. For Date, the weekday, day, month, year and date-time picker are shown but the
        ''' week and range are hidden. For Reference, every one is hidden.
        ''' </summary>
        Private Function IsWeekDayVisible(item As Model.Enums.RecurringType) As Boolean
            Select Case item
                Case Model.Enums.RecurringType.Date, Model.Enums.RecurringType.WeekAndDay
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Private Function IsDayVisible(item As Model.Enums.RecurringType) As Boolean
            Select Case item
                Case Model.Enums.RecurringType.Year, Model.Enums.RecurringType.Month, Model.Enums.RecurringType.Reference
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        Private Function IsYearVisible(item As Model.Enums.RecurringType) As Boolean
            Select Case item
                Case Model.Enums.RecurringType.Date
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' DateRange hides the month because it uses the range input instead. IsRangeVisible
        ''' returns True only for DateRange.
        ''' </summary>
        Private Function IsMonthVisible(item As Model.Enums.RecurringType) As Boolean
            Select Case item
                Case Model.Enums.RecurringType.DateRange, Model.Enums.RecurringType.Reference
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        Private Function IsRangeVisible(item As Model.Enums.RecurringType) As Boolean
            Select Case item
                Case Model.Enums.RecurringType.DateRange
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Private Function IsWeekVisible(item As Model.Enums.RecurringType) As Boolean
            Select Case item
                Case Model.Enums.RecurringType.Date, Model.Enums.RecurringType.Year, Model.Enums.RecurringType.Reference
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        Private Function IsDateTimePickerVisible(item As Model.Enums.RecurringType) As Boolean
            Select Case item
                Case Model.Enums.RecurringType.Year, Model.Enums.RecurringType.Month, Model.Enums.RecurringType.Reference
                    Return False
                Case Else
                    Return True
            End Select
        End Function


        ''' <summary>
        ''' Picks the first RecurringType whose DisplayNameAttribute text exactly matches the item's
        ''' Name, comparing case-sensitively. When nothing matches, it falls back to Date.
        ''' </summary>
        Private Function GetEnumByItem(item As EnumEditorItem) As Model.Enums.RecurringType
            For Each value As Model.Enums.RecurringType In System.Enum.GetValues(GetType(Model.Enums.RecurringType))
                If Braretix.Scheduler.Tool.Attribute.GetEnumMemberAttribute(Of Model.Enums.DisplayNameAttribute)(value).DisplayName.Equals(item.Name) Then
                    Return value
                End If
            Next
            Return Model.Enums.RecurringType.Date
        End Function

        Public Sub Clear()
            Me.EventsManager.ClearAppointment()
        End Sub

#Region " IDisposable Support "

        ''' <summary>
        ''' Handlers are removed before EventsManager is disposed, because RemoveHandlers
        ''' dereferences it. Disposed is set True even when called with disposing False, so any
        ''' later call does nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then
                If disposing Then
                    Me.RemoveHandlers()

                    Braretix.Scheduler.Tool.RunTime.Dispose(Me.TableEventEditor)
                    Braretix.Scheduler.Tool.RunTime.Dispose(Me.EventsManager)
                    Braretix.Scheduler.Tool.RunTime.Dispose(Me.CalendarEntryManager)
                End If
            End If

            Me.Disposed = True
        End Sub

        ' Ce code a été ajouté par Visual Basic pour permettre l'implémentation correcte du modèle Dispose pouvant être supprimable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ne modifiez pas ce code. Mettez le code de nettoyage dans Dispose(ByVal disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
        ''' <summary>
        ''' The entry manager applies the menu choice first. The item is then built from the enum
        ''' member's name, so a member named X yields the description "X", plus the day view's
        ''' current appointments.
        ''' </summary>
        Public Function StaticDays(value As UI.Enums.Attributes.ToolAttribute) As UI.Items.SpecialDayEventItem
            Me.CalendarEntryManager.StaticDays(value)

            Dim item As UI.Enums.StaticDayMenu = CType(value.Item, UI.Enums.StaticDayMenu)

            Return Me.GetItem(String.Format("{0}", item.ToString))
        End Function

        Public Function StaticWeekDays(value As UI.Enums.Attributes.ToolAttribute) As UI.Items.SpecialDayEventItem
            Me.CalendarEntryManager.StaticWeekDays(value)

            Dim item As UI.Enums.StaticWeekDayMenu = CType(value.Item, UI.Enums.StaticWeekDayMenu)

            Return Me.GetItem(String.Format("{0}", item.ToString))
        End Function

        Public Function StaticWeeks(value As UI.Enums.Attributes.ToolAttribute) As UI.Items.SpecialDayEventItem
            Me.CalendarEntryManager.StaticWeeks(value)

            Dim item As UI.Enums.StaticWeekMenu = CType(value.Item, UI.Enums.StaticWeekMenu)

            Return Me.GetItem(String.Format("{0}", item.ToString))
        End Function


        ''' <summary>
        ''' Clearing ResultValue first makes the add and remove handlers ignore the view until a new
        ''' item is shown or set.
        ''' </summary>
        Public Sub Initialize()
            Me.ResultValue = Nothing

            Me.CalendarEntryManager.Initialize()
        End Sub

        ''' <summary>
        ''' Converts the edited subject text to a value of the current schedule's type and stores it
        ''' on the linked copy. Nothing happens if there is no schedule or type, or if the
        ''' appointment has no DCAppointment in its Tag.
        ''' </summary>
        Private Sub m_DayView_AfterAppointmentEdited(sender As Object, e As Infragistics.Win.UltraWinSchedule.AppointmentEventArgs) Handles m_DayView.AfterAppointmentEdited
            If Me.Manual Then
                Return
            End If

            If Me.Application.ScheduleManager Is Nothing OrElse Me.Application.ScheduleManager.Schedule Is Nothing OrElse Me.Application.ScheduleManager.Schedule.Type Is Nothing Then
                Return
            End If

            Dim item As Items.DCAppointment = TryCast(e.Appointment.Tag, Items.DCAppointment)
            If item Is Nothing Then
                Return
            End If
            item.SetValue(Tool.Convert.ToValue(e.Appointment.Subject, Me.Application.ScheduleManager.Schedule.Type))
        End Sub

        Private Sub m_DayView_AfterAppointmentResized(sender As Object, e As Infragistics.Win.UltraWinSchedule.AppointmentEventArgs) Handles m_DayView.AfterAppointmentResized
            If Me.Manual Then
                Return
            End If

            Me.ResetInterval(e.Appointment)
        End Sub

        ''' <summary>
        ''' Here the view keeps the appointment the user added, and its clone goes into ResultValue.
        ''' The Tags are cross-linked in the same way as in ShowItem. Additions are ignored unless
        ''' the current item is selected.
        ''' </summary>
        Private Sub m_CalendarInfo_AfterAppointmentAdded(sender As Object, e As Infragistics.Win.UltraWinSchedule.AppointmentEventArgs) Handles m_CalendarInfo.AfterAppointmentAdded
            If Me.Manual Then
                Return
            End If
            Dim cal As Items.DCAppointment = TryCast(e.Appointment, Items.DCAppointment)
            If cal Is Nothing OrElse Me.ResultValue Is Nothing OrElse Not Me.ResultValue.IsSelected Then
                Return
            End If
            Dim clone As Items.DCAppointment = DirectCast(cal.Clone(), Items.DCAppointment)
            clone.Tag = cal
            cal.Tag = clone
            Me.ResultValue.Appointments.Add(clone)
        End Sub

        ''' <summary>
        ''' Each moved appointment's new start and end are copied to its linked stored copy.
        ''' </summary>
        Private Sub m_DayView_AfterAppointmentsMoved(sender As Object, e As Infragistics.Win.UltraWinSchedule.AfterAppointmentsMovedEventArgs) Handles m_DayView.AfterAppointmentsMoved
            If Me.Manual Then
                Return
            End If

            For Each cal As Infragistics.Win.UltraWinSchedule.Appointment In e.Appointments
                Me.ResetInterval(cal)
            Next
        End Sub

        ''' <summary>
        ''' Appointments whose Tag is not a DCAppointment are skipped. This includes those that
        ''' GetItem, CreateNewItem and CreateItemsByMonthViewMenu add without links.
        ''' </summary>
        Private Sub ResetInterval(value As Infragistics.Win.UltraWinSchedule.Appointment)
            Dim item As Items.DCAppointment = TryCast(value.Tag, Items.DCAppointment)
            If item Is Nothing Then
                Return
            End If
            item.StartDateTime = value.StartDateTime
            item.EndDateTime = value.EndDateTime
        End Sub

        Private Sub ResetValue(value As Infragistics.Win.UltraWinSchedule.Appointment)
            Dim item As Items.DCAppointment = TryCast(value.Tag, Items.DCAppointment)
            If item Is Nothing Then
                Return
            End If
            item.Subject = value.Subject
        End Sub

        Private Sub m_CalendarInfo_AfterSelectedAppointmentsChange(sender As Object, e As EventArgs) Handles m_CalendarInfo.AfterSelectedAppointmentsChange
            Me.UpdateEnabilities()
        End Sub

        ''' <summary>
        ''' Follows the Tag link and removes the stored copy from the selected item. The removal
        ''' itself is never cancelled.
        ''' </summary>
        Private Sub m_CalendarInfo_BeforeAppointmentRemoved(sender As Object, e As Infragistics.Win.UltraWinSchedule.CancelableAppointmentEventArgs) Handles m_CalendarInfo.BeforeAppointmentRemoved
            If Me.Manual Then
                Return
            End If
            Dim cal As Items.DCAppointment = TryCast(e.Appointment.Tag, Items.DCAppointment)
            If cal Is Nothing OrElse Me.ResultValue Is Nothing OrElse Not Me.ResultValue.IsSelected Then
                Return
            End If
            Me.ResultValue.Appointments.Remove(cal)
        End Sub

        ''' <summary>
        ''' Announces "ItemSelection" on every tab switch. When the first tab is chosen, focus moves
        ''' to the day view, and any exception from Select is swallowed.
        ''' </summary>
        Private Sub m_TableEventEditor_SelectedTabChanged(sender As Object, e As SelectedTabChangedEventArgs) Handles m_TableEventEditor.SelectedTabChanged
            RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, 1, 0, "ItemSelection"))

            If e.Tab.Index = 0 Then
                Try
                    Me.TableEventEditor.UltraDayView1.Select()
                Catch ex As Exception

                End Try
            End If

        End Sub

        ''' <summary>
        ''' A value of 1 leaves everything as it is. Any other value, including Nothing (which
        ''' Convert turns into 0), drops the current item and empties the view's appointments.
        ''' </summary>
        Public Sub OnItemSelectionChanged(e As Model.Events.PropertyChangedArgs)
            Select Case System.Convert.ToInt32(e.NewPropertyValue)
                Case 1
                Case Else
                    Me.ResultValue = Nothing
                    Me.EventsManager.DayView.CalendarInfo.Appointments.Clear()
            End Select
        End Sub

        Public Sub EnableAppointmentProperties(value As Boolean)
            Me.CalendarEntryManager.CalendarEntryProperties.Enabled = value

            Me.UpdateEnabilities()
        End Sub

        ''' <summary>
        ''' Time value editing is enabled only when exactly one appointment is selected. Zero or
        ''' several selected appointments disable it.
        ''' </summary>
        Private Sub UpdateEnabilities()
            Me.TableEventEditor.AppointmentEditor1.EnableTimeValue = Me.EventsManager.DayView.CalendarInfo.SelectedAppointments.Count = 1
        End Sub

        ''' <summary>
        ''' Selects the first tab and then tries to focus the day view, ignoring any exception, as
        ''' the tab-change handler does.
        ''' </summary>
        Public Sub ShowEvents()
            Me.TableEventEditor.UltraTabControl1.SelectedTab = Me.TableEventEditor.UltraTabControl1.Tabs(0)
            Try
                Me.TableEventEditor.UltraDayView1.Select()
            Catch ex As Exception

            End Try
        End Sub

        Public Sub ShowProperties()
            Me.TableEventEditor.UltraTabControl1.SelectedTab = Me.TableEventEditor.UltraTabControl1.Tabs(1)
        End Sub
    End Class
End Namespace
