Imports Braretix.Scheduler.UI.Enums.Attributes
Namespace UI.Enums
    Public Enum StaticMonthMenu
        ''' <summary>
        ''' Any alone passes a trailing True after Shortcut.None. Its value of 255 lies outside 1 to
        ''' 14, so it never equals a month or either grouping.
        ''' </summary>
        <Tool(StaticMonthMenu.Any, "Any", 255, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None, True)> Any = 255
        ''' <summary>
        ''' In each member the first attribute argument is the member itself and the third repeats
        ''' its value, so January gives 1 in both places. Renumbering a member means changing both
        ''' its value and that third argument so they stay equal.
        ''' </summary>
        <Tool(StaticMonthMenu.January, "January", 1, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> January = 1
        <Tool(StaticMonthMenu.February, "February", 2, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> February = 2
        <Tool(StaticMonthMenu.March, "March", 3, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> March = 3
        <Tool(StaticMonthMenu.April, "April", 4, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> April = 4
        <Tool(StaticMonthMenu.May, "May", 5, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> May = 5
        <Tool(StaticMonthMenu.June, "June", 6, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> June = 6
        <Tool(StaticMonthMenu.July, "July", 7, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> July = 7
        <Tool(StaticMonthMenu.August, "August", 8, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> August = 8
        <Tool(StaticMonthMenu.September, "September", 9, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> September = 9
        <Tool(StaticMonthMenu.October, "October", 10, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> October = 10
        <Tool(StaticMonthMenu.November, "November", 11, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> November = 11
        <Tool(StaticMonthMenu.December, "December", 12, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> December = 12
        ''' <summary>
        ''' OddMonths and EvenMonths are the only entries here whose Boolean array holds True; every
        ''' single month and Any pass {False}.
        ''' </summary>
        <Tool(StaticMonthMenu.OddMonths, "Odd Months", 13, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)> OddMonths = 13
        <Tool(StaticMonthMenu.EvenMonths, "Even Months", 14, ToolIds.None, New ToolIds() {ToolIds.StaticMonth}, GetType(Braretix.Scheduler.Drived.ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)> EvenMonths = 14
    End Enum
End Namespace
