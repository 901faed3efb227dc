' Two month-view managers, one for schedule mode and one for calendar mode, each wrapping an
' UltraMonthViewMulti and sending its toolbar actions to an editor manager owned by the
' application's ScheduleManager or CalendarManager. Whatever item or items that editor manager
' builds are added to the owner's ListViewManager. The constructor registers the manager in
' Application.IControlManagers, and Initialization later caches the owning manager and passes this
' instance and Application.Functions to Tool.Attribute.FillActionCollection. Each Action attribute
' ties a method to a tool id and a menu type. Action failures are logged and never rethrown, and a
' change of visible months re-syncs the owner's day selection.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Controls

Namespace UI.Managers
    ''' <summary>
    ''' Provides the manager for the month view of the schedule.
    ''' </summary>
    Public Class ScheduleMonthViewManager
        Inherits MonthViewManager
#Region "Members"
        ''' <summary>
        ''' Assigned in Initialization rather than the constructor, so it is Nothing until
        ''' Initialization has run.
        ''' </summary>
        Private m_ScheduleManager As ScheduleManager
        Private m_TableEventEditor As TableEventEditor
#End Region

#Region "Properties"
        ''' <summary>
        ''' WithEvents attaches the MouseDown and VisibleMonthsChanged handlers below; assigning a
        ''' new control through MonthView moves those handlers to the new control.
        ''' </summary>
        Protected WithEvents m_MonthView As UltraMonthViewMulti

        ''' <summary>
        ''' Reports focus only when the base focus holds and the application is in schedule mode, so
        ''' in calendar mode this manager never counts as focused; the setter passes the value
        ''' straight to the base.
        ''' </summary>
        Public Overrides Property Focused As Boolean
            Get
                Return MyBase.Focused AndAlso
                        Application.ControlType = ControlType.ScheduleType
            End Get

            Set(value As Boolean)
                MyBase.Focused = value

            End Set
        End Property

        Public Property TableEventEditor() As TableEventEditor
            Get
                Return Me.m_TableEventEditor
            End Get
            Set(ByVal value As TableEventEditor)
                Me.m_TableEventEditor = value
            End Set
        End Property

        ''' <summary>
        ''' The setter is Protected, so only this class or a subclass can replace the cached
        ''' manager, which Initialization does.
        ''' </summary>
        Public Property ScheduleManager As ScheduleManager
            Get
                Return Me.m_ScheduleManager
            End Get
            Protected Set(value As ScheduleManager)
                Me.m_ScheduleManager = value
            End Set
        End Property

        Public Overrides Property MonthView As UltraMonthViewMulti
            Get
                Return Me.m_MonthView
            End Get
            Set(value As UltraMonthViewMulti)
                Me.m_MonthView = value
            End Set
        End Property
#End Region

#Region "Ctor"
        ''' <summary>
        ''' Registers itself with the application right after base construction, so Application must
        ''' already be usable once MyBase.New returns.
        ''' </summary>
        Sub New(owner As SchedulerApplication, ByVal value As Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti)
            MyBase.New(owner, value)
            Application.IControlManagers.Add(Me)
        End Sub
#End Region

#Region "Initialization"
        ''' <summary>
        ''' Reads Application.ScheduleManager at this point, so the application's schedule manager
        ''' must exist before Initialization runs.
        ''' </summary>
        Protected Overrides Sub Initialization()
            Me.ScheduleManager = Me.Application.ScheduleManager

            Tool.Attribute.FillActionCollection(Me, Me.Application.Functions)
        End Sub
#End Region

