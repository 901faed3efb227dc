' Describes the Current View choices under ToolIds.View. The enum-level Tool attribute creates the
' ToolIds.CurrentView container, and its three members become Drived.StateButtonTool entries
' inside it.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
    <Tool("", "Current View", 25, ToolIds.CurrentView, New ToolIds() {ToolIds.View}, GetType(CurrentView), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum CurrentView
        ''' <summary>
        ''' All three members share the group string "CurrentViewSet". The captions, not the member
        ''' names, are the visible text, so MonthView reads "Special Events".
        ''' </summary>
        <Tool(CurrentView.WeekView, "Weekly Schedule", 0, ToolIds.None, New ToolIds() {ToolIds.CurrentView}, GetType(Drived.StateButtonTool), "CurrentViewSet", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        WeekView = 0
        <Tool(CurrentView.MonthView, "Special Events", 1, ToolIds.None, New ToolIds() {ToolIds.CurrentView}, GetType(Drived.StateButtonTool), "CurrentViewSet", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        MonthView = 1
        <Tool(CurrentView.EffectiveDateRange, "Effective Period", 2, ToolIds.None, New ToolIds() {ToolIds.CurrentView}, GetType(Drived.StateButtonTool), "CurrentViewSet", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        EffectiveDateRange = 2
    End Enum
End Namespace
