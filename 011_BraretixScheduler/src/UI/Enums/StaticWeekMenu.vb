' Lists week-of-month choices as enum members with Tool attributes, and tags the enum itself with
' a Weeks attribute whose id is ToolIds.StaticWeek. Each member lists that same id in its ToolIds
' array. As with the week-day enum, the enum's own attribute names ToolIds.MonthViewMenu and this
' enum's own type.
Imports Braretix.Scheduler.UI.Enums.Attributes
Namespace UI.Enums
    <Tool("", "Weeks", 12, ToolIds.StaticWeek, New ToolIds() {ToolIds.MonthViewMenu}, GetType(StaticWeekMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum StaticWeekMenu
        <Tool(StaticWeekMenu.FirstWeek, "1st Week", 1, ToolIds.None, New ToolIds() {ToolIds.StaticWeek}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FirstWeek = 1
        <Tool(StaticWeekMenu.SecondWeek, "2nd Week", 2, ToolIds.None, New ToolIds() {ToolIds.StaticWeek}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> SecondWeek = 2
        <Tool(StaticWeekMenu.ThirdWeek, "3rd Week", 3, ToolIds.None, New ToolIds() {ToolIds.StaticWeek}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> ThirdWeek = 3
        <Tool(StaticWeekMenu.FourthWeek, "4th Week", 4, ToolIds.None, New ToolIds() {ToolIds.StaticWeek}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FourthWeek = 4
        ''' <summary>
        ''' FirstWeek through FivethWeek take 1 to 5, and LastWeek takes 6 as a separate entry, so
        ''' it never shares a value with FivethWeek. Each third argument repeats the member's value.
        ''' </summary>
        <Tool(StaticWeekMenu.FivethWeek, "5th Week", 5, ToolIds.None, New ToolIds() {ToolIds.StaticWeek}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FivethWeek = 5
        <Tool(StaticWeekMenu.LastWeek, "Last Week", 6, ToolIds.None, New ToolIds() {ToolIds.StaticWeek}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> LastWeek = 6
        ''' <summary>
        ''' Any is declared last here and is again 255 with the extra trailing True argument.
        ''' </summary>
        <Tool(StaticWeekMenu.Any, "Any", 255, ToolIds.None, New ToolIds() {ToolIds.StaticWeek}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None, True)> Any = 255
    End Enum
End Namespace
