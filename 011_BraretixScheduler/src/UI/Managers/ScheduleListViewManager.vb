' Drives the list view of special-day events that is shown with the month panel while a schedule
' is being edited. The constructor registers the manager with the application and hooks the month
' panel, and Initialization binds the methods marked with Action attributes to the ListViewMenu
' tools. Each menu action checks the selection count, then either handles the items in the base
' ListViewManager or hands them to the ScheduleManager's MonthViewManager or
' TableEventEditorManager. When the panel becomes visible, a refresh timer runs for a few ticks
' and then updates menu availability and day selection. UpdateAppointmentValues clamps and
' converts every appointment's value to the type of the schedule's event agent.
Imports System.Windows.Forms
Imports Braretix.Scheduler.UI.Controls.Managers

Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.UI.Dialogs
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Tool
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Scheduler.UI.Forms
Imports Braretix.Scheduler.UI.Events


Namespace UI.Managers

Public Class ScheduleListViewManager
    Inherits ListViewManager

#Region "Fields"

    Private m_ScheduleManager As ScheduleManager
    ''' <summary>
    ''' Month view panel, taken from the main control's month state button. Its visibility decides
    ''' focus and starts the refresh timer.
    ''' </summary>
    Private WithEvents m_Panel As Panel 'MonthView
    Private WithEvents TimerRefresh As Timer

    ''' <summary>
    ''' Counts timer ticks since TimerRefreshOn; it cycles through 0 to 4.
    ''' </summary>
    Private TimerRefreshDelay As Integer

#End Region

#Region "Properties"

    ''' <summary>
    ''' Computed from panel visibility and the application's ControlType; assigned values are
    ''' discarded.
    ''' </summary>
    Public Overrides Property Focused As Boolean
        Get
            Return Me.m_Panel.Visible AndAlso Me.Application.ControlType = ControlType.ScheduleType
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property ScheduleManager As ScheduleManager
        Get
            Return Me.m_ScheduleManager
        End Get
        Protected Set(ByVal value As ScheduleManager)
            Me.m_ScheduleManager = value
        End Set
    End Property
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Adds itself to the application's IControlManagers. It also takes the month panel from
    ''' StateButtonMonth and creates the refresh timer in the main control's component container.
    ''' </summary>
    Public Sub New(ByVal owner As SchedulerApplication, ByVal value As UltraListView)
        MyBase.New(owner, value)
        Me.Application.IControlManagers.Add(Me)
        Me.DataInPage = DataInPage.SpecialDaysEvent
        Me.m_Panel = Me.Application.MainControl.StateButtonMonth.AssociatedObject
        Me.TimerRefresh = Tool.RunTime.GetNewTimer(Me.Application.MainControl.ComponentsContainer, 60)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Tool.Attribute.FillActionCollection reads the Action attributes on this instance and fills
    ''' Application.Functions, which is how the ListViewMenu tools below reach their methods.
    ''' </summary>
    Protected Overrides Sub Initialization()
        Me.ScheduleManager = Me.Application.ScheduleManager
        Tool.Attribute.FillActionCollection(Me, Me.Application.Functions)
    End Sub

    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.UpItem)>
    Private Sub UpItemPriority(ByVal value As ToolAttribute)
        MoveSelctedItems(ListViewMenu.UpItem)
    End Sub

    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.DownItem)>
    Private Sub DownItemPriority(ByVal value As ToolAttribute)
        MoveSelctedItems(ListViewMenu.DownItem)
    End Sub

    ''' <summary>
    ''' Runs only with exactly two items selected, and swaps the positions of those two.
    ''' </summary>
    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.SwitchItems)>
    Private Sub SwitchItemsPriority(ByVal value As ToolAttribute)
        If Me.ListView.SelectedItems.Count = 2 Then
            ExchnageItemPositions(Me.ListView.SelectedItems(0), Me.ListView.SelectedItems(1))
        End If
    End Sub

    ''' <summary>
    ''' Events and Properties act only on a single selected item; with any other count they do
    ''' nothing.
    ''' </summary>
    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.Events)>
    Private Sub ShowEvents(ByVal value As ToolAttribute)
        If Me.ListView.SelectedItems.Count = 1 Then
            Me.ScheduleManager.TableEventEditorManager.ShowEvents()
        End If
    End Sub

    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.Properties)>
    Private Sub ShowPropertiesViaMenu(ByVal value As ToolAttribute)
        If Me.ListView.SelectedItems.Count = 1 Then
            Me.ScheduleManager.TableEventEditorManager.ShowProperties()
        End If
    End Sub

    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.NewListViewEvent)>
    Protected Overrides Sub CreateNewItem(ByVal value As ToolAttribute)
        Me.ScheduleManager.MonthViewManager.CreateNewItem()
    End Sub

    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.CopyItem)>
    Protected Overridable Sub ChangingListViewByCopyItem(ByVal value As ToolAttribute)
        Me.CopySelectedItems(False)
    End Sub

    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.DeleteItem)>
    Protected Overridable Sub ChangingListViewByDeleteItem(ByVal value As ToolAttribute)
        Me.RemoveSelectedItems()
    End Sub

    <Action(ToolIds.ListViewMenu, GetType(ListViewMenu), ListViewMenu.PasteItem)>
    Protected Overridable Sub ChangingListViewByPasteItem(ByVal value As ToolAttribute)
        PasteSavedItems()
    End Sub

    ''' <summary>
    ''' Runs only while the list is focused. With exactly one item selected, Properties and Events
    ''' are enabled as opposites, depending on whether events are selected in the table editor. With
    ''' zero or several items selected, both are disabled.
    ''' </summary>
    <Action(ToolIds.None, Nothing, "InitiliazeMenu")>
    Protected Overridable Sub InitiliazeMenu()
        If Me.Focused Then 'Much faster than globaly
            Me.Application.SetPopupMenuText(Me)
            Me.Application.ToolBarsManager.Tools(ListViewMenu.Properties.ToString).SharedProps.Visible = True
            Me.Application.ToolBarsManager.Tools(ListViewMenu.Events.ToString).SharedProps.Visible = True
            If Me.ListView.SelectedItems.Count = 1 Then
                Dim isEventsSelected = Me.ScheduleManager.TableEventEditorManager.IsEventsSelected
                Me.Application.ToolBarsManager.Tools(ListViewMenu.Properties.ToString).SharedProps.Enabled = isEventsSelected
                Me.Application.ToolBarsManager.Tools(ListViewMenu.Events.ToString).SharedProps.Enabled = Not isEventsSelected
            Else
                Me.Application.ToolBarsManager.Tools(ListViewMenu.Properties.ToString).SharedProps.Enabled = False
                Me.Application.ToolBarsManager.Tools(ListViewMenu.Events.ToString).SharedProps.Enabled = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets both tools to visible and disabled first, so they stay disabled when InitiliazeMenu
    ''' skips because the list is not focused.
    ''' </summary>
    Public Overrides Sub UpdateToolButtonVisibilities()
        Me.Application.ToolBarsManager.Tools(ListViewMenu.Properties.ToString).SharedProps.Visible = True
        Me.Application.ToolBarsManager.Tools(ListViewMenu.Events.ToString).SharedProps.Visible = True
        Me.Application.ToolBarsManager.Tools(ListViewMenu.Properties.ToString).SharedProps.Enabled = False
        Me.Application.ToolBarsManager.Tools(ListViewMenu.Events.ToString).SharedProps.Enabled = False
        InitiliazeMenu()

    End Sub

    Protected Overrides Sub ShowProperties()
        Me.ScheduleManager.TableEventEditorManager.ShowProperties()
    End Sub

    Protected Overrides Sub ShowItem(ByVal value As SpecialDayEventItem)
        Me.ScheduleManager.MonthViewManager.ShowItem(value)
    End Sub

    ''' <summary>
    ''' A saved item matches only if it came from a schedule and its ModelDataIndex equals the index
    ''' of the schedule now loaded; items saved from any other control type never match.
    ''' </summary>
    Protected Overrides Function IsSameModelDataCombinaison(ByVal value As Opeartions.GenericSavedItem(Of ListViewManager, SpecialDayEventItem)) As Boolean
        If value.ModelDataType = ControlType.ScheduleType Then
            Return Me.Application.ScheduleManager.Schedule.Index = value.ModelDataIndex
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Showing the panel focuses the list and restarts the refresh countdown. Hiding it does
    ''' neither, but the month view and calendar entry managers follow the visibility either way.
    ''' </summary>
    Private Sub m_Panel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Panel.VisibleChanged
        If Me.m_Panel.Visible Then
            Me.ListView.Select()
            TimerRefreshOn()
        End If
        Me.ScheduleManager.MonthViewManager.Focused = Me.m_Panel.Visible
        Me.ScheduleManager.TableEventEditorManager.CalendarEntryManager.Focused = Me.m_Panel.Visible
    End Sub

    Private Sub TimerRefreshOn()
        Me.TimerRefreshDelay = 0
        Me.TimerRefresh.Enabled = True
    End Sub

    ''' <summary>
    ''' The delay advances modulo 5, so after TimerRefreshOn sets it to 0 the ticks give 1, 2, 3, 4
    ''' and then 0. On that fifth tick the timer stops and the menu and selected days are refreshed
    ''' once. The Enabled check ignores a tick that arrives after the timer was switched off.
    ''' </summary>
    Private Sub TimerRefresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerRefresh.Tick
        If Me.TimerRefresh.Enabled Then
            Me.TimerRefreshDelay = (Me.TimerRefreshDelay + 1) Mod 5
            If Me.TimerRefreshDelay = 0 Then
                Me.TimerRefresh.Enabled = False
                Me.Application.ResetMenuToolbarAvailabilities(CurrentView.MonthView)
                Me.ScheduleManager.SetSelectionDays()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the schedule can be converted and its agent key is valid for schedules. Each
    ''' appointment's numeric value is clamped into the valid region of the agent's value type,
    ''' converted with the schedule's TypeCode, and stored with the schedule's agent key. For
    ''' example, with limits 0 to 100, a value of 150 becomes Max(0, Min(150, 100)) = 100, and -5
    ''' becomes 0.
    ''' </summary>
    Protected Overrides Sub UpdateAppointmentValues()
        If IsDataConvertible(Me.Application.ScheduleManager.Schedule) AndAlso
           Tool.RunTime.IsValidTypeKey(ControlType.ScheduleType, Me.Application.ScheduleManager.Schedule.EventAgentKey) Then
            Dim Type = Tool.RunTime.EventAgents(ControlType.ScheduleType)(Me.Application.ScheduleManager.Schedule.EventAgentKey).GetValueType
            Dim limits = Tool.Convert.GetValidValueRegion(Type)
            Dim value As Double
            Dim realValue As Object
            For Each item As SpecialDayEventItem In Me.ListView.Items
                For Each appointment In item.Appointments
                    value = appointment.GetNumericValue
                    value = Math.Max(limits(Interval.Start), Math.Min(value, limits(Interval.End)))
                    realValue = Tool.Convert.ToValue(Me.Application.ScheduleManager.Schedule.TypeCode, value, Type)
                    appointment.Key = Me.Application.ScheduleManager.Schedule.EventAgentKey
                    appointment.SetValue(realValue)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' The checks short-circuit, so a Nothing schedule never has its key or TypeCode read.
    ''' </summary>
    Private Function IsDataConvertible(ByVal value As Schedule) As Boolean
        Return value IsNot Nothing AndAlso Not String.IsNullOrEmpty(value.EventAgentKey) AndAlso value.TypeCode <> ScheduleType.Null
    End Function

    ''' <summary>
    ''' The timer and panel are released before the base dispose runs, whatever the value of
    ''' disposing.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Tool.RunTime.Dispose(Me.TimerRefresh)
        Tool.RunTime.Dispose(Me.m_Panel)
        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Function GetItemsStatus() As ItemStats
        Return MyBase.GetItemsStatus
    End Function

    ''' <summary>
    ''' Only when the application's ControlType is DateRangeType does each item get
    ''' SetDateStatus(True, True); otherwise its status is left unchanged.
    ''' </summary>
    Protected Overrides Sub SetItemStatus(ByVal value As SpecialDayEventItem)
        If Me.Application.ControlType = ControlType.DateRangeType Then
            value.SetDateStatus(True, True)
        End If
    End Sub

#End Region

End Class
End Namespace