#Region "Action"
        ''' <summary>
        ''' Unlike CreateNewItem, this goes through Application.ScheduleManager rather than the
        ''' cached property; the editor manager builds an item from the tool attribute and it is
        ''' added to the list view with the True flag.
        ''' </summary>
        <Action(ToolIds.StaticDay, GetType(StaticDayMenu), ToolIds.StaticDay)> _
        Protected Overridable Sub StaticDays(value As ToolAttribute)
            Try
                Me.Application.ScheduleManager.ListViewManager.AddItem(Me.Application.ScheduleManager.TableEventEditorManager.StaticDays(value), True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event:", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Binds the NewSpecialEvent entry of the month view menu to CreateNewItem; the tool
        ''' attribute itself is not used.
        ''' </summary>
        <Action(ToolIds.MonthViewMenu, GetType(MonthViewMenu), Enums.MonthViewMenu.NewSpecialEvent)> _
        Protected Sub ToCreateNewItem(value As ToolAttribute)
            CreateNewItem()
        End Sub

        ''' <summary>
        ''' Uses the cached ScheduleManager, so it depends on Initialization; any exception,
        ''' including a Nothing manager, is caught and logged and no item is added.
        ''' </summary>
        Public Overrides Sub CreateNewItem()
            Try
                Me.ScheduleManager.ListViewManager.AddItem(Me.ScheduleManager.TableEventEditorManager.CreateNewItem, True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event:", ex)
            End Try
        End Sub

        <Action(ToolIds.StaticWeekDay, GetType(StaticWeekDayMenu), ToolIds.StaticWeekDay)> _
        Protected Overridable Sub StaticWeekDays(value As ToolAttribute)
            Try
                Me.Application.ScheduleManager.ListViewManager.AddItem(Me.Application.ScheduleManager.TableEventEditorManager.StaticWeekDays(value), True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event:", ex)
            End Try
        End Sub

        <Action(ToolIds.StaticWeek, GetType(StaticWeekMenu), ToolIds.StaticWeek)> _
        Protected Overridable Sub StaticWeeks(value As ToolAttribute)
            Try
                Me.Application.ScheduleManager.ListViewManager.AddItem(Me.Application.ScheduleManager.TableEventEditorManager.StaticWeeks(value), True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event:", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the month view popup tool by the enum name and passes it with the selected days
        ''' to SelectionDayAnalyser, which sets the menu text; the CType cast and lookup are outside
        ''' any Try, so a failure here propagates to the caller.
        ''' </summary>
        <Action(ToolIds.None, Nothing, "InitiliazeMenu")> _
        Protected Overridable Sub InitiliazeMenu()
            SelectionDayAnalyser.SetMonthViewMenuDescription(CType(Me.Application.ToolBarsManager.Tools(ToolIds.MonthViewMenu.ToString()), UltraWinToolbars.PopupMenuTool), GetSelectedDays())
        End Sub

        ''' <summary>
        ''' Casts the clicked item to a MonthViewMenu value and hands it with SelectionDayAnalyser
        ''' to the editor manager, which may return several items; AddItems adds them all at once.
        ''' </summary>
        <Action(ToolIds.MonthViewMenu, GetType(MonthViewMenu), ToolIds.MonthViewMenu)> _
        Protected Overridable Sub MonthViewMenu(value As ToolAttribute)
            Try
                'Get days selected
                Me.Application.ScheduleManager.ListViewManager.AddItems(Me.ScheduleManager.TableEventEditorManager.CreateItemsByMonthViewMenu(CType(value.Item, MonthViewMenu), SelectionDayAnalyser))
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event:", ex)
            End Try
        End Sub
#End Region

#Region "Method"
        ''' <summary>
        ''' A Nothing item is ignored; otherwise the editor shows the item first and the month view
        ''' selection is then set to match it.
        ''' </summary>
        Public Overrides Sub ShowItem(item As SpecialDayEventItem)
            If item Is Nothing Then
                Exit Sub
            End If
            Me.ScheduleManager.TableEventEditorManager.ShowItem(item)
            Me.SetSelectionDays(item)
        End Sub
#End Region


