' Defines the Day View context menu as Tool attributes on an enum. The enum's own attribute
' registers ToolIds.DayViewMenu beneath ToolIds.Edit, and every member lists ToolIds.DayViewMenu
' as its parent. The New, Copy, Paste and Delete entries take EditMenu members as their key, while
' the apply and clear actions key on their own DayViewMenu values.
Imports Braretix.Scheduler.Resources
Imports Braretix.Scheduler.UI.Enums.Attributes


Namespace UI.Enums
    <Tool("", "DayViewMenu", 7, ToolIds.DayViewMenu, New ToolIds() {ToolIds.Edit}, GetType(DayViewMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum DayViewMenu
        <Tool(EditMenu.NewItem, "New Event", 0, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.CalendarAdd), ToolbarButtons.None, Shortcut.None)>
        NewWeekEvent = 0
        ''' <summary>
        ''' CopyDay has value 1 here but passes EditMenu.Copy, whose value is 4. Code that reads the
        ''' attribute key and code that reads this enum's value therefore get different numbers for
        ''' the same entry. PasteDay (4 against 5) and DeleteAppointment (7 against 6) differ the
        ''' same way.
        ''' </summary>
        <Tool(EditMenu.Copy, "Copy Day", 1, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.Copy), ToolbarButtons.None, Shortcut.None)>
        CopyDay = 1
        <Tool(DayViewMenu.ApplyToMondayThroughFriday, "Apply To Monday through Friday", 2, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        ApplyToMondayThroughFriday = 2
        <Tool(DayViewMenu.ApplyToEveryDay, "Apply To Every Day", 3, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        ApplyToEveryDay = 3
        <Tool(EditMenu.Paste, "Paste", 4, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Paste), ToolbarButtons.None, Shortcut.None)>
        PasteDay = 4
        ''' <summary>
        ''' ClearDay and CopyDay set their single Boolean flag to True; every other member of this
        ''' enum passes False.
        ''' </summary>
        <Tool(DayViewMenu.ClearDay, "Clear Day", 5, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
        ClearDay = 5
        <Tool(DayViewMenu.ClearWeek, "Clear Week", 6, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        ClearWeek = 6
        <Tool(EditMenu.Delete, "Delete", 7, ToolIds.None, New ToolIds() {ToolIds.DayViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Delete), ToolbarButtons.None, Shortcut.None)>
        DeleteAppointment = 7
    End Enum
End Namespace
