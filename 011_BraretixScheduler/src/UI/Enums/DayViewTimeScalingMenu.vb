' Lists three time scaling choices as state buttons that share "TimeScalingGroup" and sit in one
' ToolIds.DayViewTimeScaling container.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
    ''' <summary>
    ''' The parent list has three entries and the Boolean array has three matching values. In every
    ''' Tool attribute in these enums the two arrays have the same length.
    ''' </summary>
    <Tool("", "Time Scaling", 29, ToolIds.DayViewTimeScaling, New ToolIds() {ToolIds.DayViewMenu, ToolIds.View, ToolIds.TimeViewMenu}, GetType(DayViewTimeScalingMenu), "", New Boolean() {True, True, True}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum DayViewTimeScalingMenu
        ''' <summary>
        ''' The third argument carries the minutes (15, 30, 60), while the member values are 0, 1
        ''' and 2. Converting ThirtyMinutes to an integer gives 1, not 30.
        ''' </summary>
        <Tool(DayViewTimeScalingMenu.FifteenMinutes, "15 Minutes", 15, ToolIds.None, New ToolIds() {ToolIds.DayViewTimeScaling}, GetType(Drived.StateButtonTool), "TimeScalingGroup", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        FifteenMinutes = 0
        <Tool(DayViewTimeScalingMenu.ThirtyMinutes, "30 Minutes", 30, ToolIds.None, New ToolIds() {ToolIds.DayViewTimeScaling}, GetType(Drived.StateButtonTool), "TimeScalingGroup", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        ThirtyMinutes = 1
        <Tool(DayViewTimeScalingMenu.SixtyMinutes, "60 Minutes", 60, ToolIds.None, New ToolIds() {ToolIds.DayViewTimeScaling}, GetType(Drived.StateButtonTool), "TimeScalingGroup", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        SixtyMinutes = 2
    End Enum
End Namespace
