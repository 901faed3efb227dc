Imports System.Windows.Forms
Imports Braretix.Scheduler.Drived
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums


    ''' <summary>
    ''' ClearMenu is passed as the tool type, and File as the parent id.
    ''' </summary>
    <Tool("", "Clear", 18, ToolIds.Clear, _
        New ToolIds() {ToolIds.File}, GetType(ClearMenu), , New Boolean() {True}, , ToolbarButtons.None, Shortcut.None)> _
    Public Enum ClearMenu

        ''' <summary>
        ''' Each member passes its own value first and Clear as its parent id.
        ''' </summary>
        <Tool(ClearMenu.CurrentItem, "Current Item", 0, ToolIds.None, _
            New ToolIds() {ToolIds.Clear}, GetType(ButtonTool), , New Boolean() {False})> _
        CurrentItem = 0

        <Tool(ClearMenu.ClearAllData, "All Schedules and Calendars", 1, ToolIds.None, _
            New ToolIds() {ToolIds.Clear}, GetType(ButtonTool), , New Boolean() {False})> _
        ClearAllData = 1
    End Enum

    ''' <summary>
    ''' These values also serve as ISchedulerBinaryObject.ObjectType, so 0 means schedule and 1
    ''' means calendar.
    ''' </summary>
    <Tool("", "Control Type", 22, ToolIds.ControlType, _
        New ToolIds() {ToolIds.Options}, GetType(ControlType), , New Boolean() {False})> _
    Public Enum ControlType
        ''' <summary>
        ''' Both members are StateButtonTool entries that pass the same ControlType group string.
        ''' </summary>
        <Tool(ControlType.ScheduleType, "Schedule", 0, ToolIds.None, _
            New ToolIds() {ToolIds.ControlType}, GetType(StateButtonTool), "ControlType", New Boolean() {False})> _
        ScheduleType = 0

        <Tool(ControlType.CalendarType, "Calendar", 1, ToolIds.None, _
            New ToolIds() {ToolIds.ControlType}, GetType(StateButtonTool), "ControlType", New Boolean() {False})> _
        CalendarType = 1

        ''' <summary>
        ''' Neither a schedule nor a calendar is shown. Every member needs a Tool attribute for the
        ''' tools constructor; this one is a hidden (special) tool.
        ''' </summary>
        <Tool(ControlType.NoneType, "None", ToolIds.ControlType, GetType(ButtonTool), True)> _
        NoneType = -1

        ''' <summary>
        ''' Date-range mode: the schedule's items get their date status set. A hidden (special) tool.
        ''' </summary>
        <Tool(ControlType.DateRangeType, "Date Range", ToolIds.ControlType, GetType(ButtonTool), True)> _
        DateRangeType = 2
    End Enum

End Namespace
