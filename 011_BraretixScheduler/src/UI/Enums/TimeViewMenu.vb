' Describes the time-view context menu as data: the enum's Tool attribute uses id
' ToolIds.TimeViewMenu, and each member's attribute lists that id in its ToolIds array.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
  <Tool("", "Time View Menu", 9, ToolIds.TimeViewMenu, New ToolIds() {ToolIds.Edit}, GetType(TimeViewMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
  Public Enum TimeViewMenu
    ''' <summary>
    ''' Only this member is numbered explicitly, so the others are 1 to 3, matching the third Tool
    ''' argument of each.
    ''' </summary>
    <Tool(EditMenu.NewItem, "New Event", 0, ToolIds.None, New ToolIds() {ToolIds.TimeViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "CalendarAdd", ToolbarButtons.None, Shortcut.None)> NewTimeEvent = 0
    <Tool(EditMenu.Copy, "Copy", 1, ToolIds.None, New ToolIds() {ToolIds.TimeViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "Copy", ToolbarButtons.None, Shortcut.None)> CopyData
    <Tool(EditMenu.Paste, "Paste", 2, ToolIds.None, New ToolIds() {ToolIds.TimeViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "Paste", ToolbarButtons.None, Shortcut.None)> PasteData
    <Tool(EditMenu.Delete, "Delete", 3, ToolIds.None, New ToolIds() {ToolIds.TimeViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "Delete", ToolbarButtons.None, Shortcut.None)> DeleteData
  End Enum
End Namespace