#Region "Events"
        ''' <summary>
        ''' On a right click, an unselected day under the pointer becomes selected, replacing the
        ''' current selection unless Ctrl is held. Example: with days 3 and 4 selected,
        ''' right-clicking 10 leaves only 10, Ctrl+right-click gives 3, 4 and 10, and right-clicking
        ''' 4 keeps 3 and 4 unchanged.
        ''' </summary>
        Private Sub m_MonthView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_MonthView.MouseDown
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim selectedDay As Infragistics.Win.UltraWinSchedule.Day = Me.MonthView.GetDayFromPoint(e.Location)
                If Not selectedDay Is Nothing AndAlso Not selectedDay.Selected Then
                    If Not My.Computer.Keyboard.CtrlKeyDown Then
                        ClearSelectedDays()
                    End If
                    selectedDay.Selected = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only TableEventEditorManager is checked, so ScheduleManager must already be set by
        ''' Initialization whenever the visible months change.
        ''' </summary>
        Private Sub m_MonthView_VisibleMonthsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MonthView.VisibleMonthsChanged
            If Not ScheduleManager.TableEventEditorManager Is Nothing Then
                Me.ScheduleManager.SetSelectionDays()
            End If
        End Sub
#End Region

#Region "Destructor"
        ''' <summary>
        ''' Adds nothing to base disposal.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub
#End Region
    End Class


    ''' <summary>
    ''' Mirrors the schedule manager but routes every action through
    ''' CalendarManager.CalendarEntryManager, adds a StaticMonth action, shows a wait cursor in
    ''' ShowItem and has no right-click selection handler.
    ''' </summary>
    Public Class CalendarMonthViewManager
        Inherits MonthViewManager
#Region "Members"
        Private m_CalendarManager As CalendarManager
        Private m_CalendarEntryProperties As CalendarEntryProperties
#End Region

#Region "Properties"
        ''' <summary>
        ''' A separate Private WithEvents field from the schedule class; the VisibleMonthsChanged
        ''' handler below is attached through it.
        ''' </summary>
        Private WithEvents m_MonthView As UltraMonthViewMulti

        ''' <summary>
        ''' Reports focus only in calendar mode, the counterpart of the schedule manager's rule.
        ''' </summary>
        Public Overrides Property Focused As Boolean
            Get
                Return MyBase.Focused AndAlso
                        Application.ControlType = ControlType.CalendarType
            End Get

            Set(value As Boolean)
                MyBase.Focused = value

            End Set
        End Property

        Public Property CalendarEntryProperties() As CalendarEntryProperties
            Get
                Return m_CalendarEntryProperties
            End Get
            Set(ByVal value As CalendarEntryProperties)
                m_CalendarEntryProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Set once by Initialization; Protected, so outside code can only read it.
        ''' </summary>
        Public Property CalendarManager As CalendarManager
            Get
                Return Me.m_CalendarManager
            End Get
            Protected Set(value As CalendarManager)
                Me.m_CalendarManager = value
            End Set
        End Property

        Public Overrides Property MonthView As UltraMonthViewMulti
            Get
                Return Me.m_MonthView
            End Get
            Set(value As UltraMonthViewMulti)
                Me.m_MonthView = value
            End Set
        End Property

#End Region

#Region "Ctor"
        ''' <summary>
        ''' Registers itself in the same IControlManagers collection as the schedule manager, so
        ''' both month view managers are listed there.
        ''' </summary>
        Sub New(owner As SchedulerApplication, ByVal value As Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti)
            MyBase.New(owner, value)
            Application.IControlManagers.Add(Me)
        End Sub
#End Region

#Region "Initialization"
        ''' <summary>
        ''' Reads Application.CalendarManager, so that manager must exist before this runs.
        ''' </summary>
        Protected Overrides Sub Initialization()
            Me.CalendarManager = Me.Application.CalendarManager

            Tool.Attribute.FillActionCollection(Me, Me.Application.Functions)
        End Sub
#End Region

