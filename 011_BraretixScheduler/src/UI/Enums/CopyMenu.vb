' Declares the entries of the Copy submenu through Tool attributes. The attribute on the enum
' itself registers ToolIds.CopyFromTo with ToolIds.File as its parent list. Each member names
' ToolIds.CopyFromTo in its own parent list, which places it beneath that container.
Imports Braretix.Scheduler.Resources
Imports Braretix.Scheduler.UI.Enums.Attributes


Namespace UI.Enums
    <Tool("", "Copy", 5, ToolIds.CopyFromTo, New ToolIds() {ToolIds.File}, GetType(CopyMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum CopyMenu
        ''' <summary>
        ''' The key argument is ImportMenu.ImportFromSchedule (value 3), not CopyMenu.FromSchedule
        ''' (value 0). The Copy To entries below take their keys from SaveMenu in the same way.
        ''' </summary>
        <Tool(ImportMenu.ImportFromSchedule, "Copy From Schedule...", 0, ToolIds.None, New ToolIds() {ToolIds.CopyFromTo}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.ImportFromSchedule), ToolbarButtons.None, Shortcut.None)>
        FromSchedule = 0
        <Tool(ImportMenu.ImportFromCalendar, "Copy From Calendar...", 1, ToolIds.None, New ToolIds() {ToolIds.CopyFromTo}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.ImportFromSchedule), ToolbarButtons.None, Shortcut.None)>
        FromCalendar = 1
        <Tool(SaveMenu.SaveToSchedules, "Copy To Schedules...", 2, ToolIds.None, New ToolIds() {ToolIds.CopyFromTo}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        ToSchedules = 2
        <Tool(SaveMenu.SaveToCalendars, "Copy To Calendars...", 3, ToolIds.None, New ToolIds() {ToolIds.CopyFromTo}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        ToCalendars = 3
    End Enum
End Namespace
