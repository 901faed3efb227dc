' Drives the list view shown with the calendar's month panel. It registers itself with the
' application's control managers and takes the panel attached to the month state button. When that
' panel becomes visible, it selects the list and starts a timer that resets the month-view toolbar
' state a few ticks later. Menu commands tagged with Action attributes copy, delete and paste
' through the base class, while creating and showing items is handed to the calendar's
' MonthViewManager. Focus follows the panel's visibility and is pushed to the month and entry
' managers.
Namespace UI.Managers

  Public Class CalendarListViewManager
    Inherits ListViewManager

    Private m_CalendarManager As CalendarManager
    Private WithEvents m_Panel As Panel
    Private WithEvents TimerRefresh As System.Windows.Forms.Timer
    Private TimerRefreshDelay As Integer

    ''' <summary>
    ''' True only while the month panel is visible and the application is in calendar mode;
    ''' assignments are ignored because focus is derived from those two states.
    ''' </summary>
    Public Overrides Property Focused As Boolean
      Get
        Return m_Panel.Visible AndAlso Application.ControlType = Enums.ControlType.CalendarType
      End Get
      Set(value As Boolean)
        'Nothing to do
      End Set
    End Property

    Public Property CalendarManager As CalendarManager
      Get
        Return m_CalendarManager
      End Get
      Protected Set(ByVal value As CalendarManager)
        m_CalendarManager = value
      End Set
    End Property

    Public Sub New(owner As SchedulerApplication, value As Infragistics.Win.UltraWinListView.UltraListView)
      MyBase.New(owner, value)
      Application.IControlManagers.Add(Me)
      m_Panel = DirectCast(Application.MainControl.StateButtonMonth.AssociatedObject, Panel)
      TimerRefresh = Braretix.Scheduler.Tool.RunTime.GetNewTimer(Application.MainControl.ComponentsContainer, 60)
      DataInPage = Model.Enums.DataInPage.CalendarEntry
    End Sub

    ''' <summary>
    ''' Binds to the application's CalendarManager and passes this instance with
    ''' Application.Functions to FillActionCollection, where the Action attributes on the handlers
    ''' below apply.
    ''' </summary>
    Protected Overrides Sub Initialization()
      Me.CalendarManager = Application.CalendarManager
      Braretix.Scheduler.Tool.Attribute.FillActionCollection(Me, Application.Functions)
    End Sub

    <Enums.Attributes.Action(Enums.ToolIds.ListViewMenu, GetType(Enums.ListViewMenu), Enums.ListViewMenu.NewListViewEvent)>
    Protected Overrides Sub CreateNewItem(value As Enums.Attributes.ToolAttribute)
      Me.CalendarManager.MonthViewManager.CreateNewItem()
    End Sub

    <Enums.Attributes.Action(Enums.ToolIds.ListViewMenu, GetType(Enums.ListViewMenu), Enums.ListViewMenu.CopyItem)>
    Protected Overridable Sub ChangingListViewByCopyItem(value As Enums.Attributes.ToolAttribute)
      CopySelectedItems(False)
    End Sub

    <Enums.Attributes.Action(Enums.ToolIds.ListViewMenu, GetType(Enums.ListViewMenu), Enums.ListViewMenu.DeleteItem)>
    Protected Overridable Sub ChangingListViewByDeleteItem(value As Enums.Attributes.ToolAttribute)
      RemoveSelectedItems()
    End Sub

    <Enums.Attributes.Action(Enums.ToolIds.ListViewMenu, GetType(Enums.ListViewMenu), Enums.ListViewMenu.PasteItem)>
    Protected Overridable Sub ChangingListViewByPasteItem(value As Enums.Attributes.ToolAttribute)
      PasteSavedItems()
    End Sub

    Protected Overrides Sub ShowItem(value As Items.SpecialDayEventItem)
      Me.CalendarManager.MonthViewManager.ShowItem(value)
    End Sub

    ''' <summary>
    ''' A saved item matches only if it came from calendar data and from the calendar whose Index
    ''' equals the current one.
    ''' </summary>
    Protected Overrides Function IsSameModelDataCombinaison(value As Items.Opeartions.GenericSavedItem(Of ListViewManager, Items.SpecialDayEventItem)) As Boolean
      If value.ModelDataType <> Enums.ControlType.CalendarType Then Return False
      Return Application.CalendarManager.Calendar.Index = value.ModelDataIndex
    End Function

    <Enums.Attributes.Action(Enums.ToolIds.None, Nothing, "InitiliazeMenu")>
    Protected Overridable Sub InitiliazeMenu()
      If Not Focused Then Return
      Application.SetPopupMenuText(Me)
      Application.ToolBarsManager.Tools(Enums.ListViewMenu.Properties.ToString()).SharedProps.Visible = False
      Application.ToolBarsManager.Tools(Enums.ListViewMenu.Events.ToString()).SharedProps.Visible = False
    End Sub

    Protected Overrides Sub ShowProperties()
    End Sub

    ''' <summary>
    ''' Hides Properties and Events even when not focused, then lets InitiliazeMenu set the popup
    ''' text if focused.
    ''' </summary>
    Public Overrides Sub UpdateToolButtonVisibilities()
      Application.ToolBarsManager.Tools(Enums.ListViewMenu.Properties.ToString()).SharedProps.Visible = False
      Application.ToolBarsManager.Tools(Enums.ListViewMenu.Events.ToString()).SharedProps.Visible = False
      InitiliazeMenu()
    End Sub

    ''' <summary>
    ''' Visibility is pushed as focus to both the month view and entry managers whether the panel is
    ''' shown or hidden; only showing selects the list and restarts the refresh timer.
    ''' </summary>
    Private Sub m_Panel_VisibleChanged(sender As Object, e As EventArgs) Handles m_Panel.VisibleChanged
      If m_Panel.Visible Then
        ListView.Select()
        TimerRefreshOn()
      End If

      Me.CalendarManager.MonthViewManager.Focused = m_Panel.Visible
      Me.CalendarManager.CalendarEntryManager.Focused = m_Panel.Visible
    End Sub

    ''' <summary>
    ''' Resetting the counter makes a full five ticks pass before the toolbar reset.
    ''' </summary>
    Private Sub TimerRefreshOn()
      TimerRefreshDelay = 0
      TimerRefresh.Enabled = True
    End Sub

    ''' <summary>
    ''' Counts ticks modulo 5: starting from 0 the counter runs 1, 2, 3, 4, 0, so the fifth tick
    ''' disables the timer and resets the month-view menu and toolbar availability once. The Enabled
    ''' check drops a tick that arrives after the timer was turned off.
    ''' </summary>
    Private Sub TimerRefresh_Tick(sender As Object, e As EventArgs) Handles TimerRefresh.Tick
      If Not TimerRefresh.Enabled Then Return
      TimerRefreshDelay = (TimerRefreshDelay + 1) Mod 5
      If TimerRefreshDelay = 0 Then
        TimerRefresh.Enabled = False
        Application.ResetMenuToolbarAvailabilities(Enums.CurrentView.MonthView)
      End If
    End Sub

    Protected Overrides Sub UpdateAppointmentValues()
    End Sub

    ''' <summary>
    ''' The date status is set only in calendar mode.
    ''' </summary>
    Protected Overrides Sub SetItemStatus(value As Items.SpecialDayEventItem)
      If Application.ControlType = Enums.ControlType.CalendarType Then
        value.SetDateStatus(True, False)
      End If
    End Sub

    ''' <summary>
    ''' The timer and panel are disposed before the base class releases the rest.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
      Tool.RunTime.Dispose(TimerRefresh)
      Tool.RunTime.Dispose(m_Panel)
      MyBase.Dispose(disposing)
    End Sub

  End Class

End Namespace