#Region "Action"
        ''' <summary>
        ''' Uses the cached CalendarManager, so it relies on Initialization; failures are logged and
        ''' no item is added.
        ''' </summary>
        <Action(ToolIds.StaticDay, GetType(StaticDayMenu), ToolIds.StaticDay)> _
        Protected Overridable Sub StaticDays(value As ToolAttribute)
            Try
                Me.CalendarManager.ListViewManager.AddItem(Me.CalendarManager.CalendarEntryManager.StaticDays(value), True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event.", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Same NewSpecialEvent binding as the schedule manager, here ending in the calendar entry
        ''' editor.
        ''' </summary>
        <Action(ToolIds.MonthViewMenu, GetType(MonthViewMenu), Enums.MonthViewMenu.NewSpecialEvent)> _
        Protected Sub ToCreateNewItem(value As ToolAttribute)
            CreateNewItem()
        End Sub

        Public Overrides Sub CreateNewItem()
            Try
                Me.CalendarManager.ListViewManager.AddItem(Me.CalendarManager.CalendarEntryManager.CreateNewItem, True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event.", ex)
            End Try
        End Sub

        ''' <summary>
        ''' The calendar entry manager builds one item from the week-day tool attribute, and it is
        ''' added with the True flag.
        ''' </summary>
        <Action(ToolIds.StaticWeekDay, GetType(StaticWeekDayMenu), ToolIds.StaticWeekDay)> _
        Protected Overridable Sub StaticWeekDays(value As ToolAttribute)
            Try
                Me.CalendarManager.ListViewManager.AddItem(Me.CalendarManager.CalendarEntryManager.StaticWeekDays(value), True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event.", ex)
            End Try
        End Sub

        <Action(ToolIds.StaticWeek, GetType(StaticWeekMenu), ToolIds.StaticWeek)> _
        Protected Overridable Sub StaticWeeks(value As ToolAttribute)
            Try
                Me.CalendarManager.ListViewManager.AddItem(Me.CalendarManager.CalendarEntryManager.StaticWeeks(value), True)
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event:", ex)
            End Try
        End Sub

        <Action(ToolIds.StaticMonth, GetType(StaticMonthMenu), ToolIds.StaticMonth)> _
        Protected Overridable Sub StaticMonths(value As ToolAttribute)
            Dim month As StaticMonthMenu = CType(value.Item, StaticMonthMenu)
        End Sub

        ''' <summary>
        ''' Fills in the month view menu text from the current day selection; as in the schedule
        ''' manager, errors are not caught here.
        ''' </summary>
        <Action(ToolIds.None, Nothing, "InitiliazeMenu")> _
        Protected Overridable Sub InitiliazeMenu()
            SelectionDayAnalyser.SetMonthViewMenuDescription(CType(Me.Application.ToolBarsManager.Tools(ToolIds.MonthViewMenu.ToString()), UltraWinToolbars.PopupMenuTool), GetSelectedDays())
        End Sub

        ''' <summary>
        ''' Converts the menu choice and the day selection into any number of calendar items, added
        ''' in one AddItems call.
        ''' </summary>
        <Action(ToolIds.MonthViewMenu, GetType(MonthViewMenu), ToolIds.MonthViewMenu)> _
        Protected Overridable Sub MonthViewMenu(value As ToolAttribute)
            Try
                'Get days selected
                Me.CalendarManager.ListViewManager.AddItems(Me.CalendarManager.CalendarEntryManager.CreateItemsByMonthViewMenu(CType(value.Item, MonthViewMenu), SelectionDayAnalyser))
            Catch ex As Exception
                Logger.Error("An error occurred while adding new special day event:", ex)
            End Try
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' A Nothing item is ignored; the wait cursor covers loading the entry and updating the
        ''' selection, and is reset to the default afterwards.
        ''' </summary>
        Public Overrides Sub ShowItem(item As SpecialDayEventItem)
            If item Is Nothing Then
                Exit Sub
            End If
            Cursor.Current = Cursors.WaitCursor
            Me.CalendarManager.CalendarEntryManager.ShowItem(item)
            Me.SetSelectionDays(item)
            Cursor.Current = Cursors.Default
        End Sub
#End Region

#Region "Events"
        ''' <summary>
        ''' While the inherited Manual flag is set the re-sync is skipped, and a Nothing
        ''' CalendarManager, as before Initialization, also skips it.
        ''' </summary>
        Private Sub m_MonthView_VisibleMonthsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MonthView.VisibleMonthsChanged
            If Not Manual AndAlso Not Me.CalendarManager Is Nothing Then
                Me.CalendarManager.SetSelectionDays()
            End If
        End Sub
#End Region

#Region "Destructor"
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub
#End Region
    End Class

End Namespace
