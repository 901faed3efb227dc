' Lists the days of the week as enum members, each tagged with a Tool attribute, and tags the enum
' itself with a Tool attribute labelled Week Days. The enum-level attribute gives
' ToolIds.StaticWeekDay as its id argument. Every day member names that same id in its ToolIds
' array, which ties the members to the enum's own entry.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
    ''' <summary>
    ''' The array argument names ToolIds.MonthViewMenu and the type is this enum itself. Its number,
    ''' 11, differs from the 12 on StaticWeekMenu's matching attribute.
    ''' </summary>
    <Tool("", "Week Days", 11, ToolIds.StaticWeekDay, New ToolIds() {ToolIds.MonthViewMenu}, GetType(StaticWeekDayMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum StaticWeekDayMenu
        ''' <summary>
        ''' Any alone adds a trailing True argument, and its value of 255 stays outside 0 to 6.
        ''' </summary>
        <Tool(StaticWeekDayMenu.Any, "Any", 255, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None, True)> Any = 255
        ''' <summary>
        ''' Days run from Sunday 0 to Saturday 6, the same order and numbers as System.DayOfWeek,
        ''' and each third argument repeats the value.
        ''' </summary>
        <Tool(StaticWeekDayMenu.Sunday, "Sunday", 0, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Sunday = 0
        <Tool(StaticWeekDayMenu.Monday, "Monday", 1, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Monday = 1
        <Tool(StaticWeekDayMenu.Tuesday, "Tuesday", 2, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Tuesday = 2
        <Tool(StaticWeekDayMenu.Wednesday, "Wednesday", 3, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Wednesday = 3
        <Tool(StaticWeekDayMenu.Thursday, "Thursday", 4, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Thursday = 4
        <Tool(StaticWeekDayMenu.Friday, "Friday", 5, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Friday = 5
        <Tool(StaticWeekDayMenu.Saturday, "Saturday", 6, ToolIds.None, New ToolIds() {ToolIds.StaticWeekDay}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Saturday = 6
    End Enum
End Namespace
